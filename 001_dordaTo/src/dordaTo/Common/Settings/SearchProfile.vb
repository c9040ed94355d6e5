Namespace dordaTo.Common.Settings

    <Serializable()> Public Class SearchProfile

        Public Property Name As String

        Public Property SearchScope As Enums.SearchScope
        Public Property DirectoriesToSearch As List(Of FavoriteDirectory)

        Public Property SearchCriterias As List(Of Settings.SearchCriteria)
        Public Property ResultFields As List(Of String)

        ''' <summary>
        ''' Every list starts empty rather than Nothing, and the scope starts as Local, the only
        ''' SearchScope member.
        ''' </summary>
        Public Sub New()
            Me.SearchScope = Enums.SearchScope.Local
            Me.DirectoriesToSearch = New List(Of FavoriteDirectory)

            Me.SearchCriterias = New List(Of Settings.SearchCriteria)
            Me.ResultFields = New List(Of String)

        End Sub

    End Class


    <Serializable()> Public Class FavoriteDirectory


        Public Property DirectoryPath As String
        Public Property DirectoryDescription As String

        ''' <summary>
        ''' Both strings start empty rather than Nothing.
        ''' </summary>
        Sub New()
            Me.DirectoryPath = ""
            Me.DirectoryDescription = ""

        End Sub
        ''' <summary>
        ''' Both arguments are stored as given, with no check for Nothing or empty.
        ''' </summary>
        Sub New(DirectoryPath As String, DirectoryDescription As String)
            Me.DirectoryPath = DirectoryPath
            Me.DirectoryDescription = DirectoryDescription

        End Sub
    End Class

    <Serializable()> Public Class SearchCriteria

        Public Property PropertyName As String
        Public Property SearchConditions As List(Of Settings.PropertyCondition)

        ''' <summary>
        ''' Only the condition list is created; PropertyName stays Nothing until it is set.
        ''' </summary>
        Sub New()
            SearchConditions = New List(Of Settings.PropertyCondition)

        End Sub
        Sub New(PropertyName As String, Conditions As List(Of Settings.PropertyCondition))
            Me.PropertyName = PropertyName
            ' The caller's list is kept by reference, not copied, so later changes to it show
            ' here, and a Nothing argument leaves SearchConditions Nothing.
            SearchConditions = Conditions

        End Sub

    End Class
End Namespace
