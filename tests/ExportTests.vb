Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports Xunit

''' <summary>
''' Each test runs frmDetail.ExportCaisse against the fixture's sample, then inspects the report
''' text and the fixed-width .tra files written to Compta.
''' </summary>
Public Class ExportTests
    Implements IClassFixture(Of SampleFixture)

    Private Shared ReadOnly Compta As String = Path.Combine(SampleFixture.Folder, "Compta")
    ''' <summary>
    ''' A file name joins the shop's libelleCompta, CENTRE, with the period's first and last days
    ''' written as yyyyMMdd.
    ''' </summary>
    Private Shared ReadOnly VmsFile As String = Path.Combine(Compta, "vms_CENTRE_20261101_20261130.tra")
    Private Shared ReadOnly VenteFile As String = Path.Combine(Compta, "vente_CENTRE_20261101_20261130.tra")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Compta is emptied before every test and the
    ''' file counts see only that test's output.
    ''' </summary>
    Public Sub New()
        For Each f In Directory.GetFiles(Compta)
            File.Delete(f)
        Next
    End Sub

    ''' <summary>Exports November 2026 (or cancels the dates) and returns the report's text.</summary>
    Private Shared Function Export(Optional ByVal cancel As Boolean = False) As String
        Dim report As String = Nothing
        ' The first form must be the date dialog. Any later form is taken as the report: its
        ' ListView lines are joined with line feeds, and then it is closed.
        Dim seen = SampleFixture.Drive(AddressOf frmDetail.ExportCaisse,
            Sub(f)
                If TypeOf f Is frmEnterDates Then
                    Dim pickers = SampleFixture.Find(Of DateTimePicker)(f)
                    pickers(0).Value = #11/1/2026#
                    pickers(1).Value = #11/30/2026#
                    ' Setting DialogResult on a form shown with ShowDialog closes it and makes
                    ' ShowDialog return that value.
                    f.DialogResult = If(cancel, DialogResult.Cancel, DialogResult.OK)
                Else
                    report = String.Join(vbLf, SampleFixture.Find(Of ListView)(f).Single().Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                    f.Close()
                End If
            End Sub)
        Assert.IsType(Of frmEnterDates)(seen(0))
        ' The report stays Nothing when no report form opened, as after a cancelled date dialog.
        Return report
    End Function

    <Fact>
    Public Sub EmptySplitSalesAccountOptionShowsMessageAndAsksNoDates()
        ' An empty split-sales account must stop the export before any dates are asked, so the
        ' only form seen is the message captioned Export comptable. The option is shared state, so
        ' Finally restores 706100 for the other tests.
        gGlobalOptions.ExportComptableNomCompteVenteDedouble = ""
        Try
            Dim seen = SampleFixture.Drive(AddressOf frmDetail.ExportCaisse, Sub(f) f.Close())
            Assert.Equal("Export comptable", seen.Single().Text)
        Finally
            gGlobalOptions.ExportComptableNomCompteVenteDedouble = "706100"
        End Try
    End Sub

    <Fact>
    Public Sub CancelledDatesExportNothing()
        Assert.Null(Export(cancel:=True))
        Assert.Empty(Directory.GetFiles(Compta))
    End Sub

    ''' <summary>
    ''' CENTRE has two closed tills in the period and one that is not closed. Boutique Gare has no
    ''' header template in the program folder, since the fixture copies only the CENTRE ones, and
    ''' Depot Nord lacks its accounting entry, so only the two CENTRE files are written.
    ''' </summary>
    <Fact>
    Public Sub ExportsClosedTillsOfExportableShopsAndReportsTheRest()
        Dim report = Export()

        Assert.Contains("Exportation Boutique Centre", report)
        Assert.Contains("Caisse du 02/11/2026 exportée", report)
        Assert.Contains("La caisse du 04/11/2026 pour le magasin Boutique Centre Étoile n'est pas cloturée", report)
        Assert.Contains("head_vms_Boutique Gare.tra pas été trouvé", report)
        Assert.Contains("magasin Depot Nord n'a pas été renseigné", report)
        Assert.Contains("vms_CENTRE_20261101_20261130.tra a été exporté.", report)
        Assert.Equal(2, Directory.GetFiles(Compta).Length)

        ' Header template, journal header, then 4 records per closed till (tills of 2 and 3 Nov).
        Dim vms = File.ReadAllLines(VmsFile)
        Assert.Equal(File.ReadAllLines(Path.Combine(SampleFixture.Folder, "head_vms_CENTRE.tra"))(0), vms(0))
        Assert.StartsWith("***JALVMS  Ventes Magasins", vms(1))
        ' Two header lines plus 4 records for each of the 2 closed tills gives 10.
        Assert.Equal(10, vms.Length)
        ' Every record is padded to 1023 characters.
        Assert.All(vms.Skip(2), Sub(l) Assert.Equal(1023, l.Length))
        ' Journal, date, piece, account, type, auxiliary, ..., direction, amount, then axis.
        Assert.Equal("VMS02112026FC411000           XCD00000000000", vms(2).Substring(0, 44))
        ' From offset 118 come a three-letter mode and a due date, then the direction at 129, then
        ' the amount right-aligned in 20 characters from 130, with a comma as decimal mark.
        Assert.Equal("VIR02112026D" & "1200.00".Replace(".", ",").PadLeft(20), vms(2).Substring(118, 32))
        Assert.Equal("706000           A411CENTRE", vms(4).Substring(13, 27))
        ' The first till's 1200 TTC appears here as 1000,00 net on 706000, credited.
        Assert.Equal("C" & "1000,00".PadLeft(20), vms(4).Substring(129, 21))
        Assert.Equal("A1", vms(4).Substring(218, 2))
        Assert.Equal("445710", vms(5).Substring(13, 6))
        ' vms(6) opens the second till's four records, and its total is 480,00.
        Assert.Equal("480,00", vms(6).Substring(130, 20).Trim())

        ' Cards (VISA at 0 left out), cash (3 lines), cheque, credit notes received and issued,
        ' expenses (2 lines) and the closing CA line for the first till.
        ' The file is in the ANSI code page (Latin-1 in the tests), the journal header included.
        Dim vente = File.ReadAllLines(VenteFile, Text.Encoding.Default)
        Assert.Equal(File.ReadAllLines(Path.Combine(SampleFixture.Folder, "head_vente_CENTRE.tra"))(0), vente(0))
        Assert.StartsWith(" *** JAL851Boutique Centre Étoile           OD 851SIM", vente(1))
        ' Each record is reduced to account, label at 83, direction at 129 and amount. The first
        ' eleven balance, 1570,00 debit against 1570,00 credit, and the twelfth is the second
        ' till's first card line.
        Dim till1 = vente.Skip(2).Take(12).Select(Function(l) Tuple.Create(l.Substring(13, 6), l.Substring(83, 20).Trim(), l(129), l.Substring(130, 20).Trim())).ToList()
        Assert.Equal({Tuple.Create("511500", "CB CENTRE", "D"c, "600,00"), Tuple.Create("511600", "AMEX CENTRE", "D"c, "130,00"),
                      Tuple.Create("530000", "Especes CENTRE", "D"c, "300,00"), Tuple.Create("530000", "VT1-CENTRE", "D"c, "300,00"),
                      Tuple.Create("530000", "VT1-CENTRE", "C"c, "300,00"), Tuple.Create("511200", "Cheque CENTRE", "D"c, "150,00"),
                      Tuple.Create("419100", "Avoir Reçu CENTRE", "D"c, "50,00"), Tuple.Create("419100", "Avoir Emis CENTRE", "C"c, "30,00"),
                      Tuple.Create("530000", "VT1-CENTRE", "C"c, "40,00"), Tuple.Create("606000", "Depense CENTRE", "D"c, "40,00"),
                      Tuple.Create("411000", "VT1-CENTRE", "C"c, "1200,00"), Tuple.Create("511500", "CB CENTRE", "D"c, "300,00")}, till1)
        ' Two headers plus 11 lines for the first till leaves 5 for the second.
        Assert.Equal(18, vente.Length)
        Assert.All(vente.Skip(2), Sub(l) Assert.Equal(1023, l.Length))
    End Sub

    ''' <summary>
    ''' With credit notes counted in turnover, the TTC total changes, and the net and VAT amounts
    ''' are worked back from it at the base rate.
    ''' </summary>
    <Fact>
    Public Sub CreditNotesInTurnoverRecomputeNetAndVatFromBaseRate()
        gGlobalOptions.ExportComptaAvoirInCA = True
        Try
            Export()
        Finally
            gGlobalOptions.ExportComptaAvoirInCA = False
        End Try
        ' 1200 + 50 received - 30 issued = 1220 TTC, at the base rate 0.2: 1016,67 HT, 203,33 VAT.
        Dim vms = File.ReadAllLines(VmsFile)
        ' 1220 / 1.2 = 1016.666…, written 1016,67; with 203,33 VAT the two still make exactly
        ' 1220,00. The net figure sits on both the second and third records.
        Assert.Equal({"1220,00", "1016,67", "1016,67", "203,33"}, vms.Skip(2).Take(4).Select(Function(l) l.Substring(130, 20).Trim()))
    End Sub

    <Fact>
    Public Sub CheckAndCompleteNeedsRequiredFieldsAndFillsAxisAndDueNumber()
        ' Builds a line with every field CheckAndComplete requires; each case below clears one of
        ' them.
        Dim line = Function(type As String) New FormatEcriture With {.CodeJournal = "VMS", .DateMouvement = #11/2/2026#, .TypePiece = "FC",
                                                                      .CompteGeneral = "706000", .SensMouvement = "C", .Montant1 = 10D,
                                                                      .TypeCompte = type, .AuxiliaireOuSection = "411CENTRE"}
        Dim a = line("A")
        ' A type A line gets axis A1, while a type X line gets due number 1 and no axis.
        Assert.True(a.CheckAndComplete())
        Assert.Equal("A1", a.Axe)
        Dim x = line("X")
        Assert.True(x.CheckAndComplete())
        Assert.Equal(1, x.numEcheance)
        Assert.Equal("", x.Axe)

        Dim noAux = line("A")
        noAux.AuxiliaireOuSection = Nothing
        ' Type A without an auxiliary fails, and its axis is left empty.
        Assert.False(noAux.CheckAndComplete())
        Assert.Equal("", noAux.Axe)
        ' A zero amount, a Nothing date (the Date default) or a missing general account each fail
        ' on their own, here with an empty type.
        Dim noAmount = line("")
        noAmount.Montant1 = 0
        Assert.False(noAmount.CheckAndComplete())
        Dim noDate = line("")
        noDate.DateMouvement = Nothing
        Assert.False(noDate.CheckAndComplete())
        Dim noAccount = line("")
        noAccount.CompteGeneral = Nothing
        Assert.False(noAccount.CheckAndComplete())
    End Sub
End Class
