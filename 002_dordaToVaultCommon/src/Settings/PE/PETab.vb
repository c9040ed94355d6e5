' Configures one tab by the entity type it shows, an optional custom entity identifier and a list
' of views.
Imports System.Collections.Generic

Namespace Settings.PE
    <Serializable> _
    Public Class PETab
        Inherits dordaTo.Common.Settings.Tab

        ''' <summary>
        ''' By default the tab shows file entities, has an empty custom ID and has no views.
        ''' </summary>
        Public Sub New()
            EntityType = Enums.VaultEntityType.FILE
            EntityTypeCustomID = String.Empty

            PEViews = New List(Of dordaTo.Common.Settings.PEView)()
        End Sub

        Public Property EntityType() As dordaTo.Vault.Common.Enums.VaultEntityType

        Public Property EntityTypeCustomID() As String

        Public Property PEViews() As List(Of dordaTo.Common.Settings.PEView)

    End Class
End Namespace
