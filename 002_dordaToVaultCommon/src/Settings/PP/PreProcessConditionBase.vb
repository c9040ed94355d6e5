' Defines the members that every pre-process condition shares: property-condition lists to match,
' property values to set, property mappings to copy, and jobs.
Imports System.Collections.Generic

Namespace Settings.PP
    <Serializable> _
    Public MustInherit Class PreProcessConditionBase

        ''' <summary>
        ''' The class is MustInherit and its constructor is Protected, so only derived classes can
        ''' build it. Their constructors run this one first, which gives each instance four empty
        ''' lists.
        ''' </summary>
        Protected Sub New()
            PropertyConditionLists = New List(Of dordaTo.Common.Settings.PropertyConditionList)()
            SetPropertyValues = New List(Of dordaTo.Common.Settings.PropertyCondition)()
            CopyPropertyValues = New List(Of dordaTo.Common.Settings.PropertyMapping)()
            Jobs = New List(Of Job)()
        End Sub

        Public Property PropertyConditionLists() As List(Of dordaTo.Common.Settings.PropertyConditionList)

        Public Property SetPropertyValues() As List(Of dordaTo.Common.Settings.PropertyCondition)

        Public Property CopyPropertyValues() As List(Of dordaTo.Common.Settings.PropertyMapping)

        Public Property Jobs() As List(Of Job)
    End Class


End Namespace
