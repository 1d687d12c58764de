Imports System.Drawing


Imports Infragistics.Win


Namespace Infragistics.Win

    ''' <summary>
    ''' ImageAndTextButtonUIElementBase class.
    ''' </summary>
    Public MustInherit Class ImageAndTextButtonUIElementBase
        Inherits ButtonUIElementBase

        ''' <summary>
        ''' Constructor. Creates a new ImageAndTextButtonUIElementBase instance.
        ''' </summary>
        ''' <param name="parent">The parent for the new element.</param>
        Protected Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Constructor. Creates a new ImageAndTextButtonUIElementBase instance.
        ''' </summary>
        ''' <param name="parent">The parent for the new element.</param>
        ''' <param name="buttonType">The type of the button.</param>
        Protected Sub New(ByVal parent As UIElement, ByVal buttonType As UIElementButtonType)
            MyBase.New(parent)
            Me.ButtonType = buttonType
        End Sub

        ''' <summary>
        ''' Used to determine if the element should adjust to the Default Appearance.
        ''' </summary>
        Public Property UseDefaultAppearance() As Boolean
            Get
                Return m_useDefaultAppearance
            End Get
            Set(ByVal value As Boolean)
                m_useDefaultAppearance = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the style of the button element.
        ''' </summary>
        Public Property Style() As UIElementButtonStyle
            Get
                Return m_style
            End Get
            Set(ByVal value As UIElementButtonStyle)
                ' Unchanged values return early. While IsDrawing is set, the new style is stored
                ' but child elements are not dirtied, so the change shows only at the next layout.
                If m_style = value Then
                    Return
                End If

                m_style = value
                If IsDrawing Then
                    Return
                End If

                Me.DirtyChildElements()
            End Set
        End Property

        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Style
            End Get
        End Property

        Public ReadOnly Property ImageAndTextElement() As ImageAndTextUIElement
            Get
                ' A missing or disposed inner element is rebuilt. Otherwise the existing one is
                ' kept and pointed at the current Provider again, because Provider is re-read on
                ' every access.
                If m_imageAndTextElement Is Nothing OrElse m_imageAndTextElement.Disposed Then
                    ' New instance.
                    m_imageAndTextElement = New ImageAndTextUIElementEx(Me, Provider, Me)
                Else
                    ' Reinitialize provider
                    m_imageAndTextElement.InitProvider(Provider)
                End If
                Return m_imageAndTextElement
            End Get
        End Property

        ''' <summary>
        ''' Empty by default. ImageAndTextUIElementEx forwards its image-attribute adjustment here,
        ''' so a derived button can change how the image is drawn.
        ''' </summary>
        Protected Friend Overridable Sub AdjustImageAttributes(ByRef drawParams As UIElementDrawParams, ByVal attributes As System.Drawing.Imaging.ImageAttributes)
        End Sub

        Protected Overrides Sub PositionChildElements()
            ' Children are cleared and rebuilt on every layout. The single image-and-text element
            ' always fills the rectangle inside the button borders.
            Me.ChildElements.Clear()

            ' Add element for the content area. The content area automatically
            ' takes up the remaining space inside the borders
            ' 
            Dim rect As Rectangle = Me.RectInsideButtonBorders

            Me.ImageAndTextElement.Rect = rect
            Me.ChildElements.Add(Me.ImageAndTextElement)
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' When UseDefaultAppearance is False, base resolution is skipped entirely, and only
            ' what the caller already placed in appearance applies.
            If Not m_useDefaultAppearance Then
                Return
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Inner element that routes AdjustImageAttributes back to the owning button instead of
        ''' handling it itself.
        ''' </summary>
        Private NotInheritable Class ImageAndTextUIElementEx
            Inherits ImageAndTextUIElement

            Private owner As ImageAndTextButtonUIElementBase

            Friend Sub New(ByVal owner As ImageAndTextButtonUIElementBase, ByVal imageAndtextProvider As IUIElementImageAndTextProvider, ByVal parent As UIElement)
                MyBase.New(imageAndtextProvider, parent)
                Me.owner = owner
            End Sub

            Protected Friend Overrides Sub AdjustImageAttributes(ByRef drawParams As UIElementDrawParams, ByVal attributes As System.Drawing.Imaging.ImageAttributes)
                owner.AdjustImageAttributes(drawParams, attributes)
            End Sub
        End Class

        ''' <summary>
        ''' Source of image, text and layout values for the inner element. It is handed to the
        ''' element on creation and on every later access of ImageAndTextElement.
        ''' </summary>
        Protected MustOverride ReadOnly Property Provider() As IUIElementImageAndTextProvider

        Private m_imageAndTextElement As ImageAndTextUIElement = Nothing

        Private m_style As UIElementButtonStyle = UIElementButtonStyle.Button
        Private m_useDefaultAppearance As Boolean = True

    End Class

    ' ImageAndTextButtonUIElementBase
End Namespace
