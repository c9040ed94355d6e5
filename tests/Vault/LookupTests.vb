Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class LookupTests
        Inherits EntityVaultSeed

        ''' <summary>The lookups list the vault's definitions, read once and kept by the Utils.</summary>
        <Fact> Public Sub LookupsListTheVaultsDefinitionsAndKeepThem()
            ' Each definition is added under a display name and a system name. pDefsVDF below is
            ' keyed by the system name.
            V.AddPropertyDefinition("FILE", "Part Number", "PartNumber")
            V.AddCategory("FILE", "Part") : V.AddCategory("FLDR", "Project")
            V.AddLifeCycleDefinition("Flow", "Work", "*Released")
            V.AddNumberingScheme("Sequential", "P-")
            V.AddCustomEntityDefinition("Office")
            V.AddRevisionDefinition("Standard")
            ' Each call reads the lookups again from the same Utils. FILE lists the five seeded
            ' properties plus Part Number, while FLDR keeps only the five seeded ones.
            Dim names = Function() New Object() {U(FILE).Select(Function(d) d.DispName), U(FLDR).Count, U.cats(FILE).Select(Function(c) c.Name), U.cats(FLDR).Single.Name,
                                                 U.lcDefs.Single.Name, U.numSchms.Single.Name, U.custEntDefs.Single.Name, U.revDefs.Single.DispName}
            Dim expected = New Object() {New String() {"Description", "Project", "Title", "Thumbnail", "Category Name", "Part Number"}, 5, New String() {"Part"}, "Project", "Flow", "Sequential", "Office", "Standard"}
            Assert.Equal(expected, names())
            Assert.Equal("Part Number", U.pDefsVDF("PartNumber").DisplayName)
            Assert.Equal("EntityIcon", U.pDefEntIcon.SystemName)
            ' What the vault gains later is not seen by this Utils, but by a new one.
            V.AddPropertyDefinition(AllClasses, "Later", "Later") : V.AddCategory("FILE", "Later") : V.AddLifeCycleDefinition("Later") : V.AddNumberingScheme("Later")
            V.AddCustomEntityDefinition("Later") : V.AddRevisionDefinition("Later")
            ' The results are unchanged after the vault gained definitions, so the lookups were
            ' kept from their first read.
            Assert.Equal(expected, names())
            Assert.Same(U.pDefsVDF, U.pDefsVDF)
            ' A new Utils on the same connection reads both lifecycle definitions, Flow and Later.
            Assert.Equal(2, New Utils(U.Connection).lcDefs.Count)
        End Sub

        <Fact> Public Sub ConvertEntityMapsEachTypeBothWaysAndRefusesOthers()
            Dim ents = OneOfEach()
            ' Converting with a connection maps each type to its framework entity. The entity's
            ' iteration ID equals the vault entity's ID.
            Assert.Equal({"FileIteration", "Folder", "ItemRevision", "ChangeOrder", "CustomObject"}, ents.Select(Function(e) Utils.ConvertEntity(U.Connection, e).GetType().Name))
            Assert.Equal(ents.Select(Function(e) e.ID), ents.Select(Function(e) Utils.ConvertEntity(U.Connection, e).EntityIterationId))
            Assert.Throws(Of Exception)(Function() Utils.ConvertEntity(U.Connection, Ent(Enums.VaultEntityType.LINK, 1)))
            Dim types = {FILE, FLDR, ITEM, CO}
            ' Converting a type and back returns the same type. EntityClassId is the class name
            ' string.
            Assert.Equal({"FILE", "FLDR", "ITEM", "CO"}, types.Select(Function(t) Utils.ConvertEntity(Utils.ConvertEntity(t)).ToString()))
            Assert.Equal({"FILE", "FLDR", "ITEM", "CO"}, types.Select(Function(t) Utils.ConvertEntity(t).EntityClassId))
            ' With a string argument, a type converts to its context-menu value instead. CUSTENT
            ' is refused by both type-only forms, though the connection form above handles it.
            Assert.Equal({"FileContextMenu", "FolderContextMenu", "ItemContextMenu", "ChangeOrderContextMenu"}, types.Select(Function(t) Utils.ConvertEntity(t, "").ToString()))
            Assert.Throws(Of Exception)(Function() Utils.ConvertEntity(CUSTENT))
            Assert.Throws(Of Exception)(Function() Utils.ConvertEntity(CUSTENT, ""))
        End Sub

        ''' <summary>Entities that look alike share a key, and the icon of a key is fetched once.</summary>
        <Fact> Public Sub IconKeysAndEntityIcons()
            Dim a = NewFile("$/D/A.ipt", Autodesk.Connectivity.WebServices.FileClassification.DesignDocument)
            Dim itm = V.AddItem("I-1", V.AddCategory("ITEM", "Part"))
            Dim libId = V.AddFolder("$/Lib", isLibrary:=True)
            Dim ce = NewCustEnt("Office", "Room 1")
            Dim keys = {Ent(FILE, a.Id), Ent(FLDR, 1), Ent(FLDR, libId), Ent(ITEM, itm.Id), Ent(CUSTENT, ce.Id), Ent(CO, V.AddChangeOrder("CO-1").Id)}.Select(AddressOf Utils.GetIconKey)
            ' A file's key joins its classification and extension, and an item's joins its
            ' category name with a flag. A custom entity's key starts with its definition ID, and
            ' a change order's key is empty. A folder's key joins three flags: the root folder
            ' gives "FalseFalseTrue" and the library gives "TrueFalseFalse".
            Assert.Equal({"DesignDocument.ipt", "FalseFalseTrue", "TrueFalseFalse", "PartFalse", ce.CustEntDefId & "False", ""}, keys)
            V.SetLocked("FLDR", libId, True)
            ' Locking the library folder turns its second flag True.
            Assert.Equal("TrueTrueFalse", Utils.GetIconKey(Ent(FLDR, libId)))
            Dim e = Ent(FILE, a.Id)
            Assert.Equal(16, U.EntityIcon(e).Width)
            ' The icon of an entity is kept after the first read, so reading it again gives the
            ' same object.
            Assert.Same(e.Icon, e.Icon)
            ' A second design document with the same ".ipt" key also gets a 16-pixel icon.
            Assert.Equal(16, Ent(FILE, NewFile("$/D/B.ipt", Autodesk.Connectivity.WebServices.FileClassification.DesignDocument).Id).Icon.Height)
            ' A LINK can't be converted for its icon, but its empty key is a change order's, so it is found cached.
            Assert.Throws(Of Exception)(Function() U.EntityIcon(Ent(Enums.VaultEntityType.LINK, 1)))
            Assert.Equal(16, U.EntityIcon(Ent(CO, V.AddChangeOrder("CO-2").Id)).Width)
            Assert.Equal(16, U.EntityIcon(Ent(Enums.VaultEntityType.LINK, 1)).Width)
        End Sub
    End Class
End Namespace
