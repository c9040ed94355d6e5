Namespace Global.dordaTo.Common.Tests
    <Collection("001")>
    Public Class PEControlTests
        ''' <summary>
        ''' Builds a field with a 120 by 23 label and a control at (300, 50) with the given name and
        ''' value type; each test sets whatever else it needs.
        ''' </summary>
        Private Shared Function Gui(name As String, Optional type As Enums.ValueType = Enums.ValueType.StringType) As Settings.PEgui
            Dim pg As New Settings.PEgui
            pg.Label.Size = New Size(120, 23)
            pg.Control.Name = name
            pg.Control.Location = New Point(300, 50)
            pg.Control.ValueType = type
            Return pg
        End Function

        ''' <summary>
        ''' The mouse handlers are protected members of Control, so reflection calls them the way a
        ''' real mouse event would reach the label.
        ''' </summary>
        Private Shared Sub Raise(target As Control, method As String, e As EventArgs)
            GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
        End Sub

        <Fact> Public Sub LabelSitsBesideItsControlAndIsDraggedInConfigMode()
            Dim pg = Gui("Part Number")
            ' Outside config mode the label sits beside its control: x is 300 minus the label
            ' width of 120, and y is 50 plus 2.
            Assert.Equal(New Point(180, 52), New PEControls.PEguiLabel(pg).Location)

            Using label As New PEControls.PEguiLabel(pg, True)
                ' In config mode the label takes the control's own location.
                Assert.Equal(New Point(300, 50), label.Location)
                Cursor.Position = New Point(310, 60)
                Raise(label, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
                Cursor.Position = New Point(340, 100)
                Raise(label, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 40, 50, 0))
                Raise(label, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 40, 50, 0))
                ' Cursor and event positions both move by (30, 40), so the label and the stored
                ' control location move from (300, 50) to (330, 90).
                Assert.Equal(New Point(330, 90), label.Location)
                Assert.Equal(New Point(330, 90), pg.Control.Location)
            End Using
        End Sub

        <Fact> Public Sub ValueHasChangedOfEachBaseControl()
            Dim text As New PEControls.PETextBoxBase(Gui("Title"), "Shaft")
            ' A change of case alone counts as no change; an added letter does count.
            text.Text = "SHAFT" : Assert.False(text.ValueHasChanged)
            text.Text = "Shafts" : Assert.True(text.ValueHasChanged)

            Dim number As New PEControls.PENumericUpDownBase(Gui("Mass"), 2.5D)
            Assert.False(number.ValueHasChanged)
            number.Value = 2.6D : Assert.True(number.ValueHasChanged)

            Dim check As New PEControls.PECheckBoxBase(Gui("Released"), True)
            Assert.False(check.ValueHasChanged)
            check.Checked = False : Assert.True(check.ValueHasChanged)

            Dim day As New PEControls.PEDateTimePickerBase(Gui("Date"), #2026-12-16#)
            Assert.False(day.ValueHasChanged)
            ' A time of day on the same date counts as a change.
            day.Value = #2026-12-16 8:00# : Assert.True(day.ValueHasChanged)

            Dim flag As New PEControls.PEComboBoxBase(Gui("Flag", Enums.ValueType.BooleanType), Nothing, True)
            ' With no list given, a boolean field lists False, then True.
            Assert.Equal({False, True}, flag.Items.Cast(Of Boolean))
            Assert.False(flag.ValueHasChanged)
            flag.SelectedItem = False : Assert.True(flag.ValueHasChanged)

            Dim length As New PEControls.PEComboBoxBase(Gui("Length", Enums.ValueType.DoubleType), {1.0, 2.0}, 2.5)
            Assert.False(length.ValueHasChanged)
            length.Text = "3" : Assert.True(length.ValueHasChanged)
            ' Text that isn't a number raises one message box and clears the field.
            Assert.Equal(1, Answering(Sub() length.Text = "abc"))
            Assert.Equal("", length.Text)
            ' A negative number is typed from its minus sign on.
            Assert.Equal(0, Answering(Sub() length.Text = "-"))
            ' A lone minus sign is accepted and already differs from 2.5.
            Assert.True(length.ValueHasChanged)
            length.Text = "-5" : Assert.Equal("-5", length.Text)

            Dim word As New PEControls.PEComboBoxBase(Gui("Word"), {"Steel"}, "Iron")
            ' A value missing from the list is added to it, which gives two items.
            Assert.Equal(2, word.Items.Count)
            Assert.False(word.ValueHasChanged)
            word.Text = "Steel" : Assert.True(word.ValueHasChanged)

            Dim list As New PEControls.PEComboBoxBase(Gui("List", Enums.ValueType.PickList), {"A"}, "B")
            ' On a pick list, choosing another listed entry counts as a change.
            list.Text = "A" : Assert.True(list.ValueHasChanged)
        End Sub

        <Fact> Public Sub PictureBoxShowsTheThumbnailAndNeverChanges()
            Dim pg = Gui("Preview")
            pg.Control.Size = New Size(40, 20)
            pg.Control.WriteProtect = True
            Using picture As New Bitmap(80, 40), stream As New IO.MemoryStream()
                picture.Save(stream, Imaging.ImageFormat.Png)
                Dim box As New PEControls.PEPictureBoxBase(pg, stream.ToArray())
                ' The 80 by 40 thumbnail is scaled to the control's size of 40 by 20.
                Assert.Equal(New Size(40, 20), box.Image.Size)
                Assert.False(box.ValueHasChanged)
                ' WriteProtect disables a control built from the same field.
                Assert.False(New PEControls.PETextBoxBase(pg, "x").Enabled)
            End Using
        End Sub

        <Fact> Public Sub GraphicsManagerDrawsAndMarksControls()
            Using canvas As New Bitmap(100, 100), g = Graphics.FromImage(canvas), pen As New Pen(Color.Red, 1)
                g.Clear(Color.White)
                PEControls.PEGraphicsManager.DrawRectangle(g, pen, New Rectangle(10, 10, 20, 20))
                PEControls.PEGraphicsManager.DrawLine(g, pen, New Point(0, 90), New Point(99, 90))
                PEControls.PEGraphicsManager.DrawText(g, "P-100", New PointF(50, 40), Color.Blue)
                ' (10, 20) lies on the left edge of the 20 by 20 square at (10, 10), and (50, 90)
                ' lies on the line.
                Assert.Equal(Color.Red.ToArgb(), canvas.GetPixel(10, 20).ToArgb())
                Assert.Equal(Color.Red.ToArgb(), canvas.GetPixel(50, 90).ToArgb())
                ' White and red pixels never have more blue than red, so any such pixel right of
                ' and below the text origin shows that blue text was drawn.
                Assert.Contains(Enumerable.Range(50, 50).SelectMany(Function(x) Enumerable.Range(40, 20).Select(Function(y) canvas.GetPixel(x, y))), Function(c) c.B > c.R)
            End Using

            Dim material = Gui("Material"), preview = Gui("Preview")
            material.Control.Type = Enums.ControlType.ComboBox
            material.Control.Required = True
            Using form As Control = New Form
                form.Controls.Add(New PEControls.PEComboBoxBase(material, {"Steel"}, "Iron"))
                Dim graphics As New Settings.PEGraphics
                graphics.PEguis.AddRange({material, preview})
                ' Only the required combo box on the form is expected to get marks: two picture
                ' boxes at y 52, each with an image.
                PEControls.PEGraphicsManager.PEDrawGraphics(form, graphics)
                Dim marks = form.Controls.OfType(Of PictureBox).ToList()
                Assert.Equal({New Point(505, 52), New Point(525, 52)}, marks.Select(Function(m) m.Location))
                Assert.All(marks, Sub(m) Assert.NotNull(m.Image))
            End Using
        End Sub
    End Class
End Namespace
