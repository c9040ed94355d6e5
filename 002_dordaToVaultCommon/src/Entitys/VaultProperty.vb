' Wraps one Vault property of an entity: the definition is chosen from cached definitions by
' matching the settings control's name, and the value comes from a supplied batch or from the
' property service. Option Compare Text makes that name match case-insensitive.
Option Compare Text

Imports Autodesk.Connectivity.WebServices
Namespace Entitys
    Public Class VaultProperty


        Public Property Def As PropDef
        Public Property Inst As PropInst
        Public Property Entity As VaultEntity
        Public Property PEgui As Global.dordaTo.Common.Settings.PEgui
        Private _DefInfo As PropDefInfo
        Public ReadOnly Property DefInfo As PropDefInfo
            Get
                ' Fetched once on first read and cached; a Nothing result is fetched again on the
                ' next read.
                If Me._DefInfo Is Nothing Then
                    Me._DefInfo = Me.vaultUtils.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(Me.Entity.Type.ToString, {Me.Def.Id}).FirstOrDefault
                End If
                Return Me._DefInfo
            End Get
        End Property

        Dim vaultUtils As Utils


        Public Sub New(ByRef _vaultUtils As Utils, ByRef vEnt As VaultEntity, PEgui As Global.dordaTo.Common.Settings.PEgui, Optional pInsts As PropInst() = Nothing)
            Me._DefInfo = Nothing
            Me.PEgui = PEgui
            Me.Entity = vEnt
            Me.vaultUtils = _vaultUtils
            ' FirstOrDefault leaves Def as Nothing when no definition's display name matches.
            Me.Def = Me.vaultUtils.pDefs(Me.Entity.Type).Where(Function(pd) pd.DispName = PEgui.Control.Name).FirstOrDefault
            Try
                If pInsts Is Nothing Then
                    Me.Inst = Me.vaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(Me.Entity.Type.ToString, {Me.Entity.ID}, {Me.Def.Id}).FirstOrDefault
                Else
                    ' First throws when the batch holds no value for this definition, which sends
                    ' control to the recovery path below.
                    Me.Inst = pInsts.Where(Function(pi) pi.PropDefId = Me.Def.Id).First
                End If
            Catch ex As Exception
                ' Recovery attaches the definition to the entity, switches a file to its latest
                ' file id, and then reads the value again.
                Me.vaultUtils.UpdatePropertyDefinitions({vEnt}, {Me.Def}, New PropDef() {})
                If Me.Entity.Type = Enums.VaultEntityType.FILE Then
                    Me.Entity.ID = Me.vaultUtils.Connection.WebServiceManager.DocumentService.GetLatestFileIdsByIds({Me.Entity.ID}).First
                End If
                Me.Inst = Me.vaultUtils.Connection.WebServiceManager.PropertyService.GetProperties(Me.Entity.Type.ToString, {Me.Entity.ID}, {Me.Def.Id}).FirstOrDefault
            End Try
        End Sub

    End Class
End Namespace
