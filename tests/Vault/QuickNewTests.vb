Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class QuickNewTests
        ''' <summary>
        ''' xUnit makes a new instance for each test, so the scheme, folder and template below start
        ''' fresh every time.
        ''' </summary>
        Private ReadOnly S As New FileVaultSeed
        Private ReadOnly ws As Autodesk.Connectivity.WebServicesTools.WebServiceManager = S.U.Connection.WebServiceManager
        Private ReadOnly Proj As Autodesk.Connectivity.WebServices.Folder

        Sub New()
            ' The scheme "Parts" has the prefix "P-" and three digits, so the first number is
            ' P-001.
            S.V.AddNumberingScheme("Parts", "P-", 3)
            S.V.SetProperty("FLDR", S.V.AddFolder("$/Proj"), "Project", "PRJ")
            Proj = ws.DocumentService.GetFolderByPath("$/Proj")
            IO.Directory.CreateDirectory(S.Local("tpl"))
            ' The template's text is what the created files are expected to contain.
            IO.File.WriteAllText(S.Local("tpl", "Part.ipt"), "template")
        End Sub

        ''' <summary>
        ''' Builds a quick-new file from the given number scheme and the template.
        ''' </summary>
        Private Function Qn(Optional scheme As String = "Parts") As Settings.QN.QNFile
            Return New Settings.QN.QNFile With {.NumberScheme = scheme, .Template = New dordaTo.Common.Settings.Template With {.FullName = S.Local("tpl", "Part.ipt")}}
        End Function

        Private Function Files() As String()
            ' The If turns a Nothing result into an empty array, so an empty folder gives no
            ' names.
            Return If(ws.DocumentService.GetLatestFilesByFolderId(Proj.Id, True), {}).Select(Function(f) f.Name).ToArray()
        End Function

        <Fact> Public Sub QuickNewFileFromTemplateWithNumberCategoryLifecycleAndPartNumber()
            Dim lc = S.V.AddLifeCycleDefinition("Flexible Release Process", "Work In Progress", "*Released")
            S.V.AddCategory("FILE", "Engineering", lc.Id)
            Dim q = Qn()
            q.Category = "Engineering" : q.LifeCycleSchema = "Flexible Release Process" : q.LifeCycleSchemaInitialState = "Released" : q.PartNumberPropertyName = "PartNumber"
            Dim created = S.U.QNCreate(q, Proj)
            Dim f As Autodesk.Connectivity.WebServices.File = created.Ent
            Assert.Equal("$/Proj/P-001.ipt", created.VaultFullName)
            Assert.Equal({"template", "Engineering", "Released", "P-001"}, {S.Content(f.Id), f.Cat.CatName, f.FileLfCyc.LfCycStateName, CStr(S.V.GetProperty("FILE", f.Id, "Part Number"))})
            ' The file was not opened, so no copy is left in the working folder.
            Assert.False(IO.File.Exists(S.Local("work", "Proj", "P-001.ipt")))
        End Sub

        <Fact> Public Sub NameFromCustomSchemeOrStaticName()
            Dim q = Qn("")
            ' The parts separated by ";" are the next Parts number, "-", the folder's Project
            ' value, "-" and the template name. This gives P-001-PRJ-Part.ipt.
            q.CustomNameScheme = "Scheme%Parts;-;Folder%Project;-;Template"
            Assert.Equal("P-001-PRJ-Part.ipt", CType(S.U.QNCreate(q, Proj).Ent, Autodesk.Connectivity.WebServices.File).Name)
            ' The static name takes precedence over the scheme and gives Fixed.ipt, here with the
            ' scheme name in lower case.
            q.StaticNameWithoutExtension = "Fixed"
            q.NumberScheme = "parts"
            Assert.Equal("Fixed.ipt", CType(S.U.QNCreate(q, Proj).Ent, Autodesk.Connectivity.WebServices.File).Name)
            Dim folderPart As New Settings.QN.QNCustomEntity With {.CustomNameScheme = "Folder%Project"}
            ' A custom entity whose name scheme uses a folder part is refused.
            Assert.StartsWith("Can't use folder", Assert.Throws(Of Exception)(Function() S.U.QNCreate(folderPart, Proj)).Message)
        End Sub

        <Fact> Public Sub NameDialogProposesTheNameAndCancelOrDeclinedOverwriteCreateNothing()
            Dim q = Qn() : q.AskForName = True
            Dim created As Entitys.VaultEntity = Nothing
            ' The returned list shows the proposed name P-001. The answer "Typed" becomes the
            ' name, and the extension is kept.
            Assert.Equal({"P-001"}, FileVaultSeed.Answering(Sub() created = S.U.QNCreate(q, Proj), "Typed"))
            Assert.Equal("$/Proj/Typed.ipt", created.VaultFullName)
            ' Cancelling the dialog creates nothing.
            FileVaultSeed.Answering(Sub() created = S.U.QNCreate(q, Proj), DialogResult.Cancel)
            Assert.Null(created)
            q.AskForName = False
            ' The third call draws P-003, since each earlier call took a number even when it was
            ' cancelled. A local file of that name triggers the overwrite question.
            IO.File.WriteAllText(S.Local("work", "Proj", "P-003.ipt"), "mine")
            Dim asked = FileVaultSeed.Answering(Sub() created = S.U.QNCreate(q, Proj), DialogResult.No)
            Assert.Equal({"|File already exists in working folder, proceed and overwrite?"}, asked)
            Assert.Null(created)
            ' Only the typed file reached the vault.
            Assert.Equal({"Typed.ipt"}, Files())
        End Sub

        <Fact> Public Sub QuickNewFileIsCheckedOutAndKeptWhenAsked()
            ' The new file is opened as its type's program would be: here the template is a script that exits.
            IO.File.WriteAllText(S.Local("tpl", "Part.ipt"), "#!/bin/sh" & vbLf)
            ' Making the template executable lets opening the new file run it as a script that
            ' exits.
            Process.Start("chmod", "+x " & S.Local("tpl", "Part.ipt")).WaitForExit()
            Dim q = Qn() : q.AskFileOpen = True
            Dim created As Entitys.VaultEntity = Nothing
            FileVaultSeed.Answering(Sub() created = S.U.QNCreate(q, Proj), DialogResult.Yes)
            Dim f As Autodesk.Connectivity.WebServices.File = created.Ent
            ' When the answer is Yes, the file stays checked out and its local copy stays in the
            ' working folder.
            Assert.True(f.CheckedOut)
            Assert.True(IO.File.Exists(S.Local("work", "Proj", "P-001.ipt")))
        End Sub

        <Fact> Public Sub QuickNewFolderIsReusedOrMadeWithCategoryAndLifecycle()
            Dim lc = S.V.AddLifeCycleDefinition("Project Process", "Planning", "Active")
            S.V.AddCategory("FLDR", "Project", lc.Id)
            Dim q As New Settings.QN.QNFolder With {.StaticNameWithoutExtension = "Sub", .LifeCycleSchema = "Project Process", .LifeCycleSchemaInitialState = "Active"}
            Dim made As Autodesk.Connectivity.WebServices.Folder = S.U.QNCreate(q, Proj).Ent
            ' StateArray(1) is the second state, "Active", the one asked for as the initial state.
            Assert.Equal({"$/Proj/Sub", "Project", lc.StateArray(1).Id.ToString()}, {made.FullName, made.Cat.CatName, made.LfCyc.LfCycStateId.ToString()})
            ' A second call with the same name returns the existing folder instead of making
            ' another.
            Assert.Equal(made.Id, CType(S.U.QNCreate(q, Proj).Ent, Autodesk.Connectivity.WebServices.Folder).Id)
        End Sub

        <Fact> Public Sub QuickNewCustomObjectWithCategoryAndLifecycle()
            S.V.AddCustomEntityDefinition("Office")
            Dim lc = S.V.AddLifeCycleDefinition("Room Process", "Planned", "Used")
            S.V.AddCategory("CUSTENT", "Rooms", lc.Id)
            Dim q As New Settings.QN.QNCustomEntity With {.StaticNameWithoutExtension = "Room 1", .Category = "Rooms", .LifeCycleSchema = "Room Process", .LifeCycleSchemaInitialState = "Used"}
            ' No parent folder is passed when creating a custom object.
            Dim made = S.U.QNCreate(q)
            Dim ce As Autodesk.Connectivity.WebServices.CustEnt = made.Ent
            Assert.Equal({"Room 1", "Rooms", lc.StateArray(1).Id.ToString()}, {made.VaultFullName, ce.Cat.CatName, ce.LfCyc.LfCycStateId.ToString()})
        End Sub
    End Class
End Namespace
