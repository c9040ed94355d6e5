' Groups the settings for enabling configuration, locking releases, the size of the
' edit-properties form and the lists of tabs and custom entities.
Imports System.Collections.Generic
Imports System.Drawing

Namespace Settings.PE
    <Serializable> _
    Public Class Settings
        Inherits dordaTo.Common.Settings.SettingsBase

        Public Sub New()
            EnableConfiguration = True
            LockRelease = False

            ' The form starts at 400 by 400 and CustomEntitys starts empty, but PETabs is never
            ' created and stays Nothing until assigned.
            EditPropertiesFormSize = New Size(400, 400)
            CustomEntitys = New List(Of CustomEntity)()
        End Sub

        Public Property EnableConfiguration() As Boolean

        Public Property LockRelease() As Boolean

        Public Property PETabs() As List(Of PE.PETab)

        Public Property EditPropertiesFormSize() As Size

        Public Property CustomEntitys() As List(Of CustomEntity)

    End Class
End Namespace
