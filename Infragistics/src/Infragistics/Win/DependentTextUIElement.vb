Namespace Infragistics.Win

    ''' <summary>
    ''' User interface element that displays text.
    ''' </summary>
    Public Class DependentTextUIElement
        Inherits TextUIElementBase

#Region "Private Members"

        ''' <summary>
        ''' Set only through InitProvider, which rejects Nothing. Members still check for Nothing
        ''' and fall back to empty text, False flags, zero padding and no border.
        ''' </summary>
        Private textProvider As IUIElementTextProvider

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a new instance of the DependentTextUIElement
        ''' </summary>
        ''' <param name="parent">The parent element</param>
        ''' <param name="provider">An IUIElementTextProvider instance which will
        ''' provide the element text and layout and appearance 
        ''' information.</param>
        Public Sub New(ByVal parent As UIElement, ByVal provider As IUIElementTextProvider)
            ' A provider is required, and Nothing throws ArgumentNullException after the base
            ' constructor has run.
            MyBase.New(parent)
            ' validate the argument
            Me.InitProvider(provider)
        End Sub
#End Region

#Region "Base Class Overrides"

#Region "Provider"
        ''' <summary>
        ''' The object that provide text and appearance information (read-only)
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This object must be set via the InitProvider when an element
        ''' is created using the UIElement.CreateRootUIElement method.</p>
        ''' </remarks>
        ''' <seealso cref="InitProvider"/>
        ''' <seealso cref="UIElement.CreateRootUIElement"/>
        Public ReadOnly Property Provider() As IUIElementTextProvider
            Get
                Return Me.textProvider
            End Get
        End Property

        ''' <summary>
        ''' Sets the IUIElementTextProvider object used to initialize element text and appearance
        ''' </summary>
        ''' <param name="provider">A class that implements Infragistics.Win.IUIElementTextProvider to be used to initialize the element text and appearance</param>
        ''' <remarks>
        ''' <p class="body">This call is required when the element was created by calling
        ''' <see cref="UIElement.CreateRootUIElement"/> since there is no parent element to ask
        ''' for this information.</p>
        ''' </remarks>
        ''' <exception cref="System.ArgumentNullException">provider is a null reference (Nothing in Visual Basic) or not implemented by a class.</exception> 
        ''' <seealso cref="Provider"/>
        Public Sub InitProvider(ByVal provider As IUIElementTextProvider)
            ' validate the argument
            If provider Is Nothing Then
                ' On Nothing the previous provider is kept unchanged.
                Throw New ArgumentNullException()
            End If

            ' set the provider
            Me.textProvider = provider
        End Sub

        ''' <summary>
        ''' Retrieves the appearance to be used for this element
        ''' </summary>
        ''' <param name="appearance">AppearanceData structure to be modified</param>
        ''' <param name="requestedProps">Which properties need to be resolved</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Call the provider to init the appearance
            '
            If Me.textProvider IsNot Nothing Then
                ' Without a provider nothing is resolved here, and the requested flags are left as
                ' they came in.
                Me.textProvider.InitElementAppearance(Me, appearance, requestedProps)
            End If
        End Sub
#End Region

#Region "Text"
        ''' <summary>
        ''' Returns or sets the element's text.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">A text element's text is obtained by accessing its provider's GetText method.</p>
        ''' </remarks>
        ''' <exception cref="System.NotSupportedException">This element's text is set in a text provider object's GetText method.</exception>
        ''' <seealso cref="IUIElementTextProvider.GetText"/>
        Public Overrides Property Text() As String
            Get
                ' Text and the other settable properties are read from the provider on every
                ' access, so nothing is cached here. Every setter throws NotSupportedException;
                ' change these values through the provider.
                Return If(textProvider IsNot Nothing, Me.textProvider.GetText(Me), String.Empty)
            End Get
            Set(ByVal value As String)
                ' throw an error
                '
                Throw New NotSupportedException()
            End Set
        End Property
#End Region

#Region "MultiLine"
        ''' <summary>
        ''' Returns or sets a value that determines whether the element text should be displayed in more than one line (read-only).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is read-only. The MultiLine property is part of an appearance object and may be
        ''' set in a <see cref="IUIElementTextProvider.InitElementAppearance"/>method.</p>
        ''' </remarks>
        ''' <exception cref="System.NotSupportedException">This property is managed by a text provider object's <see cref="IUIElementTextProvider.InitElementAppearance"/> method. </exception>
        ''' <seealso cref="IUIElementTextProvider.InitElementAppearance"/>
        Public Overrides Property MultiLine() As Boolean
            Get
                Return Me.textProvider IsNot Nothing AndAlso Me.textProvider.IsMultiLine(Me)
            End Get
            Set(ByVal value As Boolean)
                ' throw an error
                '
                Throw New NotSupportedException()
            End Set
        End Property
#End Region

#Region "WrapText"
        ''' <summary>
        ''' Determines if the element text is displayed fully (read-only).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is read-only. The WrapText property is part of an appearance object and may be
        ''' set in a <see cref="IUIElementTextProvider.InitElementAppearance"/>method.</p>
        ''' </remarks>
        ''' <exception cref="System.NotSupportedException"></exception>
        Public Overrides Property WrapText() As Boolean
            Get
                Return Me.textProvider IsNot Nothing AndAlso Me.textProvider.WrapText(Me)
            End Get
            Set(ByVal value As Boolean)
                ' throw an error
                '
                Throw New NotSupportedException()
            End Set
        End Property
#End Region

#Region "Vertical"
        ''' <summary>
        ''' Determines if the element text is displayed vertically
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is read-only. The Vertical property is part of an appearance object and may be
        ''' set in a <see cref="IUIElementTextProvider.InitElementAppearance"/>method.</p>
        ''' </remarks>
        ''' <exception cref="System.NotSupportedException">This element's text is set in a <see cref="IUIElementTextProvider.InitElementAppearance"/>method.</exception>
        Public Overrides Property Vertical() As Boolean
            Get
                Return Me.textProvider IsNot Nothing AndAlso Me.textProvider.IsVertical(Me)
            End Get
            Set(ByVal value As Boolean)
                ' throw an error
                '
                Throw New NotSupportedException()
            End Set
        End Property
#End Region

#Region "Padding"
        ''' <summary>
        ''' Gets or sets the number of pixels added to the text during layout.
        ''' </summary>
        ''' <exception cref="System.NotSupportedException">This element's text padding is set in a <see cref="IUIElementTextProvider.GetTextPadding"/>method.</exception>
        Public Overrides Property Padding() As System.Drawing.Size
            Get
                ' Starts at (0, 0), which is what is returned when there is no provider.
                Dim textPadding As Size = New Size(0, 0)

                ' get the appearance based on the element state
                '
                If Me.textProvider IsNot Nothing Then
                    Me.textProvider.GetTextPadding(Me, textPadding)
                End If

                Return textPadding
            End Get
            Set(ByVal value As System.Drawing.Size)
                ' throw an error
                '
                Throw New NotSupportedException()
            End Set
        End Property
#End Region

#Region "AdjustTextDisplayRect"
        ''' <summary>
        ''' Adjust the display area of the text 
        ''' </summary>
        ''' <param name="displayRect">On input, contains the display rectangle, in screen coordinates, 
        ''' allotted for text formatting. On exit, must be reset to the adjusted text display rectangle.</param>
        ''' <remarks>
        ''' This method is called before the text is actually formatted and gives an opportunity to adjust the
        ''' text display area if necessary.
        ''' </remarks>
        ''' <seealso cref="AdjustTextDisplayRect"/>
        Protected Overrides Sub AdjustTextDisplayRect(ByRef displayRect As Rectangle)
            ' let the provider have a chance to modify the rect
            '
            If Me.textProvider IsNot Nothing Then
                ' The rectangle is passed by reference, so the provider's changes become the area
                ' used for text formatting.
                Me.textProvider.AdjustTextDisplayRect(Me, displayRect)
            End If
        End Sub
#End Region

#Region "BorderStyle"
        ''' <summary>
        ''' Gets the appearance to be used for this element
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Without a provider the element draws no border.
                Return If(Me.textProvider IsNot Nothing, Me.textProvider.GetBorderStyle(Me), UIElementBorderStyle.None)
            End Get
        End Property
#End Region

#Region "BorderSides"
        ''' <summary>
        ''' Gets which sides of the border should be displayed.
        ''' </summary>
        ''' <remarks>This property is valid only when the control uses default theme</remarks>
        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                ' A value of 0 selects no border sides.
                Return If(Me.textProvider IsNot Nothing, Me.textProvider.GetBorderSides(Me), CType(0, Border3DSide))
            End Get
        End Property
#End Region

#Region "Hotkey Prefix"
        ''' <summary>
        ''' Returns the Hotkey Prefix style for this element.
        ''' </summary>
        Public Overrides Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix
            Get
                ' Without a provider no hotkey prefix is processed.
                Return If(Me.textProvider IsNot Nothing, Me.textProvider.HotkeyPrefix(Me), System.Drawing.Text.HotkeyPrefix.None)
            End Get
            Set(ByVal value As System.Drawing.Text.HotkeyPrefix)
                ' throw an error
                '
                Throw New NotSupportedException()
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
