' Stand-in for the host program's Syvoza.slCommun library (see README).
Imports System.Configuration
Imports Syvoza.slConnect

Namespace slCommun

    Public Module defs
        Public gGlobalOptions As New cGlobalOptions
        Public gTVAMgr As New cTVAMgr
    End Module

    ''' <summary>The program's options, from its settings (appSettings).</summary>
    Public Class cGlobalOptions
        Public ExportComptableNomCompteVenteDedouble As String = ConfigurationManager.AppSettings("ExportComptableNomCompteVenteDedouble")
        Public ExportComptaAvoirInCA As Boolean = ConfigurationManager.AppSettings("ExportComptaAvoirInCA") = "True"
    End Class

    Public Class cTVAMgr
        ''' <summary>The base VAT rate (0.2 for 20 %), from the setting BaseTVA.</summary>
        Public Function GetBaseTVA() As Double
            Return Double.Parse(ConfigurationManager.AppSettings("BaseTVA"), Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Module CV
        Public Function CMoney(ByVal value As Double) As Decimal
            Return Decimal.Parse(value.ToString("F2", Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module

    ''' <summary>Account numbers per shop and key, from the stand-in table OptCompta.</summary>
    Public Class COptCompta
        Public Function GetNumCompte(ByVal idMag As Integer, ByVal key As String) As String
            Dim rows = Db.Rows("SELECT numCompte FROM OptCompta WHERE idMag = @p0 AND cle = @p1", idMag, key)
            Return If(rows.Count = 0, Nothing, CStr(rows(0)(0)))
        End Function
    End Class

    ''' <summary>A title and a list of elements, single (drop-down) or multiple (check boxes).</summary>
    Public Class ucBaseElemSel
        Inherits UserControl

        Private ReadOnly _label As New Label With {.Dock = DockStyle.Left, .Width = 80}
        Protected ReadOnly Items As New Dictionary(Of Integer, String)
        Public Property SingleSelection As Boolean
        Public Property MonoSelectionId As Integer
        Public Property LabelVisibility As Boolean = True

        Public Sub New()
            Controls.Add(_label)
        End Sub

        Public Property Title As String
            Get
                Return _label.Text
            End Get
            Set(ByVal value As String)
                _label.Text = value
            End Set
        End Property

        Public Overridable Sub InitSelectionMode()
            _label.Visible = LabelVisibility
            Dim list As ListControl
            If SingleSelection Then
                list = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            Else
                list = New CheckedListBox With {.CheckOnClick = True}
            End If
            list.Dock = DockStyle.Fill
            Controls.Add(list)
            list.BringToFront()
            list.DisplayMember = "Value"
            list.ValueMember = "Key"
            list.DataSource = Items.ToList()
            If SingleSelection Then list.SelectedValue = MonoSelectionId
        End Sub
    End Class

    ''' <summary>Shop selector, taking the place and settings of a designer placeholder.</summary>
    Public Class ucMagSel
        Inherits ucBaseElemSel

        Public Sub New(ByVal placeholder As ucBaseElemSel)
            Location = placeholder.Location
            Size = placeholder.Size
            Name = placeholder.Name
            TabIndex = placeholder.TabIndex
            Title = placeholder.Title
            LabelVisibility = placeholder.LabelVisibility
            SingleSelection = placeholder.SingleSelection
            MonoSelectionId = placeholder.MonoSelectionId
        End Sub

        Public Overrides Sub InitSelectionMode()
            Items.Clear()
            For Each r In Db.Rows("SELECT id, raison_sociale FROM FournMag ORDER BY raison_sociale")
                Items(CInt(r(0))) = CStr(r(1))
            Next
            MyBase.InitSelectionMode()
        End Sub
    End Class

    ''' <summary>A title over a start and an end date.</summary>
    Public Class ucDateRange
        Inherits UserControl

        Private ReadOnly _title As New Label With {.Dock = DockStyle.Bottom, .Height = 18}
        Private ReadOnly _start As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Dock = DockStyle.Bottom}
        Private ReadOnly _end As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Dock = DockStyle.Bottom}

        Public Sub New()
            Controls.AddRange({_title, _start, _end})
        End Sub

        Public Property TitleText As String
            Get
                Return _title.Text
            End Get
            Set(ByVal value As String)
                _title.Text = value
            End Set
        End Property

        Public Property TitleBold As Boolean
            Get
                Return _title.Font.Bold
            End Get
            Set(ByVal value As Boolean)
                _title.Font = New Font(Font, If(value, FontStyle.Bold, FontStyle.Regular))
            End Set
        End Property

        Public Function StartDate() As Date
            Return _start.Value.Date
        End Function

        Public Function EndDate() As Date
            Return _end.Value.Date
        End Function
    End Class

End Namespace
