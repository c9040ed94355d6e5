Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class PropertyTests
        Inherits EntityVaultSeed

        ''' <summary>
        ''' Builds a name-to-value dictionary from alternating name and value arguments. For
        ''' example, Values("Title", "x", "No such", "y") gives two entries. Dictionary.Add throws
        ''' if a name appears twice.
        ''' </summary>
        Private Shared Function Values(ParamArray kv() As Object) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)
            ' Stepping by two keeps kv(i) a name and kv(i + 1) its value.
            For i = 0 To kv.Length - 1 Step 2
                d.Add(CStr(kv(i)), kv(i + 1))
            Next
            Return d
        End Function

        Private Shared Function Conds(ParamArray c() As dordaTo.Common.Settings.PropertyCondition) As List(Of dordaTo.Common.Settings.PropertyCondition)
            Return c.ToList()
        End Function

        ''' <summary>
        ''' Returns the MaxCommittedId the item service reports for the item, which changes once an
        ''' edit has been committed.
        ''' </summary>
        Private Function LatestItemId(itemId As Long) As Long
            Return U.Connection.WebServiceManager.ItemService.GetItemsByIds({itemId})(0).MaxCommittedId
        End Function

        ''' <summary>
        ''' Each type takes the values: a file as a new version that the entity moves to, an item as a
        ''' new committed iteration, the others in place; %USERNAME% becomes the signed-in user.
        ''' </summary>
        <Fact> Public Sub SetPropertyValuesOnEachTypeAndReadThemBack()
            ' The Title check further down expects the entities in the order FILE, FLDR, ITEM, CO,
            ' CUSTENT.
            Dim ents = OneOfEach()
            ' The ids are taken before any write, so the ids the entities hold afterwards can be
            ' compared with them.
            Dim ids = ents.Select(Function(e) e.ID).ToArray()
            For Each e In ents
                U.SetPropertyValues(e, Conds(Cond("Title", "T-" & e.Type.ToString), Cond("Project", "%USERNAME%")))
            Next
            ' The file entity now holds the newest version, while the first version id still has
            ' no Title.
            Assert.Equal(Latest(ids(0)).Id, ents(0).ID)
            Assert.Equal(2, ents(0).Ent.VerNum)
            Assert.Null(V.GetProperty("FILE", ids(0), "Title"))
            ' The item entity keeps its first id, which has no Title. It is therefore moved by
            ' hand to the latest committed iteration before the values are read back.
            Assert.Equal(ids(2), ents(2).ID)
            Assert.Null(V.GetProperty("ITEM", ids(2), "Title"))
            ents(2).ID = LatestItemId(ids(2))
            Assert.NotEqual(ids(2), ents(2).ID)
            ' Each expected Title is "T-" followed by the type name written in the loop, and it is
            ' read back for every type through GetPropertyValue.
            Assert.Equal({"T-FILE", "T-FLDR", "T-ITEM", "T-CO", "T-CUSTENT"}, ents.Select(Function(e) U.GetPropertyValue(e, "Title")))
            ' For every type the %USERNAME% placeholder was replaced by the signed-in user's name.
            Assert.All(ents, Sub(e) Assert.Equal("anna", Prop(e, "Project")))
        End Sub

        ''' <summary>
        ''' The same Title is read in five ways: by display name, by definition, by condition, and
        ''' by class and id with either a condition or a name.
        ''' </summary>
        <Fact> Public Sub GetPropertyValueByNameDefinitionOrConditionNothingWhenUnsetAndErrorWhenUnreadable()
            Dim f = NewFile("$/D/A.ipt")
            V.SetProperty("FILE", f.Id, "Title", "Bracket")
            ' This definition exists but the file does not hold it, so it reads as Nothing. An
            ' unknown name throws instead, with the name in the message.
            V.AddPropertyDefinition("FILE", "Unheld", "Unheld")
            Dim e = Ent(FILE, f.Id), title = U(FILE).First(Function(d) d.DispName = "Title")
            Assert.Equal({"Bracket", "Bracket", "Bracket", "Bracket", "Bracket"},
                         {U.GetPropertyValue(e, "Title"), U.GetPropertyValue(e, title), U.GetPropertyValue(e, Cond("Title", "")), U.GetPropertyValue(FILE, f.Id, Cond("Title", "")), U.GetPropertyValue(FILE, f.Id, "Title")})
            Assert.Null(U.GetPropertyValue(e, "Description"))
            Assert.Null(U.GetPropertyValue(e, "Unheld"))
            Assert.Equal("Property not found: No such", Assert.Throws(Of Exception)(Function() U.GetPropertyValue(e, "No such")).Message)
            Assert.ThrowsAny(Of Exception)(Function() U.GetPropertyValue(FILE, 999999, "Title"))
        End Sub

        ''' <summary>
        ''' The condition list writes its values; the named dictionary refuses an unknown name and writes
        ''' nothing; in both a Nothing clears a value.
        ''' </summary>
        <Fact> Public Sub SetPropertyValuesWritesOrRefusesWhatItCannotWrite()
            Dim e = Ent(FLDR, V.AddFolder("$/P"))
            ' The condition is kept in a variable because the call replaces the placeholder in the
            ' condition object itself, as the Value check below shows.
            Dim user = Cond("Description", "%USERNAME%")
            ' A Nothing value clears Project rather than being skipped.
            U.SetPropertyValues(e, Conds(Cond("Title", "first"), Cond("Project", Nothing), user))
            Assert.Equal({"first", Nothing, "anna"}, {Prop(e, "Title"), Prop(e, "Project"), Prop(e, "Description")})
            Assert.Equal("anna", user.Value)
            ' One unknown name fails the whole dictionary write, so the valid Title in the same
            ' call is not written either.
            Assert.ThrowsAny(Of Exception)(Sub() U.SetPropertyValues(e, Values("Title", "x", "No such", "y")))
            Assert.Equal("first", Prop(e, "Title"))
            U.SetPropertyValues(e, Values("Title", Nothing, "Project", "%USERNAME%"))
            Assert.Equal({Nothing, "anna"}, {Prop(e, "Title"), Prop(e, "Project")})
            ' The overload that takes a class and an id writes to the same folder as the overload
            ' that takes the entity.
            U.SetPropertyValues(FLDR, e.ID, Conds(Cond("Title", "by id")))
            Assert.Equal("by id", Prop(e, "Title"))
        End Sub

        ''' <summary>
        ''' Each handler call is recorded as "stage:entity name:first value", so the order of Before
        ''' and After calls can be asserted.
        ''' </summary>
        Private ReadOnly seen As New List(Of String)
        ''' <summary>
        ''' The values arrive ByRef, so a Before handler that replaces the first entry changes what
        ''' is then written.
        ''' </summary>
        Private Sub OnSetProps(ByRef ent As Entitys.VaultEntity, ByRef vals As Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object), utils As Utils, stage As dordaTo.Common.Enums.BeforeOrAfter)
            seen.Add(stage.ToString & ":" & ent.VaultFullName & ":" & CStr(vals.Values.First))
            ' Only the Before stage rewrites the value; the After stage just records what was
            ' written.
            If stage = dordaTo.Common.Enums.BeforeOrAfter.Before Then vals(vals.Keys.First) = "changed"
        End Sub

        ''' <summary>Before runs first and may change the values; After runs only stage they were written.</summary>
        <Fact> Public Sub OnSetPropsRunsBeforeAndAfter()
            Dim e = Ent(CO, V.AddChangeOrder("CO-1").Id)
            ' The event is shared, so the handler is removed in Finally even when an assertion
            ' throws, which keeps it out of other tests.
            AddHandler Utils.OnSetProps, AddressOf OnSetProps
            Try
                U.SetPropertyValues(e, Values("Title", "given"))
                ' With the lock on, the second write fails after its Before call, so no After
                ' entry follows "refused".
                V.SetLocked("CO", e.ID, True)
                Assert.Throws(Of Exception)(Sub() U.SetPropertyValues(Ent(CO, e.ID), Values("Title", "refused")))
            Finally
                RemoveHandler Utils.OnSetProps, AddressOf OnSetProps
            End Try
            ' The stored Title is the value the Before handler put in, not the value passed to the
            ' call.
            Assert.Equal("changed", Prop(e, "Title"))
            Assert.Equal({"Before:CO-1:given", "After:CO-1:changed", "Before:CO-1:refused"}, seen)
        End Sub

        ''' <summary>Locked entities, and a checked-out file, are refused and keep their values.</summary>
        <Fact> Public Sub LockedEntitiesAreRefused()
            Dim ents = OneOfEach()
            Dim out = NewFile("$/D/B.ipt")
            ' Checking out the extra file must make it refused in the same way as a locked file,
            ' with the same "File" message.
            U.Connection.WebServiceManager.DocumentService.CheckoutFile(out.Id, 0, "pc", "", "", Nothing)
            For Each e In ents
                V.SetLocked(e.Type.ToString, e.ID, True)
            Next
            ' Each entity is rebuilt from its type and id, and the message of each refusal is
            ' collected in order.
            Dim messages = ents.Concat({Ent(FILE, out.Id)}).Select(Function(e) Assert.Throws(Of Exception)(Sub() U.SetPropertyValues(Ent(e.Type, e.ID), Values("Title", "x"))).Message)
            ' The expected messages follow the order of OneOfEach, followed by the checked-out
            ' file.
            Assert.Equal({"File", "Folder", "Item", "Change Order", "Custom entity", "File"}.Select(Function(t) t & " locked, failed update properties"), messages)
            Assert.All(ents, Sub(e) Assert.Null(Prop(e, "Title")))
        End Sub

        ''' <summary>An item update that fails is undone: the edit is dropped, so the item can be edited again.</summary>
        <Fact> Public Sub ItemUpdateErrorIsUndone()
            Dim itm = V.AddItem("I-1")
            ' Writing a definition that only files have to an item makes the item edit fail.
            V.AddPropertyDefinition("FILE", "File only", "FileOnly", isSystem:=True)
            Dim fileOnly = U(FILE).First(Function(d) d.DispName = "File only")
            Dim ex = Assert.Throws(Of Exception)(Sub() U.SetPropertyValues(Ent(ITEM, itm.Id), New Dictionary(Of Autodesk.Connectivity.WebServices.PropDef, Object) From {{fileOnly, "x"}}))
            Assert.StartsWith("Error while editing item: ", ex.Message)
            ' The failed edit leaves no new committed iteration, so the latest id is still the
            ' first one.
            Assert.Equal(itm.Id, LatestItemId(itm.Id))
            ' A second edit succeeds, which shows the failed edit did not leave the item stuck in
            ' editing.
            U.SetPropertyValues(Ent(ITEM, itm.Id), Values("Title", "after"))
            Assert.Equal("after", V.GetProperty("ITEM", LatestItemId(itm.Id), "Title"))
        End Sub

        ''' <summary>All values are read before any is written; a filled target is kept unless overwritten.</summary>
        <Fact> Public Sub CopyProperties()
            Dim e = Ent(CUSTENT, NewCustEnt("Office", "Room").Id)
            SetProp(e, "Title", "T") : SetProp(e, "Project", "P") : SetProp(e, "Description", "D")
            ' All sources are read first. Project gets T, and Description gets P, Project's old
            ' value rather than the T just copied. Thumbnail was empty, so it gets T. Title's
            ' mapping does not overwrite, so Title keeps T.
            U.CopyProperties(e, {Mapping("Title", "Project"), Mapping("Project", "Description"), Mapping("Title", "Thumbnail", False), Mapping("Project", "Title", False)}.ToList())
            Assert.Equal({"T", "T", "P", "T"}, {"Title", "Project", "Description", "Thumbnail"}.Select(Function(n) Prop(e, n)))
            Dim ex = Assert.Throws(Of Exception)(Sub() U.CopyProperties(e, {Mapping("Title", "No such")}.ToList()))
            ' The message nests the set error inside the copy error.
            Assert.StartsWith("Failed copy properties: Failed set propertys in copy properties: ", ex.Message)
            ' A source that can't be read stops the copy; the target keeps its value.
            Assert.Throws(Of Exception)(Sub() U.CopyProperties(e, {Mapping("No such", "Title")}.ToList()))
            ' The failed read left Title as it was.
            Assert.Equal("T", Prop(e, "Title"))
        End Sub

        <Fact> Public Sub UpdatePropertyDefinitionsAddsAndRemovesButNotOnLocked()
            V.AddPropertyDefinition(AllClasses, "Extra", "Extra")
            Dim ws = U.Connection.WebServiceManager
            ' Change orders are left out of this test.
            Dim ents = OneOfEach().Where(Function(e) e.Type <> CO).ToArray()
            Dim extra = U(FILE).First(Function(d) d.DispName = "Extra")
            Dim master = ents(0).ID
            ' Counts the Extra values each entity holds. For the file it reads the latest version
            ' of the first id, because adding a definition to a file makes a new version.
            Dim held = Function() {"FILE", "FLDR", "ITEM", "CUSTENT"}.Select(Function(c, i) ws.PropertyService.GetProperties(c, {If(i = 0, Latest(master).Id, ents(i).ID)}, {extra.Id}).Length)
            Assert.Equal({0, 0, 0, 0}, held())
            U.UpdatePropertyDefinitions(ents, {extra}, {})
            Assert.Equal({1, 1, 1, 1}, held())
            Assert.Equal(2, Latest(master).VerNum)
            ' Skipping the file removes the definition from the other three only, so the file
            ' keeps its value.
            U.UpdatePropertyDefinitions(ents.Skip(1).ToArray(), {}, {extra})
            Assert.Equal({1, 0, 0, 0}, held())
            V.SetLocked("FLDR", ents(1).ID, True)
            ' A locked entity refuses the change with one fixed message.
            Assert.Equal("Entity(s) locked", Assert.Throws(Of Exception)(Sub() U.UpdatePropertyDefinitions({Ent(FLDR, ents(1).ID)}, {extra}, {})).Message)
        End Sub

        ''' <summary>An editor property reads its definition and value; given values it lacks add the definition (a new file version).</summary>
        <Fact> Public Sub VaultPropertyReadsOrAddsItsDefinition()
            ' Extra is a file definition with list values "a" and "b", and the file does not hold
            ' it yet.
            V.AddPropertyDefinition("FILE", "Extra", "Extra", 0, False, "a", "b")
            Dim f = NewFile("$/D/A.ipt")
            V.SetProperty("FILE", f.Id, "Title", "T")
            ' The control name in the editor settings selects which property is loaded.
            Dim gui = Function(name As String) New dordaTo.Common.Settings.PEgui With {.Control = New dordaTo.Common.Settings.PEcontrol With {.Name = name}}
            Dim e = Ent(FILE, f.Id)
            ' With no given values, the property reads its value from the vault.
            Dim title As New Entitys.VaultProperty(U, e, gui("Title"))
            Assert.Equal("T", title.Inst.Val)
            Assert.Equal("Title", title.DefInfo.PropDef.DispName)
            ' A given instance takes precedence over the stored value.
            Dim given As New Entitys.VaultProperty(U, e, gui("Title"), {New Autodesk.Connectivity.WebServices.PropInst With {.PropDefId = title.Def.Id, .Val = "given"}})
            Assert.Equal("given", given.Inst.Val)
            ' An empty given array lacks Extra, so the definition is added. This makes a new file
            ' version, and the entity moves to it.
            Dim extra As New Entitys.VaultProperty(U, e, gui("Extra"), {})
            Assert.Equal(Latest(f.MasterId).Id, e.ID)
            Assert.Equal(2, e.Ent.VerNum)
            Assert.Equal(extra.Def.Id, extra.Inst.PropDefId)
            Assert.Null(extra.Inst.Val)
            Assert.Equal({"a", "b"}, extra.DefInfo.ListValArray)
        End Sub
    End Class
End Namespace
