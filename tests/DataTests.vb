Imports System.Data.Linq
Imports Syvoza.slCommun
Imports Xunit

''' <summary>
''' Takes SampleFixture, which writes the sample Detail.sdf, the two CENTRE header templates and an
''' empty Compta folder into the program's folder once for the class, then deletes them afterwards.
''' </summary>
Public Class DataTests
    Implements IClassFixture(Of SampleFixture)

    ''' <summary>
    ''' Checks that a ticket's till reference, the till's ticket collection and the ticket's
    ''' idCaisse key update one another, whichever side is changed.
    ''' </summary>
    <Fact>
    Public Sub TicketAndCaisseStayInStep()
        Dim first As New Caisse With {.id = 1}
        Dim second As New Caisse With {.id = 2}
        Dim t As New Ticket

        t.Caisse = first
        Assert.Same(t, first.Tickets.Single())
        Assert.Equal(1, t.idCaisse)
        ' Once a ticket holds a till reference, assigning the key directly throws, so the key can
        ' only change through the reference.
        Assert.Throws(Of ForeignKeyReferenceAlreadyHasValueException)(Sub() t.idCaisse = 2)

        ' Adding the ticket to another till's collection moves it there: it leaves the first
        ' collection, and both the reference and the key point to the second till.
        second.Tickets.Add(t)
        Assert.Empty(first.Tickets)
        Assert.Same(second, t.Caisse)
        Assert.Equal(2, t.idCaisse)

        second.Tickets.Remove(t)
        Assert.Null(t.Caisse)
        ' With no till left, the key falls back to 0, the Integer default.
        Assert.Equal(0, t.idCaisse)
    End Sub

    ''' <summary>
    ''' Reads the sample database through the data context on the stub's connection string, and
    ''' checks that the loaded tickets point back to the very same till object.
    ''' </summary>
    <Fact>
    Public Sub DataContextReadsTillWithItsTickets()
        Using db As New dcCaisseDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            Dim till = db.Caisses.Where(Function(c) c.id = 1).ToList().Single()
            Assert.Equal(#11/2/2026#, till.date)
            ' Compared in order: the sample's first till has two tickets, 120.5 then 79.5.
            Assert.Equal({120.5D, 79.5D}, till.Tickets.Select(Function(t) t.montant))
            Assert.All(till.Tickets, Sub(t) Assert.Same(till, t.Caisse))
            ' The till's shop has libelleCompta CENTRE, the code that ExportTests expects in the
            ' exported file names.
            Assert.Equal("CENTRE", db.FournMags.Where(Function(m) m.id = till.idMag).ToList().Single().libelleCompta)
        End Using
    End Sub

    <Fact>
    Public Sub ExportOptionsDialogShowsShopsAndReturnsChoices()
        Dim shops As String() = Nothing
        Using dlg As New frmExportOpt
            ' Drive calls ShowDialog while its timer hands the open dialog to the lambda. The
            ' lambda reads the shop list, sets the dates and the single check box, then clicks OK
            ' so that ShowDialog returns.
            Dim seen = SampleFixture.Drive(Sub() Assert.Equal(DialogResult.OK, dlg.ShowDialog()),
                Sub(f)
                    Dim selector = f.Controls("elemSel")
                    Assert.IsType(Of ucMagSel)(selector)
                    ' Items are id and name pairs, and only the names are kept for the check
                    ' below.
                    shops = SampleFixture.Find(Of CheckedListBox)(selector).Single().Items.Cast(Of KeyValuePair(Of Integer, String)).Select(Function(kv) kv.Value).ToArray()
                    ' Find lists direct children before nested ones, so index 0 is taken as the
                    ' start picker and index 1 as the end picker.
                    Dim pickers = SampleFixture.Find(Of DateTimePicker)(f)
                    pickers(0).Value = #11/1/2026#
                    pickers(1).Value = #11/30/2026#
                    SampleFixture.Find(Of CheckBox)(f).Single().Checked = True
                    SampleFixture.Find(Of Button)(f).Single(Function(b) b.Text = "OK").PerformClick()
                End Sub)
            Assert.Equal({"Boutique Centre Étoile", "Boutique Gare", "Depot Nord"}, shops)
            Assert.Equal(#11/1/2026#, dlg.StartDate)
            Assert.Equal(#11/30/2026#, dlg.EndDate)
            ' The form's only check box is read back through IncludeExported.
            Assert.True(dlg.IncludeExported)
        End Using
    End Sub
End Class
