' Adds a button beside a property combo box that lets the user append the combo's current text to
' the property's allowed-values list on the Vault server. The button listens to the combo's
' TextChanged event. For list and pick-list properties it is enabled only while the text is a
' value not yet in the cached list. A click sends the extended list through the property service.
' It then updates the cached DefInfo.ListValArray and the combo's items, so the next TextChanged
' check treats the value as known.
Option Compare Text

Imports Autodesk.Connectivity.WebServices
Imports dordaTo.Common
Imports Autodesk.DataManagement.Client.Framework

Namespace Controls.PE

    Public Class PEAddListValues
        Inherits Button

        Property PEParentComboBox As PEComboBox
        Private VaultUtils As Utils

        Public Sub New(ByVal peComboBox As PEComboBox, ByVal vltUtils As Utils)
            VaultUtils = vltUtils
            PEParentComboBox = peComboBox
            Size = New Size(30, 20)
            BackgroundImage = My.Resources.Edit_Yes.ToBitmap()
            BackgroundImageLayout = ImageLayout.Stretch
            ' The button sits 47 pixels right of the parent's editor control and one pixel lower;
            ' for example, a control at X=100 with width 200 puts the button at X=347.
            Location = New Point(PEParentComboBox.PEgui.Control.Location.X + PEParentComboBox.PEgui.Control.Size.Width + 47, PEParentComboBox.PEgui.Control.Location.Y + 1)
            Enabled = False
            ' The initial state checks the stored instance value against the list, not the typed
            ' text. A disabled combo, or a value type other than ListBox or PickList, leaves the
            ' button disabled.
            If PEParentComboBox.Enabled AndAlso (PEParentComboBox.PEgui.Control.ValueType = dordaTo.Common.Enums.ValueType.ListBox OrElse PEParentComboBox.PEgui.Control.ValueType = dordaTo.Common.Enums.ValueType.PickList) Then
                Dim defaultValsList As New List(Of Object)
                If PEParentComboBox.VaultProp.DefInfo.ListValArray IsNot Nothing Then defaultValsList.AddRange(PEParentComboBox.VaultProp.DefInfo.ListValArray)
                Enabled = Not defaultValsList.Contains(PEParentComboBox.VaultProp.Inst.Val) AndAlso PEParentComboBox.Text <> ""
            End If
            ' Only list-type combos change Enabled after construction; for other types the handler
            ' leaves it as set here.
            AddHandler PEParentComboBox.TextChanged, AddressOf parentComboTextChanged
            AddHandler Click, AddressOf buttonClicked
        End Sub

        Private Sub parentComboTextChanged(sender As Object, e As EventArgs)
            If PEParentComboBox.PEgui.Control.ValueType = dordaTo.Common.Enums.ValueType.ListBox OrElse PEParentComboBox.PEgui.Control.ValueType = dordaTo.Common.Enums.ValueType.PickList Then
                If PEParentComboBox.VaultProp.DefInfo.ListValArray IsNot Nothing Then
                    If PEParentComboBox.Text <> "" Then
                        Dim defaultValsList As New List(Of Object)
                        defaultValsList.AddRange(PEParentComboBox.VaultProp.DefInfo.ListValArray)
                        Dim testValue As Object

                        ' Numeric properties parse the text to Double so that Contains compares
                        ' against the list's values as numbers rather than as strings. Text that is
                        ' no number (yet), such as "-", leaves testValue Nothing.
                        If PEParentComboBox.VaultProp.Inst.ValTyp = DataType.Numeric Then
                            Dim number As Double
                            ' TryParse uses the current culture, so the decimal separator follows
                            ' the user's regional settings.
                            If Double.TryParse(PEParentComboBox.Text, number) Then testValue = number
                        Else
                            testValue = PEParentComboBox.Text
                        End If

                        ' Example: with list {1.0, 2.5}, text "2.5" gives Double 2.5, which is
                        ' found, so the button stays disabled; text "3" enables it.
                        Enabled = testValue IsNot Nothing AndAlso Not defaultValsList.Contains(testValue)
                    Else
                        Enabled = False
                    End If
                Else
                    ' With no allowed-values list at all, any text that is not empty counts as new.
                    Enabled = PEParentComboBox.Text <> ""
                End If
            End If
        End Sub

        Private Sub buttonClicked(sender As Object, e As EventArgs)
            Try
                Dim listOfVals As New List(Of Object)
                Dim inListCountOriginal As Integer = 0
                ' inListCountOriginal lets the count check below tell whether anything was
                ' appended; with no list it starts at 0.
                If PEParentComboBox.VaultProp.DefInfo.ListValArray IsNot Nothing Then
                    inListCountOriginal = PEParentComboBox.VaultProp.DefInfo.ListValArray.Count
                    listOfVals.AddRange(PEParentComboBox.VaultProp.DefInfo.ListValArray)
                End If

                ' A numeric property's list holds numbers, so the text is added as a Double.
                Dim newValue As Object = PEParentComboBox.Text
                ' For a numeric property, text that is no number makes Double.Parse throw, which
                ' lands in the Catch, so nothing is sent to the server.
                If PEParentComboBox.VaultProp.Inst.ValTyp = DataType.Numeric Then newValue = Double.Parse(PEParentComboBox.Text)
                If PEParentComboBox.Text IsNot Nothing AndAlso Not listOfVals.Contains(newValue) Then
                    listOfVals.Add(newValue)
                End If

                If listOfVals.Count <> inListCountOriginal Then
                    ' The definition, its content-source mappings and its constraints go back
                    ' unchanged; only the value list is replaced by the extended copy.
                    VaultUtils.Connection.WebServiceManager.PropertyService.UpdatePropertyDefinitionInfo( _
                        PEParentComboBox.VaultProp.Def, _
                        PEParentComboBox.VaultProp.DefInfo.EntClassCtntSrcPropCfgArray, _
                        PEParentComboBox.VaultProp.DefInfo.PropConstrArray, _
                        listOfVals.ToArray)

                    ' The appended value is always the last element of listOfVals, so it is read
                    ' back from there for the message and the combo items.
                    MsgBox("Successfully added value: " & listOfVals(listOfVals.Count - 1).ToString() & " to default values list for property: " & PEParentComboBox.VaultProp.Def.DispName, MsgBoxStyle.Information, "")
                    ' The local cache is updated only after the server call returns, so a failed
                    ' update leaves the list, the items and the button state as they were.
                    PEParentComboBox.VaultProp.DefInfo.ListValArray = listOfVals.ToArray
                    PEParentComboBox.Items.Add(listOfVals(listOfVals.Count - 1))
                    Enabled = False
                End If

            Catch ex As Exception
                ' Errors from parsing or from the server call go to ShowError together with the
                ' button's Name.
                Call Forms.Library.ShowError(ex, Name)
            End Try
        End Sub
    End Class

End Namespace
