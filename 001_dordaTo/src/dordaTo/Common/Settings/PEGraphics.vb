' Serializable settings types describe a canvas layout as lists of lines, rectangles and text
' captions, plus the PEgui entries that PEGraphicsManager.PEDrawGraphics walks to add required and
' list-value icons. Each constructor fills in defaults, so a newly added shape appears at a fixed
' spot and every list starts empty rather than Nothing.
Option Strict On
Imports System.Windows.Forms.Control

Namespace dordaTo.Common.Settings
<System.Serializable> Public Class PEGraphics
    Public Sub New()
        PEguis = New List(Of PEgui)
        Lines = New List(Of Line)
        Rectangles = New List(Of Rectangle)
        Texts = New List(Of Text)
    End Sub

    ''' <summary>
    ''' XmlSerializer skips this list, so after XML loading it holds only what the constructor
    ''' created, which is an empty list.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> Public Property PEguis As List(Of PEgui)
    Public Property Lines As List(Of Line)
    Public Property Rectangles As List(Of Rectangle)
    Public Property Texts As List(Of Text)

End Class

<System.Serializable()> Public Class Line
    Public Sub New()
        StartPoint = New Point(250, 250)
        EndPoint = New Point(350, 350)
    End Sub

    Public Property StartPoint As System.Drawing.Point
    Public Property EndPoint As System.Drawing.Point
End Class

<System.Serializable()> Public Class Rectangle
    Public Sub New()
        Location = New System.Drawing.Point(400, 400)
        Size = New System.Drawing.Size(200, 200)
    End Sub

    Public Property Location As System.Drawing.Point
    Public Property Size As System.Drawing.Size
End Class

<System.Serializable()> Public Class Text

    Public Sub New()
        Text = "not set"
        Location = New System.Drawing.PointF(200, 200)
        Font = "Arial"
        Size = 12
    End Sub

    Public Property Text As System.String
    Public Property Location As PointF
    Public Property Font As System.String
    Public Property Size As Double
End Class
End Namespace
