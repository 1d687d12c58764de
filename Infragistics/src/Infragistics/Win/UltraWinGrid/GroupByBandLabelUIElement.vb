' Displays one band label button inside the group-by box, bound to a ButtonDefinition whose
' caption feeds a text child and whose band leads to the grid for accessibility. Border style and
' appearance are not stored here but read from the GroupByBox found through the parent's
' GetContext. PositionChildElements rebuilds the children on each layout pass, reusing existing
' text and image elements, sizing the image from the resolved appearance and narrowing the text
' area to make room for it. A nested accessible object reports the caption as the default name.
Namespace Infragistics.Win.UltraWinGrid

    Public Class GroupByBandLabelUIElement
        Inherits UIElement

        ''' <summary>
        ''' Created lazily by AccessibilityInstance on its first read and reused afterwards.
        ''' </summary>
        Private accessibleObject As System.Windows.Forms.AccessibleObject

        ' constructor
        '
        Friend Sub New( _
            ByVal parent As UIElement, _
            ByVal buttonDef As GroupByBox.ButtonDefinition)

            MyBase.New(parent)

            ' init stores the definition and, if a text child already exists, copies the caption
            ' into it.
            Me.init(buttonDef)
        End Sub
#Region "ButtonDefinition"
        Private buttonDef As GroupByBox.ButtonDefinition

        Friend Sub init(ByVal buttonDef As GroupByBox.ButtonDefinition)
            Me.buttonDef = buttonDef
            ' Looks up an existing text child so a rebind updates its caption without waiting for
            ' a layout pass; with no text child, only the definition changes.
            Dim textElement As TextUIElement = CType(UIElement.ExtractExistingElement(childElementsCollection, GetType(TextUIElement), False), TextUIElement)
            If textElement IsNot Nothing Then
                textElement.Text = buttonDef.Caption
            End If
        End Sub
#End Region ' ButtonDefinition

#Region "public UIElement overrides"
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.GroupByBox.BandLabelBorderStyleResolved
            End Get
        End Property

#End Region ' public UIElement overrides

#Region "internal UIElement overrides"

        ' Get the layout from the containing group by box.
        '
        Friend ReadOnly Property GroupByBox() As GroupByBox
            Get
                ' BorderStyle, InitAppearance and PositionChildElements all depend on this lookup
                ' to reach the group-by box's settings.
                Return CType(Me.Parent.GetContext(GetType(GroupByBox), True), GroupByBox)
            End Get
        End Property

        Friend ReadOnly Property Band() As UltraGridBand
            Get
                Return Me.buttonDef.band
            End Get
        End Property

#End Region ' internal UIElement overrides

#Region "protected UIElement overrides"

        Protected Overrides Sub InitAppearance( _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags)

            ' Resolve the appearance from the containing group by box.
            '
            Me.GroupByBox.ResolveBandLabelAppearance(appearance, requestedProps)

            ' make sure we don't try to resolve any border
            '
            requestedProps = requestedProps And CType(-65011721L, AppearancePropFlags)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim oldChildElementsCollection As UIElementsCollection = childElementsCollection
            ' Because the collection is cleared, every child must be re-added below; any child not
            ' re-added is dropped, such as an image element when no image resolves anymore.
            childElementsCollection = Nothing
            Dim textElement As TextUIElement = CType(UIElement.ExtractExistingElement(oldChildElementsCollection, GetType(TextUIElement), True), TextUIElement)
            Dim imageUIElement As ImageUIElement = CType(UIElement.ExtractExistingElement(oldChildElementsCollection, GetType(ImageUIElement), True), ImageUIElement)

            ' Compute the text area
            '
            Dim textRect As Rectangle = Me.RectInsideBorders

            ' Position the image element
            Dim appData As New AppearanceData
            ' Only image-related properties are requested, so appData carries just what is needed
            ' to size and place the image.
            Dim flags As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image Or AppearancePropFlags.ImageAlpha
            Me.InitAppearance(appData, flags)

            Dim image As Image = Nothing
            Dim imageSize As Size = Size.Empty
            ' The image is sized against the inner height so it fits the label; image stays
            ' Nothing when none resolves, and the text then keeps the whole inner rectangle.
            Me.GroupByBox.CalcDisplayedImageSize(appData, textRect.Height, image, imageSize)
            If image IsNot Nothing Then

                If imageUIElement Is Nothing Then
                    imageUIElement = New ImageUIElement(Me, image)
                Else
                    imageUIElement.Image = image
                End If

                imageUIElement.Scaled = True

                ' Keeps a two-pixel horizontal allowance: in a 40-wide text area a 50-wide image
                ' is clipped to 38. At widths of 2 or less no clipping happens.
                If textRect.Width > 2 AndAlso imageSize.Width > textRect.Width - 2 Then
                    imageSize.Width = textRect.Width - 2
                End If

                Dim imageRect As Rectangle = textRect
                imageRect.Width = imageSize.Width
                imageRect.Height = imageSize.Height

                DrawUtility.AdjustHAlign(appData.ImageHAlign, imageRect, textRect)
                DrawUtility.AdjustVAlign(appData.ImageVAlign, imageRect, textRect)

                ' An image touching the top or bottom edge is moved one pixel inward; one centered
                ' vertically stays put.
                If imageRect.Top = textRect.Top Then
                    imageRect.Y += 1
                ElseIf imageRect.Bottom = textRect.Bottom Then
                    imageRect.Y -= 1
                End If

                ' Right alignment narrows the text from the right; center leaves the text
                ' overlapping the image; any other alignment moves the text start past the image.
                ' Example: a left-aligned 16-wide image in a text area at X=2, width 100 ends at
                ' X=3, and the text becomes X=19, width 83.
                Select Case appData.ImageHAlign
                    Case HAlign.Right
                        imageRect.X -= 1
                        textRect.Width -= imageRect.Width + 1
                    Case HAlign.Center
                    Case Else
                        imageRect.X += 1
                        textRect.Width -= imageRect.Width + 1
                        textRect.X += imageRect.Width + 1
                End Select

                imageUIElement.Rect = imageRect
                Me.ChildElements.Add(imageUIElement)
            End If


            ' create the text
            '
            If textElement Is Nothing Then
                ' New elements take the caption here; the next line also sets it on reused ones so
                ' caption changes appear on relayout.
                textElement = New TextUIElement(Me, buttonDef.Caption)
            End If
            textElement.Text = buttonDef.Caption
            textElement.Rect = textRect


            ' The text is added after any image, so it follows the image in the children
            ' collection.
            Me.ChildElements.Add(textElement)
        End Sub

#End Region ' protected UIElement overrides

#Region "public UIElement overrides"

        ' Override this to expose accessibility object


        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property


        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                If Me.accessibleObject Is Nothing Then
                    ' Creation goes through the grid reached from the bound band's layout, so that
                    ' chain must be present the first time this is read.
                    Me.accessibleObject = Me.Band.Layout.Grid.CreateAccessibilityInstance(Me)
                End If

                Return Me.accessibleObject
            End Get
        End Property


#End Region ' public UIElement overrides

#Region "Accessibility"


        ''' <summary>
        ''' Exposes the label as static text whose name falls back to the bound button's caption.
        ''' </summary>
        Public Class GroupByBandlLabelAccessibleObject
            Inherits UIElementAccessibleObject


            Public Sub New(ByVal element As GroupByBandLabelUIElement)
                MyBase.New(element, System.Windows.Forms.AccessibleRole.StaticText)
            End Sub 'New


            Private ReadOnly Property Button() As GroupByBox.ButtonDefinition
                Get
                    ' The nested class can read the owning element's private buttonDef directly.
                    Return CType(Me.UIElement, GroupByBandLabelUIElement).buttonDef
                End Get
            End Property


            Public Overrides Property Name() As String
                Get
                    Dim s As String = MyBase.Name

                    ' An explicitly set name wins; otherwise the caption is computed on each read,
                    ' so caption changes are reflected without resetting the name.
                    If (s Is Nothing) Then
                        Return Utilities.StripMnemonics(Me.Button.Caption)
                    End If

                    Return s
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

        End Class

#End Region ' Accessibility

    End Class

End Namespace
