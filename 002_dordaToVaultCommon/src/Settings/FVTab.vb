' Describes a tab of named filters, where each filter holds parent and child property-condition
' lists, a set of columns and a data delimiter.
Imports System.Collections.Generic

Namespace Settings
    <Serializable> _
    Public Class FVTab
        Inherits Tab

        ''' <summary>
        ''' Nothing creates this list, so it is Nothing until assigned.
        ''' </summary>
        Public Property FVFilters() As List(Of Settings.FVFilter)
    End Class

    <Serializable> _
    Public Class FVFilter

        ''' <summary>
        ''' A new filter is named "Drawings", gets three empty lists that callers can add to
        ''' straight away, and uses a semicolon as its delimiter.
        ''' </summary>
        Public Sub New()
            Me.Name = "Drawings"
            Me.ParentPropertyConditionLists = New List(Of dordaTo.Common.Settings.PropertyConditionList)()
            Me.ChildPropertyConditionLists = New List(Of dordaTo.Common.Settings.PropertyConditionList)()
            Me.Columns = New List(Of dordaTo.Common.Settings.Column)()
            Me.DataDelimiter = ";"
        End Sub
        Property Name() As String

        Property ParentPropertyConditionLists() As List(Of dordaTo.Common.Settings.PropertyConditionList)

        Property ChildPropertyConditionLists() As List(Of dordaTo.Common.Settings.PropertyConditionList)

        Property Columns() As List(Of dordaTo.Common.Settings.Column)

        Property DataDelimiter() As String

    End Class

End Namespace
