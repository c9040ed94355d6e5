Namespace Global.dordaTo.Vault.Common.Tests
    <Collection("Vault")>
    Public Class ConditionTests
        Inherits EntityVaultSeed

        ''' <summary>
        ''' The constants give names to the numeric enum values these tests rely on. Value 0 is also
        ''' the operator Cond uses by default, which matches the whole value.
        ''' </summary>
        Private Const AllOf As dordaTo.Common.Enums.AllOrAny = 0, AnyOf As dordaTo.Common.Enums.AllOrAny = 1, NoneOf As dordaTo.Common.Enums.AllOrAny = 2
        Private Const Has As dordaTo.Common.Enums.ConditionOperator = 1, Starts As dordaTo.Common.Enums.ConditionOperator = 2, Ends As dordaTo.Common.Enums.ConditionOperator = 3

        ''' <summary>
        ''' Every list must pass; a list passes when All, Any or None of its conditions match the
        ''' entity's values, each operator ignoring case.
        ''' </summary>
        <Fact> Public Sub ValidatePropertyConditionsOverAllAnyAndNone()
            Dim e = Ent(FILE, NewFile("$/D/A.ipt").Id)
            SetProp(e, "Title", "Bracket-100")
            ' Each condition matches "Bracket-100" in a different letter case. This shows that
            ' each operator ignores case.
            Dim eq = Cond("Title", "bracket-100"), has_ = Cond("Title", "KET", Has), starts_ = Cond("Title", "brack", Starts), ends_ = Cond("Title", "-100", Ends)
            ' Each miss fails for its own reason: "bolt" is nowhere in the value. "Bracket" is
            ' only a prefix, but the default operator needs the whole value. "100" ends the value
            ' rather than starting it, and "Brack" starts it rather than ending it.
            Dim misses = {Cond("Title", "bolt", Has), Cond("Title", "Bracket"), Cond("Title", "100", Starts), Cond("Title", "Brack", Ends)}
            Dim check = Function(mode As dordaTo.Common.Enums.AllOrAny, c As IEnumerable(Of dordaTo.Common.Settings.PropertyCondition)) U.ValidatePropertyConditions(e, CondList(mode, c.ToArray()))
            Assert.True(check(AllOf, {eq, has_, starts_, ends_}))
            ' A single miss, misses(3) ("Brack" as an ending), fails the All list.
            Assert.False(check(AllOf, {eq, has_, starts_, misses(3)}))
            Assert.True(check(AnyOf, misses.Concat({ends_})))
            Assert.False(check(AnyOf, misses))
            Assert.True(check(NoneOf, misses))
            Assert.False(check(NoneOf, {misses(0), starts_}))
            ' An empty list passes under All and None and fails under Any.
            Assert.Equal({True, False, True}, {AllOf, AnyOf, NoneOf}.Select(Function(m) check(m, {})))
            ' With several lists, every list must pass, and an empty collection of lists passes.
            Dim lists = Function(l As dordaTo.Common.Settings.PropertyConditionList()) U.ValidatePropertyConditions(e, l.ToList())
            Assert.True(lists({CondList(AllOf, eq), CondList(NoneOf, misses)}))
            ' The AnyOf list holds only misses, so it fails, and with it the whole collection.
            Assert.False(lists({CondList(AllOf, eq), CondList(AnyOf, misses)}))
            Assert.True(lists({}))
        End Sub

        ''' <summary>The overloads by ID and type, and by the vault's own entity objects, check that entity's values.</summary>
        <Fact> Public Sub EveryOverloadChecksItsEntity()
            ' Each entity's Title is set to its own type name, so a condition on Title picks out
            ' exactly one entity.
            Dim ents = OneOfEach()
            For Each e In ents
                SetProp(e, "Title", e.Type.ToString)
            Next
            Assert.All(ents, Sub(e) Assert.True(U.ValidatePropertyConditions(e.ID, e.Type, Condition("Title", e.Type.ToString))))
            Assert.All(ents, Sub(e) Assert.False(U.ValidatePropertyConditions(e.ID, e.Type, Condition("Title", "other"))))
            ' The indexes follow OneOfEach's order. The change order at index 3 has no overload
            ' here.
            Assert.True(U.ValidatePropertyConditions(CType(ents(0).Ent, Autodesk.Connectivity.WebServices.File), Condition("Title", "FILE")))
            Assert.True(U.ValidatePropertyConditions(CType(ents(1).Ent, Autodesk.Connectivity.WebServices.Folder), Condition("Title", "FLDR")))
            Assert.True(U.ValidatePropertyConditions(CType(ents(2).Ent, Autodesk.Connectivity.WebServices.Item), Condition("Title", "ITEM")))
            Assert.True(U.ValidatePropertyConditions(CType(ents(4).Ent, Autodesk.Connectivity.WebServices.CustEnt), Condition("Title", "CUSTENT")))
            ' The folder's Title is "FLDR", so a condition asking for "FILE" fails.
            Assert.False(U.ValidatePropertyConditions(CType(ents(1).Ent, Autodesk.Connectivity.WebServices.Folder), Condition("Title", "FILE")))
        End Sub

        ''' <summary>One condition: operators ignore case; an unset property reads as empty text, an unknown one is an error.</summary>
        <Fact> Public Sub ValidatePropertyCondition()
            Dim e = Ent(ITEM, V.AddItem("I-1").Id)
            SetProp(e, "Title", "Bracket-100")
            ' Description was never set, so it reads as empty text. It matches "" and does not
            ' match "x".
            Dim conds = {Cond("Title", "BRACKET-100"), Cond("Title", "et-1", Has), Cond("Title", "bra", Starts), Cond("Title", "100", Ends), Cond("Title", "100", Starts),
                         Cond("Description", ""), Cond("Description", "x")}
            Assert.Equal({True, True, True, True, False, True, False}, conds.Select(Function(c) U.ValidatePropertyCondition(e, c)))
            ' A one-condition AllOf list gives the same answer as checking that condition alone.
            Assert.Equal(conds.Select(Function(c) U.ValidatePropertyCondition(e, c)), conds.Select(Function(c) U.ValidatePropertyConditions(e, CondList(AllOf, c))))
            Assert.Throws(Of Exception)(Function() U.ValidatePropertyCondition(e, Cond("No such", "")))
            ' An unknown property throws even under NoneOf, rather than counting as a non-match.
            Assert.Throws(Of Exception)(Function() U.ValidatePropertyConditions(e, CondList(NoneOf, Cond("No such", "x"))))
        End Sub
    End Class
End Namespace
