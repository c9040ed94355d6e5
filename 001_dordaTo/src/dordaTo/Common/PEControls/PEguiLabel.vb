Option Compare Text
Imports System.Drawing.Point
Imports System.Windows.Forms
Imports dordaTo.Common.Settings
Imports System.Drawing.Font
Imports System.ComponentModel
Imports dordaTo.Common

Namespace dordaTo.Common.PEControls
''' <summary>
''' Caption for a PE input control. In config mode it can be dragged and carries its control with
''' it; otherwise it sits to the control's left.
''' </summary>
Public Class PEguiLabel
    Inherits Label
    Public PEgui As PEgui
    Private grabOffsetX As Integer
    Private grabOffsetY As Integer
    Private MousedownName As String

    Sub New(ByRef pg As PEgui, Optional ForConfig As Boolean = False)
        PEgui = pg
        Size = pg.Label.Size
        Text = pg.Label.Text
        ' Nothing compares as 0 here, so an ARGB value of 0 is treated as unset and the default
        ' ForeColor stays.
        If pg.Label.Color <> Nothing Then ForeColor = Color.FromArgb(pg.Label.Color)
        Font = New Drawing.Font(pg.Label.Font, pg.Label.FontSize, pg.Label.FontStyle)


        If ForConfig Then
            AddHandler MouseDown, AddressOf Label_MouseDown
            AddHandler MouseUp, AddressOf Label_MouseUp
            AddHandler MouseMove, AddressOf Label_MouseMove
            ' In config mode caption and control share one location, and MouseMove keeps them
            ' equal.
            Location = pg.Control.Location
        Else
            ' Size must already be set, as the caption ends where the control starts. Example:
            ' control at (300, 50) with a caption 120 wide gives (180, 52).
            Location = New Point(pg.Control.Location.X - Size.Width, pg.Control.Location.Y + 2)
        End If

    End Sub

    Private Sub Label_MouseDown(sender As Object, e As MouseEventArgs)
        Dim lbl As PEguiLabel = CType(sender, PEguiLabel)

        If e.Button = MouseButtons.Left Then
            ' While this is set and equals the caption text, MouseMove treats the caption as being
            ' dragged; Nothing marks no drag, as Nothing equals an empty caption text.
            MousedownName = lbl.Text
            ' Keeps the dragged caption drawn above its siblings.
            lbl.BringToFront()
            ' Offset from the grab point in screen pixels, so the caption keeps its grab point
            ' instead of jumping to the cursor.
            grabOffsetX = Cursor.Position.X - lbl.Location.X
            grabOffsetY = Cursor.Position.Y - lbl.Location.Y
            lbl.Cursor = Cursors.Hand
        End If
    End Sub


    Private Sub Label_MouseUp(sender As Object, e As MouseEventArgs)
        Dim lbl As PEguiLabel = CType(sender, PEguiLabel)
        MousedownName = Nothing
        lbl.Cursor = Cursors.Default
    End Sub

    Dim lastCursorPosition As Point
    Private Sub Label_MouseMove(sender As Object, e As MouseEventArgs)
        Dim lbl As PEguiLabel = CType(sender, PEguiLabel)
        Dim p As Point = New Point(Cursor.Position.X, Cursor.Position.Y)

        ' Skips events where the screen cursor has not moved.
        If p <> lastCursorPosition Then
            If MousedownName IsNot Nothing AndAlso MousedownName = lbl.Text Then lbl.Location = New Point(Cursor.Position.X - grabOffsetX, Cursor.Position.Y - grabOffsetY)
            lastCursorPosition = Cursor.Position
            ' Runs on every cursor move, dragging or not, so the control's location follows the
            ' caption.
            PEgui.Control.Location = lbl.Location

        End If
    End Sub

End Class

#Region "Base Controls"
''' <summary>
''' Number input with one decimal place; ValueHasChanged compares against the value given at
''' construction.
''' </summary>
Public Class PENumericUpDownBase
    Inherits NumericUpDown
    Public PEguiLabel As PEguiLabel
    Public PEgui As PEgui
    Public SourceValue As Decimal

    Public Sub New(ByRef pg As PEgui, val As Decimal)
        ' The caption is created unattached; this constructor does not add it to any parent.
        PEguiLabel = New PEguiLabel(pg)
        SourceValue = val


        PEgui = pg
        Name = PEgui.Control.Name
        Size = PEgui.Control.Size
        Location = PEgui.Control.Location
        Enabled = Not PEgui.Control.WriteProtect
        TabStop = Not PEgui.Control.WriteProtect
        ThousandsSeparator = True
        DecimalPlaces = 1
        ' The range must be set before Value, since NumericUpDown throws for a value outside
        ' Minimum..Maximum and its defaults are 0 to 100.
        Maximum = 1000000
        Minimum = -1000000
        ' 1 / 10 gives 0.1, one step in the single decimal place.
        Increment = 1 / 10
        Value = val

        AddHandler Leave, AddressOf ControlLeave

    End Sub

    Public ReadOnly Property ValueHasChanged As Boolean
        Get
            Return SourceValue <> Value
        End Get
    End Property

    Private Sub ControlLeave(sender As Object, e As EventArgs)

    End Sub


End Class

Public Class PETextBoxBase
    Inherits TextBox

    Public PEguiLabel As PEguiLabel
    Public PEgui As PEgui
    Public SourceValue As String = Nothing

    Public Sub New(ByRef pg As PEgui, val As String)
        PEguiLabel = New PEguiLabel(pg)
        SourceValue = val
        PEgui = pg
        Name = PEgui.Control.Name
        Size = PEgui.Control.Size
        Location = PEgui.Control.Location
        Enabled = Not PEgui.Control.WriteProtect
        ' Multiline lets the height from settings apply; a single-line TextBox sizes its height to
        ' the font.
        Multiline = True
        ScrollBars = ScrollBars.None
        TabStop = Not PEgui.Control.WriteProtect
        Text = val
        AddHandler Leave, AddressOf ControlLeave
    End Sub

    Public ReadOnly Property ValueHasChanged As Boolean
        Get
            ' Option Compare Text makes this case-insensitive, so a case-only edit is not a
            ' change. Nothing and an empty string compare equal.
            Return SourceValue <> Me.Text
        End Get
    End Property

    Private Sub ControlLeave(sender As Object, e As EventArgs)

    End Sub

End Class

Public Class PEComboBoxBase
    Inherits ComboBox
    Public PEguiLabel As PEguiLabel
    Public PEgui As PEgui
    Public ValType As Enums.ValueType
    Public SourceValue As Object = Nothing

    Public Sub New(ByRef pg As PEgui, listItems As Object(), val As Object)
        PEguiLabel = New PEguiLabel(pg)
        SourceValue = val


        PEgui = pg
        ValType = pg.Control.ValueType
        Name = PEgui.Control.Name
        Size = PEgui.Control.Size
        Location = PEgui.Control.Location
        Enabled = Not PEgui.Control.WriteProtect
        TabStop = Not PEgui.Control.WriteProtect
        ' A Bool value gets fixed False and True items with no free typing. A Bool with no value
        ' falls to the other branch and uses listItems.
        If val IsNot Nothing AndAlso ValType = Enums.ValueType.BooleanType Then
            Items.Add(False)
            Items.Add(True)
            DropDownStyle = ComboBoxStyle.DropDownList
        Else
            ' The current value goes first, so Items.Count includes it.
            If val IsNot Nothing Then Items.Add(val)
            If listItems IsNot Nothing Then Items.AddRange(listItems)
        End If
        ' Selects the first matching item, which is the value added above.
        If val IsNot Nothing Then SelectedItem = val
        AddHandler Leave, AddressOf ControlLeave
        AddHandler TextChanged, AddressOf ControlTextChanged
    End Sub

    Public ReadOnly Property ValueHasChanged As Boolean
        Get
            If ValType = Enums.ValueType.BooleanType Then
                ' Object.Equals compares boxed values by value, not by reference.
                Return Not Object.Equals(SourceValue, Me.SelectedItem)
            ElseIf ValType = Enums.ValueType.DoubleType Then
                Dim v As Double = 0
                ' Empty text or a lone minus sign counts as 0. Double.Parse uses the current culture.
                If Me.Text <> "" AndAlso Me.Text <> "-" Then v = Double.Parse(Me.Text)
                Return SourceValue <> v
            ElseIf ValType = Enums.ValueType.StringType OrElse ValType = Enums.ValueType.ListBox OrElse ValType = Enums.ValueType.PickList Then
                Return SourceValue <> Me.Text
            Else
                ' The date type never reports a change.
                Return False
            End If
        End Get
    End Property
    Private Sub ControlTextChanged(sender As Object, e As EventArgs)
        If ValType = Enums.ValueType.DoubleType Then
            ' A lone minus sign is the start of a negative number.
            If Me.Text <> "" AndAlso Me.Text <> "-" Then
                If Not IsNumeric(Me.Text) Then
                    MsgBox("Value must be numeric", MsgBoxStyle.MsgBoxHelp)
                    ' Clearing raises TextChanged again, but empty text is skipped, so this does
                    ' not loop.
                    Me.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub ControlLeave(sender As Object, e As EventArgs)
    End Sub

End Class

Public Class PEDateTimePickerBase
    Inherits DateTimePicker

    Public PEguiLabel As PEguiLabel
    Public PEgui As PEgui
    Public SourceValue As Date

    Public Sub New(ByRef pg As PEgui, val As Date)
        PEguiLabel = New PEguiLabel(pg)
        SourceValue = val
        PEgui = pg
        Name = PEgui.Control.Name
        Size = PEgui.Control.Size
        Location = PEgui.Control.Location
        Enabled = Not PEgui.Control.WriteProtect
        TabStop = Not PEgui.Control.WriteProtect
        ' DateTimePicker throws if the value is outside MinDate..MaxDate; an unset Date lies below
        ' MinDate.
        Value = val
        AddHandler Leave, AddressOf ControlLeave
    End Sub

    Public ReadOnly Property ValueHasChanged As Boolean
        Get
            ' Compares date and time, so a time-only difference counts as a change.
            Return SourceValue <> Me.Value
        End Get
    End Property

    Private Sub ControlLeave(sender As Object, e As EventArgs)

    End Sub

End Class

Public Class PEPictureBoxBase
    Inherits PictureBox

    Public PEguiLabel As Label
    Public PEgui As PEgui
    Public Sub New(ByRef pg As PEgui, val As Object)
        PEguiLabel = New PEguiLabel(pg)
        PEgui = pg

        Name = PEgui.Control.Name
        Size = PEgui.Control.Size
        Location = PEgui.Control.Location
        BorderStyle = BorderStyle.Fixed3D
        TabStop = Not PEgui.Control.WriteProtect

        If Not val Is Nothing Then
            ' The thumbnail is rendered at the control's size, so Size must be set first.
            Image = Misc.RenderThumbnailToImage(val, Size.Width, Size.Height)
        End If
        AddHandler Leave, AddressOf ControlLeave
    End Sub

    Public ReadOnly Property ValueHasChanged As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub ControlLeave(sender As Object, e As EventArgs)

    End Sub

End Class
Public Class PECheckBoxBase
    Inherits CheckBox

    Public PEguiLabel As PEguiLabel
    Public PEgui As PEgui
    Public SourceValue As Boolean


    Public Sub New(ByRef pg As PEgui, val As Boolean)
        PEguiLabel = New PEguiLabel(pg)
        SourceValue = val
        PEgui = pg
        Name = PEgui.Control.Name
        Size = PEgui.Control.Size
        Location = PEgui.Control.Location
        Enabled = Not PEgui.Control.WriteProtect
        TabStop = Not PEgui.Control.WriteProtect
        Checked = val
        AddHandler Leave, AddressOf ControlLeave

    End Sub

    Public ReadOnly Property ValueHasChanged As Boolean
        Get
            Return SourceValue <> Me.Checked
        End Get
    End Property

    Private Sub ControlLeave(sender As Object, e As EventArgs)

    End Sub

End Class
#End Region

''' <summary>
''' Shared drawing helpers. Pens passed in are not disposed here; the caller owns them.
''' </summary>
Public Class PEGraphicsManager


    ''' <summary>
    ''' Draws text on a graphics canvas
    ''' </summary>
    ''' <param name="G">The graphics object to draw on - just feed the graphics from paint pe.Graphics object</param>
    ''' <param name="text">The string to draw</param>
    ''' <param name="insertPoint">The point to draw from, only X and Y inputted though i limited the input to PointF </param>
    ''' <param name="Color">The color of the text to draw</param>
    ''' <param name="fontName">The name of font to draw with</param>
    ''' <param name="fontSize">The size in Points of the font to create</param>
    Public Shared Sub DrawText(G As Graphics, text As String, insertPoint As PointF, Color As Color, Optional fontName As String = "Arial", Optional fontSize As Double = 12)
        Using fnt As Font = New Font(fontName, CType(fontSize, Single)),
              br As SolidBrush = New SolidBrush(Color),
              fmt As StringFormat = New StringFormat
            G.DrawString(text, fnt, br, insertPoint, fmt)
            ' Font, brush and format are created per call and disposed by the Using, also when drawing throws.
        End Using
    End Sub

    ''' <summary>
    ''' Draws rectangle on a graphics canvas
    ''' </summary>
    ''' <param name="G">The graphics object to draw on - just feed the graphics from paint pe.Graphics object</param>
    ''' <param name="pen">The pen to use eg New Pen(Color.Blue, 4)</param>
    ''' <param name="rect">The rectangle object to draw eg New Rectangle(0, 0, 20, 20)</param>
    Public Shared Sub DrawRectangle(G As Graphics, pen As Pen, rect As System.Drawing.Rectangle)
        G.DrawRectangle(pen, rect)
    End Sub

    ''' <summary>
    ''' Draws a line on a graphics canvas
    ''' </summary>
    ''' <param name="g">The graphics object to draw on - just feed the graphics from paint pe.Graphics object</param>
    ''' <param name="pen">The pen to use to draw</param>
    ''' <param name="point1">the start point for the line, only X and Y inputted</param>
    ''' <param name="point2">the end point for the line, only X and Y inputted</param>
    Public Shared Sub DrawLine(g As Graphics, pen As Pen, point1 As Point, point2 As Point)
        g.DrawLine(pen, point1, point2)
    End Sub

    Public Shared Sub PEDrawGraphics(ByRef container As Control, peGraphics As PEGraphics)

        If peGraphics.PEguis.Count = 0 Then Exit Sub
        For Each guiItem In peGraphics.PEguis
            If guiItem.Control.Required Then
                Dim requiredIcon As New PictureBox
                With requiredIcon
                    ' Icons are 20 wide: required at +5 past the control's right edge, list at
                    ' +25, so both fit side by side. Example: X 100 and width 200 give 305 and
                    ' 325.
                    .Location = New Point(guiItem.Control.Location.X + guiItem.Control.Size.Width + 5, guiItem.Control.Location.Y + 2)
                    .Size = New Size(20, 20)
                    .SizeMode = PictureBoxSizeMode.StretchImage
                    .BackgroundImageLayout = ImageLayout.Stretch
                    .Image = My.Resources.required.ToBitmap
                    container.Controls.Add(requiredIcon)
                End With
            End If

            If guiItem.Control.Type = Enums.ControlType.ComboBox Then


                ' Searches only direct children of container, by name, so the combo must already be
                ' added there.
                Dim namedControls = (From ctl As Control In container.Controls).Where(Function(c) c.Name = guiItem.Control.Name)
                ' A control with this name that is not a PEComboBoxBase throws
                ' InvalidCastException.
                Dim comboBox As PEComboBoxBase = CType(namedControls.FirstOrDefault, PEComboBoxBase)

                If comboBox IsNot Nothing Then


                    ' More than one item means choices beyond the current value; a Bool combo with
                    ' a value always has two.
                    If comboBox.Items.Count > 1 Then

                        Dim listValuesIcon As New PictureBox
                        With listValuesIcon
                            .Location = New Point(guiItem.Control.Location.X + guiItem.Control.Size.Width + 25, guiItem.Control.Location.Y + 2)
                            .Size = New Size(20, 20)
                            .SizeMode = PictureBoxSizeMode.StretchImage
                            .BackgroundImageLayout = ImageLayout.Stretch
                            .Image = My.Resources.haslistvalues.ToBitmap
                            container.Controls.Add(listValuesIcon)
                        End With


                    End If
                End If
            End If
        Next
    End Sub

End Class

End Namespace
