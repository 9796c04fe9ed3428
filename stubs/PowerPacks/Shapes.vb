' Stand-in for the Visual Basic PowerPacks shapes, which are not to be had here: only the members
' the dialogs' designers use. A ShapeContainer paints its ovals as filled ellipses.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.PowerPacks

    ''' <summary>
    ''' Only two fill styles exist here; the PowerPacks enum also has hatch patterns.
    ''' </summary>
    Public Enum FillStyle
        Transparent = 0
        Solid = 1
    End Enum

    Public MustInherit Class Shape
        Private _BorderColor As Color = Color.Black
        Private _FillColor As Color = Color.Transparent
        Private _FillStyle As FillStyle = FillStyle.Transparent
        Private _Location As Point
        Private _Size As Size
        Public Name As String = ""
        Friend Container As ShapeContainer

        Public Property BorderColor As Color
            Get
                Return _BorderColor
            End Get
            Set(value As Color)
                _BorderColor = value
                Changed()
            End Set
        End Property

        Public Property FillColor As Color
            Get
                Return _FillColor
            End Get
            Set(value As Color)
                _FillColor = value
                Changed()
            End Set
        End Property

        Public Property FillStyle As FillStyle
            Get
                Return _FillStyle
            End Get
            Set(value As FillStyle)
                _FillStyle = value
                Changed()
            End Set
        End Property

        Public Property Location As Point
            Get
                Return _Location
            End Get
            Set(value As Point)
                _Location = value
                Changed()
            End Set
        End Property

        Public Property Size As Size
            Get
                Return _Size
            End Get
            Set(value As Size)
                _Size = value
                Changed()
            End Set
        End Property

        Private Sub Changed()
            If Container IsNot Nothing Then Container.Invalidate()
        End Sub

        Friend MustOverride Sub Paint(ByVal g As Graphics)
    End Class

    Public Class OvalShape
        Inherits Shape

        Friend Overrides Sub Paint(ByVal g As Graphics)
            Dim Bounds As New Rectangle(Location, Size)
            If FillStyle = FillStyle.Solid Then
                Using Brush As New SolidBrush(FillColor)
                    g.FillEllipse(Brush, Bounds)
                End Using
            End If
            ' The border is always a one-pixel solid line. PowerPacks shapes also honour
            ' BorderWidth and BorderStyle, which this stub lacks.
            Using Pen As New Pen(BorderColor)
                g.DrawEllipse(Pen, Bounds)
            End Using
        End Sub
    End Class

    Public Class ShapeCollection
        Private ReadOnly Owner As ShapeContainer
        Friend ReadOnly Items As New List(Of Shape)

        Friend Sub New(ByVal Owner As ShapeContainer)
            Me.Owner = Owner
        End Sub

        Public Sub AddRange(ByVal Shapes() As Shape)
            For Each S As Shape In Shapes
                S.Container = Owner
                Items.Add(S)
            Next
            Owner.Invalidate()
        End Sub
    End Class

    Public Class ShapeContainer
        Inherits Control

        Public ReadOnly Property Shapes As ShapeCollection

        Public Sub New()
            Shapes = New ShapeCollection(Me)
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each S As Shape In Shapes.Items
                S.Paint(e.Graphics)
            Next
        End Sub
    End Class

End Namespace
