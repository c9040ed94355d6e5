' Serializable pairing of a source property name and a target property name, with overwrite and
' static-value flags and the static value itself. By default both names are equal and the static
' flag is off.
Namespace dordaTo.Common.Settings
<Serializable()> Public Class PropertyMapping
#Region "Properties"
    Property FromProperty As String = "Comments"
    Property ToProperty As String = "Comments"
    Property OverwriteExistingValue As Boolean = True
    Property SetStaticValue As Boolean = False
    Property StaticValue As String = "my static test value"
#End Region
#Region "Methods"
#End Region
End Class
End Namespace
