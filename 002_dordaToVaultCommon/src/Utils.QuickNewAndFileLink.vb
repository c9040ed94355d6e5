' Creates new Vault records from quick-new settings and builds web links to Vault files. One
' QNCreate overload adds a custom entity. The other copies a template into the working folder and
' adds that copy as a file. Both then apply the configured category and lifecycle, and wrap the
' result in a VaultEntity. Option Compare Text makes every string "=" and "<>" here
' case-insensitive, so category, lifecycle and property names match regardless of case.
Option Compare Text

Imports dordaTo.Vault.Common.Interfaces
Imports dordaTo.Vault.Common.Entitys
Imports dordaTo.Vault.Common.Delegates
Imports dordaTo.Vault.Common.Enums
Imports dordaTo.Vault.Common.Settings.Data.VaultData
Imports dordaTo.Vault.Common.Settings.QN
Imports dordaTo.Common

Imports System
Imports System.Collections.Generic
Imports System.Linq

Imports VDF = Autodesk.DataManagement.Client.Framework
Imports Vault = Autodesk.DataManagement.Client.Framework.Vault
Imports ADSK = Autodesk.Connectivity.WebServices


''' <summary>
''' Vault related helper methods.
''' </summary>
Partial Public Class Utils

#Region "Quick new create entity methods"

    ''' <summary>
    ''' The definition, category, lifecycle and state are looked up by name in the class's lists
    ''' with First. A name that matches nothing throws InvalidOperationException, after the entity
    ''' may already have been added.
    ''' </summary>
    Private Function QNCreate(ByVal qn As QNCustomEntity, ByVal newName As String) As VaultEntity

        '   add custom entity
        Dim custEntId As Long = (From ce As ADSK.CustEntDef In custEntDefs
                                 Where ce.Name = qn.Entity.InternalName Select ce).First.Id
        ' The entity exists on the server from here on, so a failure in the later steps leaves it
        ' created with only part of its settings.
        Dim custEnt As ADSK.CustEnt =
                    Connection.WebServiceManager.CustomEntityService.AddCustomEntity(custEntId, newName)

        '   update category
        If qn.Category <> String.Empty Then
            Dim cat As ADSK.Cat =
                (From c As ADSK.Cat In cats(VaultEntityType.CUSTENT)
                 Where c.Name = qn.Category Select c).First
            ' Each update call returns the refreshed entity, and custEnt is replaced with it so
            ' later checks compare against server state.
            custEnt = (From c As ADSK.CustEnt In
                     Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityCategories(
                        {custEnt.Id}, {cat.Id}) _
                  Select c).First
        End If

        '   update life cycle and state
        If qn.LifeCycleSchema <> String.Empty AndAlso
                qn.LifeCycleSchemaInitialState <> String.Empty Then
            Dim lcd As ADSK.LfCycDef =
                (From lf As ADSK.LfCycDef In lcDefs
                 Where lf.Name = qn.LifeCycleSchema Select lf).First
            Dim ls As ADSK.LfCycState =
                (From s As ADSK.LfCycState In lcd.StateArray
                 Where s.DispName = qn.LifeCycleSchemaInitialState Select s).First

            ' Lifecycle settings are applied only when the new entity already carries a lifecycle.
            ' Otherwise the configured schema is ignored.
            If Not (custEnt.LfCyc Is Nothing) Then
                ' Changing the definition also sets the state to ls. The state check that follows
                ' then finds a match and makes no second call.
                If Not custEnt.LfCyc.LfCycDefId = lcd.Id Then
                    custEnt = (From c As ADSK.CustEnt In
                          Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityLifeCycleDefinitions(
                            {custEnt.Id}, {lcd.Id}, {ls.Id}, String.Empty) Select c).First
                End If
                If Not custEnt.LfCyc.LfCycStateId = ls.Id Then
                    custEnt = (From c As ADSK.CustEnt In
                          Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityLifeCycleStates(
                            {custEnt.Id}, {ls.Id}, String.Empty) Select c).First
                End If
            End If
        End If

        Return New VaultEntity(Me, custEnt)

    End Function

    ''' <summary>
    ''' Returns Nothing when the user declines to overwrite an existing working-folder file. Callers
    ''' must handle that case.
    ''' </summary>
    Private Function QNCreate(ByVal qn As QNFile, ByVal rootFolder As ADSK.Folder, ByVal newName As String) As VaultEntity

        ' The name gets the template's extension and is placed in the root folder's working
        ' folder. For example, working folder C:\Work\Designs, name P100 and template x.ipt give
        ' C:\Work\Designs\P100.ipt.
        newName = IO.Path.Combine(Connection.WorkingFoldersManager.GetWorkingFolder(rootFolder.FullName).FullPath,
                                  (newName & IO.Path.GetExtension(qn.Template.FullName)))
        '   create directory
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(newName)) Then IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(newName))

        '   if exists, check
        If IO.File.Exists(newName) Then
            If MsgBox("File already exists in working folder, proceed and overwrite?",
                      vbYesNo, "") = vbYes Then
                Misc.DeleteFile(newName)
            Else
                Return Nothing
            End If
        End If
        ' The copy does not overwrite, so it succeeds only because an existing file was deleted
        ' above. If that file is still there, the copy throws.
        IO.File.Copy(qn.Template.FullName, newName)

        ' The local copy is uploaded into rootFolder. From here on, f is the Vault file that all
        ' later updates refer to by MasterId.
        Dim f As ADSK.File = Connection.FileManager.AddFile(
                New VDF.Vault.Currency.Entities.Folder(Connection, rootFolder), String.Empty, Nothing,
                Nothing, Nothing, False,
                New VDF.Currency.FilePathAbsolute(newName))

        '   update category
        If qn.Category <> String.Empty Then
            Dim cat As ADSK.Cat =
                (From c As ADSK.Cat In cats(VaultEntityType.FILE)
                 Where c.Name = qn.Category Select c).First
            f = (From ff As ADSK.File In
                     Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileCategories(
                        {f.MasterId}, {cat.Id}, String.Empty) _
                  Select ff).First
        End If

        '   update life cycle and state
        If qn.LifeCycleSchema <> String.Empty AndAlso
                qn.LifeCycleSchemaInitialState <> String.Empty Then
            Dim lcd As ADSK.LfCycDef =
                (From lf As ADSK.LfCycDef In lcDefs
                 Where lf.Name = qn.LifeCycleSchema Select lf).First
            Dim ls As ADSK.LfCycState =
                (From s As ADSK.LfCycState In lcd.StateArray
                 Where s.DispName = qn.LifeCycleSchemaInitialState Select s).First

            ' As with custom entities, a definition change already sets the state. Unlike custom
            ' entities, FileLfCyc is read without a null check.
            If Not f.FileLfCyc.LfCycDefId = lcd.Id Then
                f = (From ff As ADSK.File In
                     Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleDefinitions(
                        {f.MasterId}, {lcd.Id}, {ls.Id}, String.Empty) Select ff).First
            End If
            If Not f.FileLfCyc.LfCycStateId = ls.Id Then
                f = (From ff As ADSK.File In
                     Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileLifeCycleStates(
                        {f.MasterId}, {ls.Id}, String.Empty) Select ff).First
            End If
        End If

        '   update part number
        If Not qn.PartNumberPropertyName = String.Empty Then
            ' The property is found by system name among the file property definitions. Its value
            ' is set to the file name without extension, so P100.ipt gets part number P100.
            Dim pd As ADSK.PropDef =
                (From p As ADSK.PropDef In Me(VaultEntityType.FILE)
                 Where p.SysName = qn.PartNumberPropertyName Select p).First
            Dim newPN As Dictionary(Of ADSK.PropDef, Object) =
                New Dictionary(Of ADSK.PropDef, Object) From {{pd, IO.Path.GetFileNameWithoutExtension(f.Name)}}
            ExplorerUtils.UpdateFileProperties(f, newPN)
            ' The file is re-read by MasterId so that f holds the version created by the property
            ' update.
            f = Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(f.MasterId)
        End If

        If qn.OpenAndCheckOutAfterCreation Then
            ' Checkout targets the same local path the template was copied to, and the file is
            ' then opened with its associated application.
            f = Connection.WebServiceManager.DocumentService.CheckoutFile(
                         f.Id, ADSK.CheckoutFileOptions.None, System.Environment.MachineName,
                         newName, String.Empty, Nothing)
            Process.Start(newName)
        Else
            If qn.AskFileOpen Then
                If MsgBox("Open and check out new file?",
                         vbYesNo, "") = vbYes Then
                    f = Connection.WebServiceManager.DocumentService.CheckoutFile(
                         f.Id, ADSK.CheckoutFileOptions.None, System.Environment.MachineName,
                         newName, String.Empty, Nothing)
                    Process.Start(newName)
                Else
                    ' The local copy is removed when the file is not opened. The Vault file stays
                    ' in place.
                    Misc.DeleteFile(newName)
                End If
            Else
                Misc.DeleteFile(newName)
            End If
        End If


        ' The VaultEntity wraps the last file version obtained, which may be the checked-out one.
        Return New VaultEntity(Me, f)

    End Function

#End Region

    Public Function GetVaultFileFullLink(ByVal f As ADSK.File, ByVal VaultServerName As String, ByVal VaultDatabaseName As String) As String
        Return GetVaultFileFullLink(f.Id, VaultServerName, VaultDatabaseName)
    End Function

    ''' <summary>
    ''' The file's Vault path is built from its folder's full name and the file name. That path is
    ''' used as the ObjectId of a select command on the server's EntityDataCommandRequest page.
    ''' </summary>
    Public Function GetVaultFileFullLink(ByVal VaultFileID As Long, ByVal VaultServerName As String, ByVal VaultDatabaseName As String) As String
        Dim vaultFile As ADSK.File = Connection.WebServiceManager.DocumentService.GetFileById(VaultFileID)
        Dim vaultFolder As ADSK.Folder = Connection.WebServiceManager.DocumentService.GetFolderById(vaultFile.FolderId)
        Dim filePath As String = vaultFolder.FullName & "/" & vaultFile.Name
        ' Every reserved character is encoded, so "$/Designs/A 1&2.ipt" becomes
        ' "%24%2FDesigns%2FA%201%262.ipt".
        filePath = Uri.EscapeDataString(filePath)
        Dim link As String = "http://" & VaultServerName & "/AutodeskDM/Services/EntityDataCommandRequest.aspx?Vault=" & Uri.EscapeDataString(VaultDatabaseName) & "&ObjectId=" & filePath & "&ObjectType=File&Command=Select"
        Return link
    End Function

End Class
