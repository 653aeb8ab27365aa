' Stand-in for the host program's Syvoza.slBase library (see README).
Namespace slBase

    ''' <summary>Base of the program's dialogs: a fixed dialog centred on its owner.</summary>
    Public Class frmBaseDlg
        Inherits Form

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
        End Sub
    End Class

    Namespace extDefs

        ''' <summary>A button that an extension adds to a tab and group of the program's ribbon.</summary>
        Public Class cMenuDest
            Public ReadOnly tabName, groupName, caption, methodName, toolTip As String
            Public ReadOnly image As Image

            Public Sub New(ByVal tabName As String, ByVal groupName As String, ByVal caption As String, ByVal methodName As String, ByVal image As Image, Optional ByVal toolTip As String = "")
                Me.tabName = tabName
                Me.groupName = groupName
                Me.caption = caption
                Me.methodName = methodName
                Me.image = image
                Me.toolTip = toolTip
            End Sub
        End Class

        ''' <summary>A file that the program's update copies along with the extension.</summary>
        Public Class cExtModuleAssociatedFile
            Public sourceFile As String
            Public destFile As String
        End Class

    End Namespace
End Namespace
