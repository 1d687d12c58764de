Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win

    ''' <summary>
    ''' Image element that keeps its own image, border style and border sides instead of reading
    ''' them from an appearance. The border style starts as None.
    ''' </summary>
    Public Class ImageUIElement
        Inherits ImageUIElementBase

        Private imageValue As Image
        Private borderStyleValue As UIElementBorderStyle
        Private borderSidesValue As System.Windows.Forms.Border3DSide


        Sub New(ByVal parent As UIElement, ByVal image As Image)
            MyBase.New(parent)

            InitImageElement(image)
        End Sub

        ' Initializes the private variables.
        Protected Sub InitImageElement(ByVal image As Image)
            Me.imageValue = image
            Me.borderStyleValue = UIElementBorderStyle.None
            ' The default covers every side plus Middle, so a BorderStyle set later draws a full
            ' frame without also having to set the sides.
            Me.borderSidesValue = Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom Or Border3DSide.Middle
        End Sub


        Public Overrides Property Image() As Image
            Get
                Return Me.imageValue
            End Get
            Set(ByVal Value As Image)
                Me.imageValue = Value

                ' Invalidate this element instead of dirtying the child elements of the
                ' parent. If the parent's elements were dirtied, InitAppearance would not be
                ' called on this image element until the next time somebody dirtied or
                ' invalidated the parent with discarded elements.
                '
                If Not Me.Parent.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property


        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.borderStyleValue
            End Get
        End Property
        Friend Sub SetBorderStyle(ByVal Value As UIElementBorderStyle)
                ' Values outside the enum, such as a cast integer, are rejected. The stored style
                ' stays unchanged when this throws.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), CType(Value, System.Enum)) Then
                    Throw New ArgumentException()
                End If

                Me.borderStyleValue = Value
        End Sub


        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Return Me.borderSidesValue
            End Get
        End Property
        Friend Sub SetBorderSides(ByVal Value As System.Windows.Forms.Border3DSide)
                Me.borderSidesValue = Value
        End Sub
    End Class 'ImageUIElement

End Namespace 'Infragistics.Win
