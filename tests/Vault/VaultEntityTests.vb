Namespace Global.dordaTo.Vault.Common.Tests
    ''' <summary>
    ''' This collection keeps these tests from running alongside the other vault tests.
    ''' </summary>
    <Collection("Vault")>
    Public Class VaultEntityTests
        Inherits EntityVaultSeed

        ''' <summary>An entity made from type and ID loads itself and tells its names, place and category.</summary>
        <Fact> Public Sub EntityValuesForEachType()
            Dim ws = U.Connection.WebServiceManager
            Dim f = NewFile("$/D/E/A.ipt")
            f = ws.DocumentServiceExtensions.UpdateFileCategories({f.MasterId}, {V.AddCategory("FILE", "Part")}, "")(0)
            Dim folderId = V.AddFolder("$/P", categoryId:=V.AddCategory("FLDR", "Project"))
            Dim itm = V.AddItem("I-1", V.AddCategory("ITEM", "Assembly"))
            Dim ce = NewCustEnt("Office", "Room 1")
            ws.CustomEntityService.UpdateCustomEntityCategories({ce.Id}, {V.AddCategory("CUSTENT", "Room")})
            Dim ents = {Ent(FILE, f.Id), Ent(FLDR, folderId), Ent(ITEM, itm.Id), Ent(CO, V.AddChangeOrder("CO-1").Id), Ent(CUSTENT, ce.Id)}
            ' Each entity's ID equals the ID of the object it loaded.
            Assert.Equal(ents.Select(Function(e) e.ID), ents.Select(Function(e) CLng(e.Ent.Id)))
            Assert.Equal({"$/D/E/A.ipt", "$/P", "I-1", "CO-1", "Room 1"}, ents.Select(Function(e) e.VaultFullName))
            ' A change order has no category, so a fixed text comes back instead of an exception.
            Assert.Equal({"Part", "Project", "Assembly", "VaultEntityType has no category", "Room"}, ents.Select(Function(e) e.CategoryName))
            ' Only files and folders have a parent folder. The root's child "$/P" reports "$".
            Assert.Equal({"$/D/E", "$"}, ents.Take(2).Select(Function(e) e.ParentFolder.FullName))
            ' The physical path mirrors the vault path under the working root.
            Assert.Equal(IO.Path.Combine(V.WorkingRoot, "D", "E", "A.ipt"), ents(0).PhysicalFullName)
            Assert.Equal(IO.Path.Combine(V.WorkingRoot, "P"), ents(1).PhysicalFullName)
            For Each e In ents.Skip(2)
                ' Types without a vault folder throw for both the folder and the path.
                Assert.Throws(Of Exception)(Function() e.ParentFolder)
                Assert.Throws(Of Exception)(Function() e.PhysicalFullName)
            Next
            Assert.All(ents, Sub(e) Assert.False(e.Locked))
            ' Change orders are left out of the icon check. Every other type gives a 16-pixel-wide
            ' icon.
            Assert.All(ents.Where(Function(e) e.Type <> CO), Sub(e) Assert.Equal(16, e.Icon.Width))
            Assert.Equal("UpToDate", ents(0).Status.Tag)
        End Sub

        <Fact> Public Sub EntReloadsWhenTheIdMovesAndStatusFollowsTheVersion()
            Dim f = NewFile("$/D/A.ipt")
            Dim e = Ent(FILE, f.Id), old = Ent(FILE, f.Id)
            Assert.Equal(1, e.Ent.VerNum)
            Dim v2 = U.Connection.WebServiceManager.DocumentServiceExtensions.UpdateFileCategories({f.MasterId}, {V.AddCategory("FILE", "Part")}, "")(0)
            ' The entity has already loaded version 1 and keeps it although the server now has
            ' version 2.
            Assert.Equal(1, e.Ent.VerNum)
            ' Setting ID makes the entity load again, which picks up version 2.
            e.ID = v2.Id
            Assert.Equal(2, e.Ent.VerNum)
            ' old still holds version 1, which is no longer the latest, so its status is
            ' "Outdated".
            Assert.Equal("Outdated", old.Status.Tag)
            Assert.Equal("UpToDate", e.Status.Tag)
        End Sub

        ''' <summary>Locked is read from the loaded entity; once True it stays True.</summary>
        <Fact> Public Sub LockedForEachType()
            Dim ents = OneOfEach()
            Assert.All(ents, Sub(e) Assert.False(e.Locked))
            For Each e In ents
                V.SetLocked(e.Type.ToString, e.ID, True)
            Next
            ' These entities read Locked as False earlier and keep that value, so locking on the
            ' server does not show through.
            Assert.All(ents, Sub(e) Assert.False(e.Locked))
            Dim fresh = ents.Select(Function(e) Ent(e.Type, e.ID)).ToArray()
            ' New entities load after the lock, so they report True.
            Assert.All(fresh, Sub(e) Assert.True(e.Locked))
            For Each e In ents
                V.SetLocked(e.Type.ToString, e.ID, False)
            Next
            ' Unlocking on the server does not reach entities that have already read True.
            Assert.All(fresh, Sub(e) Assert.True(e.Locked))
        End Sub

        ''' <summary>The thumbnail is rendered once, at the first size asked; none gives Nothing.</summary>
        <Fact> Public Sub ThumbnailRendersTheStoredPicture()
            Dim f = NewFile("$/D/A.ipt"), g = NewFile("$/D/B.ipt")
            Using bmp As New Bitmap(40, 30), ms As New IO.MemoryStream
                bmp.Save(ms, Imaging.ImageFormat.Png)
                V.SetProperty("FILE", f.Id, "Thumbnail", ms.ToArray())
            End Using
            Dim e = Ent(FILE, f.Id)
            ' The stored 40×30 picture is scaled to the first size asked.
            Assert.Equal(New Size(20, 15), e(20, 15).Size)
            ' A second, larger request returns the same 20×15 image rather than rendering again.
            Assert.Equal(New Size(20, 15), e(64, 64).Size)
            ' A file without a stored thumbnail gives Nothing instead of an empty image.
            Assert.Null(Ent(FILE, g.Id)(20, 15))
        End Sub
    End Class
End Namespace
