Imports Syvoza.slBase.extDefs
Imports Xunit

Public Class MenuTests
    ''' <summary>
    ''' Both Shared methods fill the lists they are given. The test expects two buttons in this
    ''' order, both on tab rbTabCaisses in group Cegid with an image; ExportCaisse is the method
    ''' ExportTests drives. FileHelpers.dll keeps its own name as destination.
    ''' </summary>
    <Fact>
    Public Sub AddsTwoButtonsInCegidGroupAndListsFileHelpers()
        Dim buttons As New List(Of cMenuDest)
        frmDetail.AddMenuItems(buttons)
        Dim files As New List(Of cExtModuleAssociatedFile)
        frmDetail.AddModuleAssociatedFiles(files)

        Assert.Equal({"ExportCaisse", "UpdateExtModule"}, buttons.Select(Function(b) b.methodName))
        Assert.Equal({"Export Caisses", "Mise à jour"}, buttons.Select(Function(b) b.caption))
        Assert.All(buttons, Sub(b)
                                Assert.Equal("rbTabCaisses", b.tabName)
                                Assert.Equal("Cegid", b.groupName)
                                Assert.NotNull(b.image)
                            End Sub)
        Assert.Equal("Mise à jour du module", buttons(1).toolTip)
        Assert.Equal("FileHelpers.dll", files.Single().sourceFile)
        Assert.Equal("FileHelpers.dll", files.Single().destFile)
    End Sub
End Class
