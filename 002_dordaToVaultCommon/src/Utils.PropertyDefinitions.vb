#Region "Imports"
Imports System.Xml.Serialization
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.JobProcessor.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Library
Imports dordaTo.Common
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Enums
#End Region

Partial Public Class Utils

#Region "Properties"
    '-------------------------------------------------------------'
    '-------------------------  PUBLIC  --------------------------'
    '-------------------------------------------------------------'
#End Region

#Region "Methods"

    '-------------------------------------------------------------'
    '--------------------------  PUBLIC  -------------------------'
    '-------------------------------------------------------------'
    Public Sub UpdatePropertyDefinitions(ents As VaultEntity(), pDefsAdd As PropDef(), pDefsRemove As PropDef())
        ' Changes which property definitions are attached to a mixed batch of Vault entities, with
        ' one web service call per entity kind. The whole batch is rejected if any entity is
        ' locked. The add and remove definitions are then reduced to id arrays once. The entities
        ' are filtered by type and sent to the document, folder, custom entity or item service.
        ' Kinds other than these four are skipped.
        If ents.Any(Function(ent) ent.Locked) Then
            ' This check runs before any service call, so one locked entity stops the update for
            ' every kind in the batch.
            Throw New Exception("Entity(s) locked")
        End If

        ' The same two id arrays go to every call below, so each entity kind gets an identical set
        ' of definitions added and removed.
        Dim propDefIdsToAdd = pDefsAdd.Select(Function(d) d.Id).ToArray()
        Dim propDefIdsToRemove = pDefsRemove.Select(Function(d) d.Id).ToArray()

        'file properties
        If ents.Any(Function(ent) ent.Type = VaultEntityType.FILE) Then
            ' Files are addressed by master id, so the cast of Ent to File must hold for every
            ' FILE entry. The final string is the comment sent with the change.
            Connection.WebServiceManager.DocumentService.UpdateFilePropertyDefinitions(ents.
                Where(Function(e) e.Type = VaultEntityType.FILE).
                Select(Function(e) DirectCast(e.Ent, File).MasterId).ToArray(),
                                         propDefIdsToAdd,
                                         propDefIdsToRemove,
                                         "Add/remove property")
        End If

        'folder properties
        If ents.Any(Function(ent) ent.Type = VaultEntityType.FLDR) Then
            ' Folders are addressed by the wrapper's ID, and this call takes no comment text.
            ' Calls run one after another, so if this one throws, the file changes above have
            ' already been sent.
            Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderPropertyDefinitions(ents.
                Where(Function(e) e.Type = VaultEntityType.FLDR).
                Select(Function(e) e.ID).ToArray(),
                                         propDefIdsToAdd,
                                         propDefIdsToRemove)
        End If

        'custom entity
        If ents.Any(Function(ent) ent.Type = VaultEntityType.CUSTENT) Then
            ' Custom entities are also addressed by the wrapper's ID.
            Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityPropertyDefinitions(ents.
                Where(Function(e) e.Type = VaultEntityType.CUSTENT).
                Select(Function(e) e.ID).ToArray(),
                propDefIdsToAdd,
                propDefIdsToRemove)
        End If

        'item properties
        If ents.Any(Function(ent) ent.Type = VaultEntityType.ITEM) Then
            ' Items, like files, are addressed by master id from the cast Ent and carry the same
            ' comment text.
            Connection.WebServiceManager.ItemService.UpdateItemPropertyDefinitions(ents.
                Where(Function(e) e.Type = VaultEntityType.ITEM).
                Select(Function(e) DirectCast(e.Ent, Item).MasterId).ToArray(),
                                         propDefIdsToAdd,
                                         propDefIdsToRemove,
                                         "Add/remove property")
        End If
    End Sub


#End Region

End Class
