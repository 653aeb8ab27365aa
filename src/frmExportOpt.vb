''' <summary>
''' Dialog gathering export settings. On load it replaces the designer's elemSel with a ucMagSel
''' built from it, re-adds it to the form and sets its selection mode; callers then read the date
''' range and the include-exported checkbox.
''' </summary>
Public Class frmExportOpt
    Private Sub frmExportOpt_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Controls.Remove(elemSel)
        elemSel = New Syvoza.slCommun.ucMagSel(elemSel)
        Controls.Add(elemSel)
        elemSel.InitSelectionMode()
    End Sub

    Public ReadOnly Property StartDate() As Date
        Get
            Return DateSel.StartDate()
        End Get
    End Property

    Public ReadOnly Property EndDate() As Date
        Get
            Return DateSel.EndDate()
        End Get
    End Property

    Public ReadOnly Property IncludeExported() As Boolean
        Get
            Return chkIncludeExport.Checked
        End Get
    End Property

End Class
