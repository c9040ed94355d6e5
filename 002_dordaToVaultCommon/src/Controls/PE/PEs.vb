' Binds each base property-editor control to one Vault property. Every wrapper converts the
' property's current instance value to the type its base expects and passes it on with the PEgui
' settings. It also keeps the VaultProperty, so other code, such as the add-to-list button, can
' reach its definition and value list later.
Imports dordaTo.Common
Imports dordaTo.Common.PEControls
Imports dordaTo.Vault.Common.Entitys
Imports Autodesk.Connectivity.WebServices

Namespace Controls.PE

    Public Class PENumericUpDown
        Inherits PENumericUpDownBase

        Property VaultProp As VaultProperty

        Public Sub New(ByVal pg As dordaTo.Common.Settings.PEgui, ByRef VaultProp As VaultProperty)
            ' CDec turns Nothing into 0 and throws InvalidCastException for text that is no
            ' number, so a bad value fails construction.
            MyBase.New(pg, CDec(VaultProp.Inst.Val))
            Me.VaultProp = VaultProp
        End Sub
    End Class

    Public Class PETextBox
        Inherits PETextBoxBase

        Property VaultProp As VaultProperty

        Public Sub New(ByVal pg As dordaTo.Common.Settings.PEgui, ByRef VaultProp As VaultProperty)
            MyBase.New(pg, CStr(VaultProp.Inst.Val))
            Me.VaultProp = VaultProp
        End Sub
    End Class

    Public Class PEComboBox
        Inherits PEComboBoxBase

        Property VaultProp As VaultProperty

        Public Sub New(ByVal pg As dordaTo.Common.Settings.PEgui, ByRef VaultProp As VaultProperty)
            ' The combo receives the allowed-values list and the raw instance value without
            ' conversion.
            MyBase.New(pg, VaultProp.DefInfo.ListValArray, VaultProp.Inst.Val)
            Me.VaultProp = VaultProp
        End Sub
    End Class

    Public Class PEDateTimePicker
        Inherits PEDateTimePickerBase

        Property VaultProp As VaultProperty

        Public Sub New(ByVal pg As dordaTo.Common.Settings.PEgui, ByRef VaultProp As VaultProperty)
            ' CDate turns Nothing into DateTime.MinValue.
            MyBase.New(pg, CDate(VaultProp.Inst.Val))
            Me.VaultProp = VaultProp
        End Sub
    End Class

    Public Class PEPictureBox
        Inherits PEPictureBoxBase

        Property VaultProp As VaultProperty

        Public Sub New(ByVal pg As dordaTo.Common.Settings.PEgui, ByRef VaultProp As VaultProperty)
            MyBase.New(pg, VaultProp.Inst.Val)
            Me.VaultProp = VaultProp
        End Sub
    End Class

    Public Class PECheckBox
        Inherits PECheckBoxBase

        Property VaultProp As VaultProperty

        Public Sub New(ByVal pg As dordaTo.Common.Settings.PEgui, ByRef VaultProp As VaultProperty)
            MyBase.New(pg, CBool(VaultProp.Inst.Val))
            Me.VaultProp = VaultProp
        End Sub
    End Class

End Namespace
