Option Compare Text

Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.Xml.Serialization

Namespace dordaTo.Common
    ''' <summary>
    ''' Saves and restores the values of form controls, and also offers the same XML and binary file
    ''' helpers as ListSerialization and ObjectSerialization.
    ''' </summary>
    Public Class SettingsSave
        ''' <summary>
        ''' Walks the controls of a form or container and stores each supported control's value
        ''' under BaseKey and SubKey with SaveSetting.
        ''' </summary>
        Public Shared Sub SaveSettings(ByRef SenderForm As Object, BaseKey As String, SubKey As String)
            Try
                For Each Cont As Control In SenderForm.Controls
                    ' Option Compare Text makes these string cases ignore case, so "Combobox"
                    ' still matches the runtime name System.Windows.Forms.ComboBox.
                    Select Case Cont.GetType().ToString
                        Case "System.Windows.Forms.Combobox"
                            With CType(Cont, ComboBox)
                                ' The key is the parent name, a dot, then the control name. For
                                ' example, txtPath inside grpOut is stored as grpOut.txtPath.
                                SaveSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, .Text)
                            End With
                        Case "System.Windows.Forms.CheckBox"
                            With CType(Cont, CheckBox)
                                SaveSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, .Checked.ToString)
                            End With
                        Case "System.Windows.Forms.NumericUpDown"
                            With CType(Cont, NumericUpDown)
                                SaveSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, .Value.ToString)
                            End With
                        Case "System.Windows.Forms.TextBox"
                            With CType(Cont, TextBox)
                                SaveSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, .Text)
                            End With
                        Case "System.Windows.Forms.GroupBox"
                            With CType(Cont, GroupBox)
                                ' Group boxes are searched recursively. Other containers, such as
                                ' panels, are not descended into.
                                SaveSettings(CType(Cont, GroupBox), BaseKey, SubKey)
                            End With

                        Case "System.Windows.Forms.RadioButton"
                            With CType(Cont, RadioButton)
                                SaveSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, .Checked.ToString)
                            End With

                        Case "System.Windows.Forms.TabControl"
                            With CType(Cont, TabControl)
                                ' Each tab page is walked as its own container, so its controls
                                ' are keyed with the page's name.
                                For Each tp As TabPage In .TabPages
                                    SaveSettings(tp, BaseKey, SubKey)
                                Next
                            End With

                    End Select
                Next
            Catch ex As Exception
                ' The first error stops the walk and is shown to the user, so settings after that
                ' control are not saved.
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try

        End Sub

        ''' <summary>
        ''' Restores what SaveSettings stored, using the same parent.name keys and the same
        ''' recursion into group boxes and tab pages.
        ''' </summary>
        Public Shared Sub LoadSettings(ByRef SenderForm As Object, BaseKey As String, SubKey As String)
            ' Any failing statement is skipped, for example CDec on a non-number or a value
            ' outside the NumericUpDown range, so that control keeps its current value.
            On Error Resume Next
            ' Checkboxes are restored in a first pass, before the second pass reads
            ' ComboBox.Enabled.
            For Each Cont As Control In SenderForm.Controls
                Select Case Cont.GetType().ToString
                    Case "System.Windows.Forms.CheckBox"
                        With CType(Cont, CheckBox)
                            ' A missing key gives "0", which CBool turns into False.
                            .Checked = CBool(GetSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, "0"))
                        End With
                End Select
            Next

            ' The lower-case "system." cases still match because of Option Compare Text.
            For Each Cont As Control In SenderForm.Controls

                Select Case Cont.GetType().ToString
                    Case "System.Windows.Forms.Combobox"
                        With CType(Cont, ComboBox)
                            ' Disabled combo boxes keep their current text.
                            If .Enabled Then
                                .Text = GetSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, "0")
                            End If
                        End With

                    Case "system.Windows.Forms.NumericUpDown"
                        With CType(Cont, NumericUpDown)
                            .Value = CDec(GetSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, "0"))
                        End With

                    Case "system.Windows.Forms.TextBox"
                        With CType(Cont, TextBox)
                            ' A missing key sets the text to "0".
                            .Text = GetSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, "0")
                        End With

                    Case "System.Windows.Forms.GroupBox"
                        With CType(Cont, GroupBox)
                            LoadSettings(CType(Cont, GroupBox), BaseKey, SubKey)
                        End With
                    Case "System.Windows.Forms.RadioButton"
                        With CType(Cont, RadioButton)
                            .Checked = CBool(GetSetting(BaseKey, SubKey, .Parent.Name & "." & .Name, "0"))
                        End With
                    Case "System.Windows.Forms.TabControl"
                        With CType(Cont, TabControl)
                            For Each tp As TabPage In .TabPages
                                LoadSettings(tp, BaseKey, SubKey)
                            Next
                        End With
                End Select

            Next
        End Sub

        ''' <summary>
        ''' Same as ListSerialization.DeSerializeList: it reads a whole XML file back as one List(Of
        ''' T).
        ''' </summary>
        Public Shared Function DeSerializeList(Of T)(ByVal xmlPath As String) As List(Of T)
            Dim list As List(Of T) = New List(Of T)()
            Dim Serializer As XmlSerializer = New XmlSerializer(list.GetType())

            Using fs As New FileStream(xmlPath, FileMode.Open)

                list = CType(Serializer.Deserialize(fs), List(Of T))
            End Using

            Return list

        End Function

        ''' <summary>
        ''' Same as ListSerialization.SerializeList; FileMode.Create overwrites the target file.
        ''' </summary>
        Public Shared Sub SerializeList(Of T)(ByVal xmlPath As String, ByVal saveList As List(Of T))

            Dim Serializer As XmlSerializer = New XmlSerializer(saveList.GetType())

            Using fs As New FileStream(xmlPath, FileMode.Create)

                Serializer.Serialize(fs, saveList)
            End Using

        End Sub

        ''' <summary>
        ''' Same binary write as ObjectSerialization.SerializeObject.
        ''' </summary>
        Public Shared Sub SerializeObject(obj As Object, fname As String)
            Using fs As New FileStream(fname, FileMode.Create)
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                formatter.Serialize(fs, obj)
            End Using
        End Sub

        ''' <summary>
        ''' Same binary read as ObjectSerialization.DeSerializeObject; the caller casts the result.
        ''' </summary>
        Public Shared Function DeSerializeObject(fname As String) As Object
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Using fs As New FileStream(fname, FileMode.Open)
                Dim obj As Object

                obj = formatter.Deserialize(fs)

                Return obj
            End Using
        End Function

    End Class
End Namespace
