' Stand-in for the host program (see README): it loads the extension, shows its buttons in a
' tab and group each, runs the method that a button names, and updates the extension.
Imports System.Configuration
Imports System.Reflection
Imports Mono.Data.Sqlite
Imports Syvoza.slBase.extDefs

Public Class Host
    Private Const ExtensionFile As String = "extCegid.dll"
    Private Shared _frmDetail As Type
    Private Shared ReadOnly _files As New List(Of cExtModuleAssociatedFile)

    <STAThread>
    Public Shared Sub Main()
        Dim db = Path.Combine(Application.StartupPath, "Detail.sdf")
        If Not File.Exists(db) Then CreateSample(Application.StartupPath, db)
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "Compta"))

        ' Loaded from its bytes, so that UpdateExtModule can replace the file.
        _frmDetail = Assembly.Load(File.ReadAllBytes(Path.Combine(Application.StartupPath, ExtensionFile))).GetType("extCegid.frmDetail", True)
        Dim buttons As New List(Of cMenuDest)
        _frmDetail.GetMethod("InitModule").Invoke(Nothing, Nothing)
        _frmDetail.GetMethod("AddMenuItems").Invoke(Nothing, {buttons})
        _frmDetail.GetMethod("AddModuleAssociatedFiles").Invoke(Nothing, {_files})

        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        Dim tips As New ToolTip
        For Each b In buttons
            If Not tabs.TabPages.ContainsKey(b.tabName) Then tabs.TabPages.Add(b.tabName, b.tabName)
            Dim tab = tabs.TabPages(b.tabName)
            If Not tab.Controls.ContainsKey(b.groupName) Then tab.Controls.Add(New GroupBox With {.Name = b.groupName, .Text = b.groupName, .Dock = DockStyle.Left, .Width = 12})
            Dim group = tab.Controls(b.groupName)
            Dim button As New Button With {.Text = b.caption, .Image = b.image, .Tag = b.methodName, .TextImageRelation = TextImageRelation.ImageAboveText, .Bounds = New Rectangle(group.Width - 6, 18, 100, 64)}
            group.Width += 106
            tips.SetToolTip(button, b.toolTip)
            AddHandler button.Click, AddressOf RunButton
            group.Controls.Add(button)
        Next
        Dim main As New Form With {.Text = "Syvoza", .ClientSize = New Size(640, 140)}
        main.Controls.Add(tabs)
        Application.Run(main)
    End Sub

    ''' <summary>The sample database: the extension's schema, the stand-in tables, the sample rows.</summary>
    Public Shared Sub CreateSample(ByVal scripts As String, ByVal db As String)
        Using cn As New SqliteConnection("Data Source=" & db), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = String.Concat({"Detail.sql", "Host.sql", "Sample.sql"}.Select(Function(f) File.ReadAllText(Path.Combine(scripts, f))))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs the extension's public shared method that the button names, else the program's own.</summary>
    Private Shared Sub RunButton(ByVal sender As Object, ByVal e As EventArgs)
        Dim name = CStr(DirectCast(sender, Control).Tag)
        Dim method = If(_frmDetail.GetMethod(name, BindingFlags.Public Or BindingFlags.Static), GetType(Host).GetMethod(name))
        method.Invoke(Nothing, Nothing)
    End Sub

    ''' <summary>Copies the extension and its associated files from the update folder (setting
    ''' UpdateFolder) into the program's folder.</summary>
    Public Shared Sub UpdateExtModule()
        Dim folder = Path.Combine(Application.StartupPath, ConfigurationManager.AppSettings("UpdateFolder"))
        If Not Directory.Exists(folder) Then
            MessageBox.Show("Dossier de mise à jour introuvable : " & folder, "Mise à jour")
            Return
        End If
        Dim report As New Text.StringBuilder
        For Each f In _files.Prepend(New cExtModuleAssociatedFile With {.sourceFile = ExtensionFile, .destFile = ExtensionFile})
            Dim source = Path.Combine(folder, f.sourceFile)
            Dim dest = Path.Combine(Application.StartupPath, f.destFile)
            If File.Exists(source) Then
                ' The old file is removed first: a running program keeps the copy it has loaded.
                File.Delete(dest)
                File.Copy(source, dest)
                report.AppendLine("Copié : " & f.destFile)
            Else
                report.AppendLine("Fichier introuvable : " & source)
            End If
        Next
        MessageBox.Show(report.ToString(), "Mise à jour")
    End Sub
End Class
