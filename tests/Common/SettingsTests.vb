Namespace Global.dordaTo.Common.Tests
    <Collection("001")>
    Public Class SettingsTests
        ''' <summary>
        ''' Each test gets a fresh folder, because xUnit builds a new instance for each test.
        ''' </summary>
        Private ReadOnly Folder As String = NewFolder()

        <Fact> Public Sub SettingsAndListsRoundTripAsXml()
            Dim file = IO.Path.Combine(Folder, "global.xml")
            Dim saved As New Settings.GlobalSettings With {.Paths = New Settings.Paths With {.PlugIns = "/srv/central:\PlugIns"}}
            saved.SerializeToXML(Of Settings.GlobalSettings)(saved, file)
            ' A path with a colon and a backslash comes back unchanged from XML.
            Assert.Equal("/srv/central:\PlugIns", saved.DeserializeFromXML(Of Settings.GlobalSettings)(file).Paths.PlugIns)
            ' The same file is overwritten with another type; the instance the method is called on
            ' need not be the object written.
            saved.SerializeToXML(Of Settings.SourceApplication)(New Settings.SourceApplication, file)
            ' A new SourceApplication comes back with its default Application value.
            Assert.Equal(Enums.SourceApplication.Inventor, saved.DeserializeFromXML(Of Settings.SourceApplication)(file).Application)

            Dim conditions As New List(Of Settings.PropertyCondition) From {
                New Settings.PropertyCondition With {.Name = "Material", .Value = "Steel", .ConditionOperator = Enums.ConditionOperator.StartsWith}}
            ListSerialization.SerializeList(file, conditions)
            ' ListSerialization and SettingsSave read each other's lists; each direction is
            ' checked with a different operator, so a file left from the first write can't pass
            ' the second check.
            Assert.Equal("Steel", SettingsSave.DeSerializeList(Of Settings.PropertyCondition)(file).Single().Value)
            conditions(0).ConditionOperator = Enums.ConditionOperator.EndsWith
            SettingsSave.SerializeList(file, conditions)
            Assert.Equal(Enums.ConditionOperator.EndsWith, ListSerialization.DeSerializeList(Of Settings.PropertyCondition)(file).Single().ConditionOperator)
        End Sub

        <Fact> Public Sub ObjectsRoundTripAsBinary()
            Dim file = IO.Path.Combine(Folder, "view.bin")
            Dim view As New Settings.PEView With {.Name = "Drawing"}
            view.PEguis.Add(New Settings.PEgui With {.Control = New Settings.PEcontrol With {.Location = New Point(7, 9)}})
            ObjectSerialization.SerializeObject(view, file)
            ' The Point nested inside a field's control survives the binary round trip.
            Assert.Equal(New Point(7, 9), DirectCast(ObjectSerialization.DeSerializeObject(file), Settings.PEView).PEguis(0).Control.Location)

            Dim mail As New Settings.Email With {.Subject = "Release"}
            mail.Attachements.Add("P-100.pdf")
            SettingsSave.SerializeObject(mail, file)
            ' SettingsSave round-trips an object too, here one holding a list of attachment names.
            Assert.Equal("P-100.pdf", DirectCast(SettingsSave.DeSerializeObject(file), Settings.Email).Attachements.Single())
        End Sub

        <Fact> Public Sub FormValuesAreKeptUnderAKey()
            Const App = "dordaTo.Tests.001"
            Using form As New Form With {.Name = "Options"}
                Dim check As New CheckBox With {.Name = "Check"}, combo As New ComboBox With {.Name = "Combo"},
                    number As New NumericUpDown With {.Name = "Number", .DecimalPlaces = 1}, text As New TextBox With {.Name = "Text"},
                    radioA As New RadioButton With {.Name = "RadioA"}, radioB As New RadioButton With {.Name = "RadioB"},
                    group As New GroupBox With {.Name = "Group"}, inGroup As New TextBox With {.Name = "InGroup"},
                    tabs As New TabControl With {.Name = "Tabs"}, page As New TabPage With {.Name = "Page"}, onPage As New CheckBox With {.Name = "OnPage"}
                group.Controls.Add(inGroup)
                page.Controls.Add(onPage)
                tabs.TabPages.Add(page)
                ' Children of the group box and the tab page are included, so saving has to walk
                ' nested controls.
                form.Controls.AddRange({check, combo, number, text, radioA, radioB, group, tabs})
                Dim setAll = Sub(checked As Boolean, word As String, value As Decimal)
                                 check.Checked = checked : onPage.Checked = checked : radioA.Checked = checked : radioB.Checked = Not checked
                                 combo.Text = word : text.Text = word : inGroup.Text = word & "!" : number.Value = value
                             End Sub
                setAll(True, "Steel", 12.5D)
                SettingsSave.SaveSettings(form, App, "FormValues")
                ' Every value is reset before loading, so each assert shows a value that was
                ' loaded.
                setAll(False, "", 0D)
                ' LoadSettings has to use the same application name and key that SaveSettings
                ' used.
                SettingsSave.LoadSettings(form, App, "FormValues")

                ' radioB was unchecked when saved and comes back unchecked.
                Assert.Equal({True, True, True, False}, {check.Checked, onPage.Checked, radioA.Checked, radioB.Checked})
                Assert.Equal({"Steel", "Steel", "Steel!"}, {combo.Text, text.Text, inGroup.Text})
                Assert.Equal(12.5D, number.Value)
            End Using
            ' DeleteSetting clears the App section from the Visual Basic settings store, so later
            ' runs start empty.
            DeleteSetting(App)
        End Sub
    End Class
End Namespace
