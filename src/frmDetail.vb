Public Class frmDetail

    Public Shared Sub InitModule()
        ' fonction d'initialisation spécifique à l'extension
    End Sub


    ' Ajout de boutons pour accéder aux fonctions de l'extension.
    Public Shared Sub AddMenuItems(ByVal buttons As List(Of Syvoza.slBase.extDefs.cMenuDest))

        ' ajouter le bouton pour l'export des caisses vers Cegid
        buttons.Add(New Syvoza.slBase.extDefs.cMenuDest("rbTabCaisses", "Cegid", "Export Caisses", "ExportCaisse", My.Resources.DbExport))

        ' ajout du bouton pour déclencher la MAJ de l'extension
        buttons.Add(New Syvoza.slBase.extDefs.cMenuDest("rbTabCaisses", "Cegid", "Mise à jour", "UpdateExtModule", My.Resources.update_32, "Mise à jour du module"))

    End Sub

    ' Ajout de fichiers associés à l'extension devant être copiés durant la mise à jour.
    Public Shared Sub AddModuleAssociatedFiles(ByRef associatedFiles As List(Of Syvoza.slBase.extDefs.cExtModuleAssociatedFile))
        ' FileHelpers.dll is copied with the extension during update because the journal record
        ' layout is written through it.
        associatedFiles.Add(New Syvoza.slBase.extDefs.cExtModuleAssociatedFile() With {.sourceFile = "FileHelpers.dll", .destFile = "FileHelpers.dll"})
    End Sub


    ''' <summary>
    ''' The export stops before any date is asked for when the split sales account option is empty.
    ''' Cancelling the date dialog exports nothing.
    ''' </summary>
    Public Shared Sub ExportCaisse()

        If String.IsNullOrEmpty(Syvoza.slCommun.defs.gGlobalOptions.ExportComptableNomCompteVenteDedouble) Then
            Syvoza.slTools.SyvozaMessage.Show("L'option 'Compte vente dédoublé' n'a pas été renseignée dans les options de Syvoza Admin.", "Export comptable")
            Exit Sub
        End If

        ' Choix des dates pour lesquelles exporter
        Using frm As New Syvoza.slTools.frmEnterDates
            If frm.ShowDialog <> DialogResult.OK Then Exit Sub
            cExportCaisse.Export(frm.StartDate, frm.EndDate)
        End Using

    End Sub


End Class
