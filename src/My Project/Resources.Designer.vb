Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>Images of the extension's buttons, embedded from Resources\*.png.</summary>
    Friend Module Resources

        Private Function GetImage(ByVal name As String) As Global.System.Drawing.Bitmap
            Return New Global.System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream(name))
        End Function

        Friend ReadOnly Property DbExport() As Global.System.Drawing.Bitmap
            Get
                Return GetImage("DbExport")
            End Get
        End Property

        Friend ReadOnly Property update_32() As Global.System.Drawing.Bitmap
            Get
                Return GetImage("update_32")
            End Get
        End Property
    End Module
End Namespace
