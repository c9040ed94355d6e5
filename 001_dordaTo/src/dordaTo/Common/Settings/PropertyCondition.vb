' Serializable condition settings hold a name, an expected value and an operator, grouped into a
' list marked as needing all or any of them to hold, plus a file extension setting.
Imports dordaTo.Common.Enums

Namespace dordaTo.Common.Settings
<System.Serializable()> Public Class PropertyCondition
    Public Sub New()
        Name = "Category Name"
        Value = "Base"
        ConditionOperator = ConditionOperator.Equals
    End Sub

    Public Property Name As System.String
    Public Property Value As System.String
    Public Property ConditionOperator As ConditionOperator

    ''' <summary>
    ''' Delegates to Misc.ValidateCondition and passes the whole condition, with its Name, Value and
    ''' ConditionOperator, along with the value to test.
    ''' </summary>
    Public Function CheckPropertyCondition(value As Object) As Boolean
        Return Misc.ValidateCondition(value, Me)
    End Function
End Class

<System.Serializable()> Public Class PropertyConditionList

    Public Sub New()
        AllOrAny = AllOrAny.All
        PropertyConditions = New List(Of Settings.PropertyCondition)
    End Sub


    Public Property AllOrAny As AllOrAny
    Public Property PropertyConditions As List(Of Settings.PropertyCondition)
End Class

<System.Serializable()> Public Class Extension
    Public Sub New()
        Extension = ".dwg"
    End Sub
    Public Property Extension As System.String
End Class

End Namespace
