' Stand-in for the host program's Syvoza.slTools library (see README).
Namespace slTools

    Public Class SyvozaMessage
        Public Shared Function Show(ByVal text As String, ByVal caption As String) As DialogResult
            Return MessageBox.Show(text, caption)
        End Function
    End Class

    ''' <summary>Asks for a period: start and end date, OK / Annuler.</summary>
    Public Class frmEnterDates
        Inherits slBase.frmBaseDlg

        Private ReadOnly _dates As New slCommun.ucDateRange With {.TitleText = "Période", .Location = New Point(12, 12), .Size = New Size(130, 60)}

        Public Sub New()
            Text = "Choix des dates"
            ClientSize = New Size(240, 84)
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(155, 20)}
            Dim cancel As New Button With {.Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(155, 50)}
            Controls.AddRange({_dates, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        Public ReadOnly Property StartDate As Date
            Get
                Return _dates.StartDate()
            End Get
        End Property

        Public ReadOnly Property EndDate As Date
            Get
                Return _dates.EndDate()
            End Get
        End Property
    End Class

    ''' <summary>A report of lines, each with its level, shown in one dialog.</summary>
    Public Class frmExtendedMessage
        Inherits Form

        Public Enum MessageLevel
            Info
            Notice
            [Error]
        End Enum

        Private ReadOnly _lines As New List(Of KeyValuePair(Of String, MessageLevel))

        Public Sub AddLine(ByVal text As String, ByVal level As MessageLevel)
            _lines.Add(New KeyValuePair(Of String, MessageLevel)(text, level))
        End Sub

        Public Sub AddLineFormat(ByVal level As MessageLevel, ByVal format As String, ByVal ParamArray args() As Object)
            AddLine(String.Format(format, args), level)
        End Sub

        Public Sub AddLineFormat(ByVal format As String, ByVal ParamArray args() As Object)
            AddLine(String.Format(format, args), MessageLevel.Info)
        End Sub

        Public Overloads Function ShowDialog(ByVal title As String, ByVal subtitle As String) As DialogResult
            Text = title
            ClientSize = New Size(800, 400)
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None}
            For Each line In _lines
                list.Items.Add(line.Key).ForeColor = If(line.Value = MessageLevel.Error, Color.Red, If(line.Value = MessageLevel.Notice, Color.DarkOrange, Color.Black))
            Next
            list.Columns.Add("", -1)
            Controls.AddRange({list, ok, New Label With {.Text = subtitle, .Dock = DockStyle.Top, .Font = New Font(Font, FontStyle.Bold)}})
            AcceptButton = ok
            Return ShowDialog()
        End Function
    End Class

End Namespace
