Namespace Global.dordaTo.Common.Tests
    <Collection("001")>
    Public Class StatusCheckerTests
        ''' <summary>
        ''' Subscribes to every event of the checker and appends one line per raise to a shared
        ''' list. The StatusChanged line reads checker.Status when the event fires, so it records
        ''' the status after the change. Events raised before this call are not logged, which is why
        ''' DeleteRemovesTheItemOfThatName calls it only after its Add.
        ''' </summary>
        Private Shared Function Logged(checker As DordaTo.StatusChecker) As List(Of String)
            Dim log As New List(Of String)
            AddHandler checker.ItemAdded, Sub(s, e) log.Add("added " & e.Item.Name)
            AddHandler checker.ItemDeleted, Sub(s, e) log.Add("deleted " & e.Item.Name)
            AddHandler checker.ItemChanged, Sub(s, e) log.Add("changed " & e.Item.Name)
            AddHandler checker.AllItemsDeleted, Sub(s, e) log.Add("all deleted")
            AddHandler checker.StatusChanged, Sub(s, e) log.Add("status " & checker.Status)
            Return log
        End Function

        <Fact> Public Sub StatusFollowsItemsAndRoundTripsAsXml()
            Dim checker As New DordaTo.StatusChecker With {.Name = "Release"}
            ' One item added as False is enough to make the overall status False. Writing that
            ' item True then turns it True.
            checker.Add("Drawing", True)
            checker.Add("Model", False)
            Assert.False(checker.Status)
            checker("Model") = True
            Assert.True(checker.Status)
            ' Bom is added without a status; the copy later reads it as False.
            checker.Add("Bom")
            checker.Delete("Drawing")

            ' Assigning XElement rebuilds the name and the items from the other checker's XML.
            ' Drawing was deleted before the copy, so reading it from the copy throws.
            Dim copy As New DordaTo.StatusChecker With {.XElement = checker.XElement}
            Assert.Equal("Release", copy.Name)
            Assert.Equal({True, False}, {copy("Model"), copy("Bom")})
            Assert.Throws(Of DordaTo.StatusCheckerException)(Function() copy("Drawing"))
        End Sub

        ''' <summary>
        ''' The status only gets a log line when it flips. Writing B's unchanged False and then
        ''' setting Status to True together log one "changed B" and one "status True".
        ''' </summary>
        <Fact> Public Sub EventsComeInOrder()
            Dim checker As New DordaTo.StatusChecker
            Dim log = Logged(checker)
            checker.Add("A", True)
            checker.Add("B", False)
            checker("B") = False
            checker.Status = True
            checker.Delete("A")
            checker.Delete("B")
            checker.Add("C", True)
            checker.DeleteAll()
            ' Deleting A adds no status line because B is True by then. Removing the last item
            ' with Delete logs the status (an empty checker reads False) before "all deleted".
            ' DeleteAll logs "all deleted" before the status.
            Assert.Equal({"added A", "status True", "added B", "status False", "changed B", "status True", "deleted A",
                          "deleted B", "status False", "all deleted", "added C", "status True", "all deleted", "status False"}, log)
        End Sub

        <Fact> Public Sub DeleteRemovesTheItemOfThatName()
            Dim checker As New DordaTo.StatusChecker
            checker.Add("A", True)
            Dim log = Logged(checker)
            ' A separate StatusItem object named A, not the stored instance, still removes A.
            checker.Delete(New DordaTo.StatusItem("A", True))
            Assert.Throws(Of DordaTo.StatusCheckerException)(Function() checker("A"))
            Assert.Equal({"deleted A", "status False", "all deleted"}, log)
        End Sub

        <Fact> Public Sub BadItemsAndXmlAreRefused()
            Dim checker As New DordaTo.StatusChecker
            checker.Add("A", True)
            ' A duplicate name, an empty name and an unnamed StatusItem raise
            ' StatusCheckerException. Assert.Throws matches exact types, so Nothing raises a plain
            ' Exception.
            Assert.Throws(Of DordaTo.StatusCheckerException)(Sub() checker.Add("A"))
            Assert.Throws(Of DordaTo.StatusCheckerException)(Sub() checker.Add(""))
            Assert.Throws(Of DordaTo.StatusCheckerException)(Sub() checker.Add(New DordaTo.StatusItem()))
            Assert.Throws(Of Exception)(Sub() checker.Add(CType(Nothing, DordaTo.StatusItem)))
            Assert.Throws(Of DordaTo.StatusCheckerException)(Sub() checker("B") = True)
            ' Deleting an unknown name raises ArgumentOutOfRangeException, while writing one
            ' raises StatusCheckerException.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() checker.Delete("B"))
            Assert.Throws(Of Exception)(Sub() checker.XElement = New XElement("Other"))
            ' A wrong root element, or a status that is not a Boolean, raises a plain Exception on
            ' assignment.
            Assert.Throws(Of Exception)(Sub() checker.XElement = XElement.Parse("<StatusChecker><StatusItem><Name>B</Name><Status>maybe</Status></StatusItem></StatusChecker>"))
            Assert.Throws(Of Exception)(Function() New DordaTo.StatusItem().XElement)
            ' After every refused call and XML, A is still present and True.
            Assert.True(checker("A"))
        End Sub
    End Class
End Namespace
