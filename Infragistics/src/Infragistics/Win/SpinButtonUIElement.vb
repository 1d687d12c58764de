' Draws and lays out a strip of spin buttons (item, page and first/last pairs) along a horizontal
' or vertical axis, with an optional contained element taking whatever space the buttons leave.
' ResetSpinButtons creates, re-initializes or drops the button fields according to the
' SpinButtonTypes flags and Orientation. PositionChildElements then places the existing buttons
' from both ends of the strip inward. Clicks from every button arrive at one cached handler, which
' routes them to the overridable SpinButtonClick and then refreshes each button's Enabled state
' through CanSpin. Derived classes supply the behaviour by overriding SpinButtonClick, CanSpin,
' ButtonStyle, ContainedElement and GetContainedElementExtent, and a second class, compiled only
' when a conditional symbol is defined, binds the strip to a calendar combo control.
#Region " using statements "
Imports System.Drawing

Imports System.Drawing.Imaging

Imports System.Windows.Forms

#End Region ' using statements

#Region " SpinButtonUIElement Base Class"
Namespace Infragistics.Win

    ''' <summary>
    ''' Besides orientation and delays, the state is the six button fields; a Nothing field means
    ''' that pair is not shown, and the layout and click routines check for Nothing before touching
    ''' a button.
    ''' </summary>
    Public Class SpinButtonUIElement
        Inherits UIElement

#Region " Private Variables "

        Private orientationValue As Orientation
        ''' <summary>
        ''' Both delays are set only in the constructor and are handed unchanged to every button
        ''' when it is created or re-initialized.
        ''' </summary>
        Private autoRepeatDelay As Integer
        Private initialDelay As Integer
#End Region ' Private Variables

#Region " Constructor "

        ' For backward compatibility
        ' 
        Public Sub New( _
            ByVal orientation As Orientation, _
            ByVal parent As UIElement, _
            ByVal autoRepeatDelay As Integer, _
            ByVal initialDelay As Integer _
            )
            ' The four-argument form shows only the next/previous item pair.
            Me.New(orientation, parent, autoRepeatDelay, initialDelay, SpinButtonTypes.NextOrPreviousItem)
        End Sub

        Public Sub New( _
            ByVal orientation As Orientation, _
            ByVal parent As UIElement, _
            ByVal autoRepeatDelay As Integer, _
            ByVal initialDelay As Integer, _
            ByVal spinButtons As SpinButtonTypes _
            )
            MyBase.New(parent)

            Me.spinButtons = spinButtons
            Me.orientationValue = orientation
            Me.initialDelay = initialDelay
            Me.autoRepeatDelay = autoRepeatDelay

            ' Buttons must exist before the first layout, because PositionChildElements only
            ' places fields that ResetSpinButtons has filled.
            Me.ResetSpinButtons()
        End Sub

#End Region ' Constructor

#Region " Spin Scroll Buttons "
        Private buttonInc As SpinScrollButtonUIElement = Nothing
        Private buttonDec As SpinScrollButtonUIElement = Nothing
        Private elementClickDelegate As UIElementEventHandler = Nothing
        Private buttonPageInc As SpinScrollButtonUIElement = Nothing
        Private buttonPageDec As SpinScrollButtonUIElement = Nothing
        Private buttonMin As SpinScrollButtonUIElement = Nothing
        Private buttonMax As SpinScrollButtonUIElement = Nothing
        ''' <summary>
        ''' Treated as bit flags: any combination of the three pair types may be set, and zero means
        ''' no buttons at all.
        ''' </summary>
        Private spinButtons As SpinButtonTypes = SpinButtonTypes.NextOrPreviousItem

#Region " Properties "
        ''' <summary>
        ''' These accessors expose the button fields to derived classes; each may be Nothing when
        ''' its pair is not included in SpinButtonTypes.
        ''' </summary>
        Protected ReadOnly Property IncrementSpinButton() As SpinScrollButtonUIElement
            Get
                Return buttonInc
            End Get
        End Property

        Protected ReadOnly Property DecrementSpinButton() As SpinScrollButtonUIElement
            Get
                Return buttonDec
            End Get
        End Property

        Protected ReadOnly Property IncrementPageSpinButton() As SpinScrollButtonUIElement
            Get
                Return buttonPageInc
            End Get
        End Property

        Protected ReadOnly Property DecrementPageSpinButton() As SpinScrollButtonUIElement
            Get
                Return buttonPageDec
            End Get
        End Property
        Protected ReadOnly Property MinSpinButton() As SpinScrollButtonUIElement
            Get
                Return buttonMin
            End Get
        End Property

        Protected ReadOnly Property MaxSpinButton() As SpinScrollButtonUIElement
            Get
                Return buttonMax
            End Get
        End Property

        Public Property Orientation() As Orientation
            Get
                Return Me.orientationValue
            End Get
            Set(ByVal Value As Orientation)
                ' Returning early on an unchanged value avoids rebuilding the buttons and
                ' invalidating the layout when nothing changed.
                If Me.orientationValue = Value Then
                    Return
                End If

                Me.orientationValue = Value

                ' Reset runs before the children are dirtied so the next layout sees buttons with
                ' the new arrow directions.
                Me.ResetSpinButtons()
                Me.DirtyChildElements(Not Me.IsDrawing)
            End Set
        End Property

        Public Property SpinButtonTypes() As SpinButtonTypes
            Get
                Return Me.spinButtons
            End Get
            Set(ByVal Value As SpinButtonTypes)
                ' Same pattern as Orientation: no work for an unchanged value, otherwise rebuild
                ' the buttons and then dirty the children.
                If Me.spinButtons = Value Then
                    Return
                End If

                Me.spinButtons = Value

                Me.ResetSpinButtons()
                Me.DirtyChildElements(Not Me.IsDrawing)

            End Set
        End Property

#End Region ' Properties

        ''' <summary>
        ''' Vertical strips pair Up with increment and Down with decrement; horizontal strips pair
        ''' Right with increment and Left with decrement. For each pair type the flag decides
        ''' whether both buttons are created (or re-initialized in place) or released. Example:
        ''' flags NextOrPreviousItem Or FirstOrLast in a vertical strip give buttonInc Up, buttonDec
        ''' Down, buttonMax Up and buttonMin Down, while both page fields become Nothing.
        ''' </summary>
        Protected Sub ResetSpinButtons()
            Dim isVertical As Boolean = Me.Orientation = Orientation.Vertical
            Dim incDirection As ScrollButton = IIf(isVertical, ScrollButton.Up, ScrollButton.Right)
            Dim decDirection As ScrollButton = IIf(isVertical, ScrollButton.Down, ScrollButton.Left)

            If (Me.SpinButtonTypes And SpinButtonTypes.NextOrPreviousItem) <> 0 Then
                CreateSpinButtonElement(Me.buttonInc, incDirection, SpinButtonTypes.NextOrPreviousItem)
                CreateSpinButtonElement(Me.buttonDec, decDirection, SpinButtonTypes.NextOrPreviousItem)
            Else
                Me.DestroySpinButtonElement(Me.buttonInc)
                Me.DestroySpinButtonElement(Me.buttonDec)
            End If

            If (Me.SpinButtonTypes And SpinButtonTypes.NextOrPreviousPage) <> 0 Then
                CreateSpinButtonElement(Me.buttonPageInc, incDirection, SpinButtonTypes.NextOrPreviousPage)
                CreateSpinButtonElement(Me.buttonPageDec, decDirection, SpinButtonTypes.NextOrPreviousPage)
            Else
                Me.DestroySpinButtonElement(Me.buttonPageInc)
                Me.DestroySpinButtonElement(Me.buttonPageDec)
            End If

            If (Me.SpinButtonTypes And SpinButtonTypes.FirstOrLast) <> 0 Then
                CreateSpinButtonElement(Me.buttonMax, incDirection, SpinButtonTypes.FirstOrLast)
                CreateSpinButtonElement(Me.buttonMin, decDirection, SpinButtonTypes.FirstOrLast)
                ' These lines need the fields to be non-Nothing, which the two calls above
                ' guarantee; the first/last pair is the only one with auto-scroll turned off.
                Me.buttonMax.AutoScrollEnabled = False
                Me.buttonMin.AutoScrollEnabled = False
            Else
                Me.DestroySpinButtonElement(Me.buttonMax)
                Me.DestroySpinButtonElement(Me.buttonMin)
            End If
        End Sub

        ''' <summary>
        ''' Factory hook so a derived class can return its own button subclass; it is called only
        ''' when a field is Nothing, so an existing button is reused instead.
        ''' </summary>
        Protected Overridable Function CreateSpinScrollButton(ByVal direction As ScrollButton, ByVal autoRepeatDelay As Integer, ByVal initialDelay As Integer, ByVal buttonType As SpinButtonTypes) As SpinScrollButtonUIElement
            Return New SpinScrollButtonUIElement(Me, direction, autoRepeatDelay, initialDelay, buttonType)
        End Function

        ''' <summary>
        ''' Takes the field ByRef so a newly created button is stored straight into the caller's
        ''' field. The click handler is attached only on creation, so re-initializing an existing
        ''' button never subscribes it twice. Enabled is recomputed on every call through the
        ''' two-argument CanSpin.
        ''' </summary>
        Private Sub CreateSpinButtonElement(ByRef spinButton As SpinScrollButtonUIElement, ByVal direction As ScrollButton, ByVal spinButtonType As SpinButtonTypes)
            If spinButton Is Nothing Then
                spinButton = Me.CreateSpinScrollButton(direction, Me.autoRepeatDelay, Me.initialDelay, spinButtonType)
                AddHandler spinButton.ElementClick, Me.ElementClickHandler
            Else
                spinButton.Initialize(direction, Me.autoRepeatDelay, Me.initialDelay)
                spinButton.SpinButtonType = spinButtonType
            End If

            spinButton.Enabled = Me.CanSpin(direction, spinButtonType)
        End Sub

        ''' <summary>
        ''' Detaches the shared click handler, disables the button and clears the caller's field.
        ''' The element is not taken out of ChildElements here; the next layout clears that
        ''' collection and adds only non-Nothing fields.
        ''' </summary>
        Private Sub DestroySpinButtonElement(ByRef spinButton As SpinScrollButtonUIElement)
            If spinButton Is Nothing Then
                Return
            End If

            RemoveHandler spinButton.ElementClick, Me.ElementClickHandler
            spinButton.Enabled = False
            spinButton = Nothing
        End Sub

        ''' <summary>
        ''' Supplies system control colours for back and fore colour only when each is both
        ''' requested and still unset, then clears that flag so the caller knows the value is
        ''' resolved.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedPropFlags As Infragistics.Win.AppearancePropFlags)
            ' Remove any flags that have already been resolved
            '
            ' BackColor
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso _
                (requestedPropFlags And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Control
                requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
            End If

            ' ForeColor
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) AndAlso _
                (requestedPropFlags And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.ControlText
                requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        ''' <summary>
        ''' Children are rebuilt from scratch on every layout. Buttons are placed in pairs from the
        ''' outer edges inward: first/last outermost, then page, then item, and whatever is left of
        ''' rect in the middle goes to the contained element. Example: vertical, inner height 41,
        ''' item pair only, no contained element: itemExtent is 41 \ 2 = 20, Inc takes the top 20
        ''' rows, Dec the bottom 20, and a 1-pixel band stays unused.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()

            Dim rect As Rectangle = Me.RectInsideBorders

            ' A collapsed element gets no children at all, not even the contained element.
            If rect.Width <= 0 OrElse rect.Height <= 0 Then
                Return
            End If

            Dim includeIncDec As Boolean = (Me.SpinButtonTypes And SpinButtonTypes.NextOrPreviousItem) <> 0
            Dim includeIncDecPage As Boolean = (Me.SpinButtonTypes And SpinButtonTypes.NextOrPreviousPage) <> 0
            Dim includeMaxMin As Boolean = (Me.SpinButtonTypes And SpinButtonTypes.FirstOrLast) <> 0
            Dim buttonCount As Integer = 0

            If includeIncDec Then buttonCount += 2
            If includeIncDecPage Then buttonCount += 2
            If includeMaxMin Then buttonCount += 2

            ' If there are no spin buttons and no contained element then the remaining area
            ' should be left empty.
            Dim containedElement As UIElement = Me.ContainedElement
            ' With neither buttons nor a contained element there is nothing to place.
            If buttonCount = 0 AndAlso containedElement Is Nothing Then
                Return
            End If

            Dim vertical As Boolean = Me.orientationValue = Orientation.Vertical
            Dim totalExtent As Integer = IIf(vertical, rect.Height, rect.Width)
            Dim containedElementExtent As Integer = 0

            ' if there is a contained element, ask it what space it needs.
            If Not containedElement Is Nothing Then
                ' The contained element's extent is measured along the strip's axis and is taken
                ' out before the buttons share the rest.
                containedElementExtent = Me.GetContainedElementExtent(buttonCount, totalExtent)
            End If

            If buttonCount > 0 Then
                Dim availableExtent As Integer = totalExtent - containedElementExtent
                ' Integer division, so every button gets the same extent and any remainder stays
                ' in the middle area.
                Dim itemExtent As Integer = availableExtent \ buttonCount
                Dim extraExtent As Integer = 0
                Dim buttonSize As Size = IIf(vertical, New Size(rect.Width, itemExtent), New Size(itemExtent, rect.Height))

                ' near is False for the decrement-side button in a vertical strip, so it sits at
                ' the bottom, and True in a horizontal strip, so it sits at the left; the
                ' increment-side button takes the opposite end.
                If includeMaxMin Then
                    ' AddButton may decrement the extraExtent, so we need to pass it by ref
                    Me.AddButton(buttonMin, vertical, Not (vertical), rect, buttonSize, extraExtent)
                    Me.AddButton(buttonMax, vertical, vertical, rect, buttonSize, extraExtent)
                End If

                If includeIncDecPage Then
                    Me.AddButton(buttonPageDec, vertical, Not (vertical), rect, buttonSize, extraExtent)
                    Me.AddButton(buttonPageInc, vertical, vertical, rect, buttonSize, extraExtent)
                End If

                If includeIncDec Then
                    Me.AddButton(buttonDec, vertical, Not (vertical), rect, buttonSize, extraExtent)
                    Me.AddButton(buttonInc, vertical, vertical, rect, buttonSize, extraExtent)
                End If
            End If

            ' Now position the contained element
            If rect.Width > 0 AndAlso rect.Height > 0 AndAlso (Not containedElement Is Nothing) Then
                ' rect has been shrunk ByRef by every AddButton call, so the contained element
                ' receives only the area between the button pairs.
                containedElement.Rect = rect
                Me.ChildElements.Add(containedElement)
            End If
        End Sub

        ''' <summary>
        ''' Cuts one button of the given size from the near end (top or left) or the far end (bottom
        ''' or right) of workRect and shrinks workRect ByRef so the next call works on what is left.
        ''' A positive extraExtent gives this button one extra pixel along the axis and is
        ''' decremented, spreading a surplus one pixel per button. Example: horizontal, workRect X 0
        ''' width 60, button width 15, near False: the button gets X 45 and workRect keeps X 0 with
        ''' width 45.
        ''' </summary>
        Private Sub AddButton( _
            ByVal element As SpinScrollButtonUIElement, _
            ByVal vertical As Boolean, _
            ByVal near As Boolean, _
            ByRef workRect As Rectangle, _
            ByVal size As Size, _
            ByRef extraExtent As Integer _
            )
            ' A pair that was not created passes Nothing; workRect is then left untouched.
            If element Is Nothing Then
                Return
            End If

            Dim buttonRect As Rectangle

            If vertical Then

                If extraExtent > 0 Then
                    ' size is a ByVal structure copy, so the extra pixel applies to this button
                    ' only.
                    size.Height += 1
                    extraExtent -= 1
                End If

                If near Then
                    buttonRect = New Rectangle(workRect.Left, workRect.Top, size.Width, size.Height)

                    workRect.Y += size.Height
                    workRect.Height -= size.Height
                Else
                    ' Far placement anchors at the bottom edge and only shortens workRect; its Y
                    ' stays put.
                    buttonRect = New Rectangle(workRect.Left, workRect.Bottom - size.Height, size.Width, size.Height)

                    workRect.Height -= size.Height
                End If
            Else

                If extraExtent > 0 Then
                    size.Width += 1
                    extraExtent -= 1
                End If

                If near Then
                    buttonRect = New Rectangle(workRect.Left, workRect.Top, size.Width, size.Height)

                    workRect.X += size.Width
                    workRect.Width -= size.Width
                Else
                    buttonRect = New Rectangle(workRect.Right - size.Width, workRect.Top, size.Width, size.Height)

                    workRect.Width -= size.Width
                End If
            End If

            ' Enabled is refreshed through the two-argument CanSpin on every layout, before the
            ' button is added.
            element.Enabled = Me.CanSpin(element.Direction, element.SpinButtonType)

            element.Rect = buttonRect
            Me.ChildElements.Add(element)
        End Sub

        ''' <summary>
        ''' Built once and cached so AddHandler and RemoveHandler use the same delegate instance for
        ''' every button.
        ''' </summary>
        Private ReadOnly Property ElementClickHandler() As UIElementEventHandler
            Get
                If Me.elementClickDelegate Is Nothing Then
                    Me.elementClickDelegate = New UIElementEventHandler(AddressOf Me.OnElementClick)
                End If

                Return Me.elementClickDelegate
            End Get
        End Property

        ''' <summary>
        ''' Only item-pair clicks go through the one-argument SpinButtonClick, which a derived class
        ''' may override on its own; page and first/last clicks go to the two-argument form. After
        ''' the click every existing button's Enabled state is recomputed so all buttons reflect
        ''' whatever the click changed.
        ''' </summary>
        Private Sub OnElementClick(ByVal sender As Object, ByVal e As UIElementEventArgs)
            Dim element As SpinScrollButtonUIElement = TryCast(e.Element, SpinScrollButtonUIElement)

            If element Is Nothing Then
                Return
            End If

            If element.SpinButtonType = SpinButtonTypes.NextOrPreviousItem Then
                Me.SpinButtonClick(element.Direction)
            Else
                Me.SpinButtonClick(element.Direction, element.SpinButtonType)
            End If

            ' The item pair is re-evaluated through the one-argument CanSpin, the other pairs
            ' through the two-argument form.
            If Not buttonDec Is Nothing Then
                buttonDec.Enabled = Me.CanSpin(buttonDec.Direction)
            End If

            If Not buttonInc Is Nothing Then
                buttonInc.Enabled = Me.CanSpin(buttonInc.Direction)
            End If

            If Not buttonMax Is Nothing Then
                buttonMax.Enabled = Me.CanSpin(buttonMax.Direction, buttonMax.SpinButtonType)
            End If

            If Not buttonMin Is Nothing Then
                buttonMin.Enabled = Me.CanSpin(buttonMin.Direction, buttonMin.SpinButtonType)
            End If

            If Not buttonPageDec Is Nothing Then
                buttonPageDec.Enabled = Me.CanSpin(buttonPageDec.Direction, buttonPageDec.SpinButtonType)
            End If

            If Not buttonPageInc Is Nothing Then
                buttonPageInc.Enabled = Me.CanSpin(buttonPageInc.Direction, buttonPageInc.SpinButtonType)
            End If
        End Sub

        ''' <summary>
        ''' The one-argument overloads forward to the two-argument ones as NextOrPreviousItem, so a
        ''' derived class may override at either level.
        ''' </summary>
        Protected Overridable Sub SpinButtonClick(ByVal direction As ScrollButton)
            Me.SpinButtonClick(direction, SpinButtonTypes.NextOrPreviousItem)
        End Sub

        Protected Overridable Function CanSpin(ByVal direction As ScrollButton) As Boolean
            Return Me.CanSpin(direction, SpinButtonTypes.NextOrPreviousItem)
        End Function

        Protected Overridable Sub SpinButtonClick(ByVal direction As ScrollButton, ByVal buttonType As SpinButtonTypes)
            ' By default derived classes will not implement this method. If they want support
            ' for the SpinButtonTypes they need to implement this method.
        End Sub

        Protected Overridable Function CanSpin(ByVal direction As ScrollButton, ByVal buttonType As SpinButtonTypes) As Boolean
            ' By default, we will return true to indicate that we can spin.
            Return True
        End Function

        ''' <summary>
        ''' Lets code elsewhere in the assembly read the protected, overridable ButtonStyle.
        ''' </summary>
        Friend ReadOnly Property InternalButtonStyle() As UIElementButtonStyle
            Get
                Return Me.ButtonStyle
            End Get
        End Property


        Protected Overridable ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Return UIElementButtonStyle.Button
            End Get
        End Property

        ''' <summary>
        ''' The themed and unthemed entry points share DrawSpinButton; True selects the themed image
        ''' cells and a themed scroll-thumb background.
        ''' </summary>
        Protected Friend Overridable Function DrawThemedSpinButton(ByRef drawParams As UIElementDrawParams) As Boolean
            Return Me.DrawSpinButton(drawParams, True)
        End Function

        Protected Friend Overridable Function DrawSpinButtonForeground(ByRef drawParams As UIElementDrawParams) As Boolean
            Return Me.DrawSpinButton(drawParams, False)
        End Function

        ''' <summary>
        ''' Returns False when the element is not a spin scroll button, when the 11-pixel arrow cell
        ''' would not fit inside the button, or when the themed background cannot be drawn; in each
        ''' False case nothing from the image strip is drawn. Otherwise it picks a cell by button
        ''' type, remaps its colours, centres it in the button, shifts it by the state offset and
        ''' draws it rotated to match the direction.
        ''' </summary>
        Private Function DrawSpinButton(ByRef drawParams As UIElementDrawParams, ByVal themed As Boolean) As Boolean
            Dim spinButtonElem As SpinScrollButtonUIElement = TryCast(drawParams.Element, SpinScrollButtonUIElement)

            If spinButtonElem Is Nothing Then
                Return False
            End If

            ' Use the DrawCache method GetButtonImageOffset
            '
            Dim point2 As Size = DrawCache.GetButtonImageOffset(spinButtonElem.ButtonState, Me.ButtonStyle, spinButtonElem.ButtonType)
            ' An empty offset skips the shift applied after centring.
            Dim imageOffset As New Point(point2.Width, point2.Height)

            ' get the image
            '
            Dim src As New Rectangle
            Dim bttnType As SpinButtonTypes = spinButtonElem.SpinButtonType
            ' The strip holds 11-by-11 cells side by side: item at X 0, page at X 11, first/last
            ' at X 22. The themed set repeats them 33 pixels (three cells) further right, so a
            ' themed page arrow comes from X 44.
            Select Case bttnType
                Case SpinButtonTypes.FirstOrLast
                    src = New Rectangle(22, 0, 11, 11)
                Case SpinButtonTypes.NextOrPreviousItem
                    src = New Rectangle(0, 0, 11, 11)
                Case SpinButtonTypes.NextOrPreviousPage
                    src = New Rectangle(11, 0, 11, 11)
            End Select

            If themed Then
                ' Offset into the themed images
                src.X += 33
            End If

            ' figure out what angle to rotate the symbol
            '
            Dim angle As Single = 0
            ' Left keeps angle 0 and draws the cell unrotated; Right turns it 180, Up 90 and Down
            ' 270 degrees about the arrow's centre.
            Select Case spinButtonElem.Direction
                Case ScrollButton.Right            ' Right
                    angle = 180
                Case ScrollButton.Up        ' Up
                    angle = 90
                Case ScrollButton.Down      ' Down
                    angle = 270
            End Select

            ' create an ImageAttributes object so we can do some
            ' color remapping
            '
            Dim remapAttributes As New System.Drawing.Imaging.ImageAttributes()

            ' Three remaps: magenta becomes transparent, and both black and lime become
            ' ControlText when the button is enabled or GrayText when it is disabled.
            Dim defaultPurpleToTransparentMap As New ColorMap()
            defaultPurpleToTransparentMap.OldColor = Color.Magenta
            defaultPurpleToTransparentMap.NewColor = Color.Transparent

            Dim blackToEnabledMap As New ColorMap()
            blackToEnabledMap.OldColor = Color.Black
            blackToEnabledMap.NewColor = IIf(spinButtonElem.Enabled, SystemColors.ControlText, SystemColors.GrayText)

            ' limeToDisabledMap is used for scroll bar arrows
            Dim limeToDisabledMap As ColorMap = New ColorMap()
            limeToDisabledMap.OldColor = Color.Lime
            limeToDisabledMap.NewColor = blackToEnabledMap.NewColor


            remapAttributes.SetRemapTable(New ColorMap() {blackToEnabledMap, defaultPurpleToTransparentMap, limeToDisabledMap})

            Dim rectClip As Rectangle = spinButtonElem.Rect

            ' get the sz of the "up arrow" within the image
            '
            Dim rectSrc As Rectangle = src
            ' Since we are dealing with a square arrow (circle actually), we
            ' want to make sure that the width and height of the original image
            ' fit into the rect or else we don't paint the image at all.
            '
            If rectSrc.Width > rectClip.Height Then
                remapAttributes.Dispose()
                Return False
            End If
            ' The early returns dispose the attributes themselves because they leave before the
            ' Try block that would otherwise do it.
            If rectSrc.Width > rectClip.Width Then
                remapAttributes.Dispose()
                Return False
            End If

            ' Before we draw the spin button, draw the theme if appropriate.
            '
            If themed Then
                ' Left and Right arrows get a horizontal thumb, Up and Down a vertical one.
                Dim thumbOrientation As Orientation = IIf((spinButtonElem.Direction = ScrollButton.Left OrElse spinButtonElem.Direction = ScrollButton.Right), Orientation.Horizontal, Orientation.Vertical)
                ' Optimization - use invalidRect vs ClipRect for TestValid
                ' 
                If Not XPThemes.ScrollBar.DrawScrollThumb(thumbOrientation, drawParams, spinButtonElem.Rect, drawParams.InvalidRect, spinButtonElem.ButtonState, False) Then
                    remapAttributes.Dispose()
                    Return False
                End If
            End If

            ' position the dest rect in the center of the clipping rect
            DrawUtility.AdjustHAlign(HAlign.Center, rectSrc, rectClip)
            DrawUtility.AdjustVAlign(VAlign.Middle, rectSrc, rectClip)

            ' adjust by state offsets
            If Not imageOffset.IsEmpty Then
                rectSrc.Offset(imageOffset)
            End If

            Dim rotate As Boolean = angle <> 0

            ' For a 180-degree turn the pivot is the exact fractional centre, which maps the cell
            ' onto itself; the other angles use the integer centre. Example: an 11-by-11 cell at
            ' (20, 10) pivots at (25.5, 15.5) for 180 and at (25, 15) otherwise.
            Dim RotatPt As PointF
            If angle = 180 Then
                RotatPt = New PointF(rectSrc.Left + rectSrc.Width / 2.0F, rectSrc.Top + rectSrc.Height / 2.0F)
            Else
                RotatPt = New PointF(rectSrc.Left + rectSrc.Width \ 2, rectSrc.Top + rectSrc.Height \ 2)
            End If
            ' The prior transform is restored and both matrices and the attributes disposed in
            ' Finally, so an exception while drawing does not leave the Graphics rotated.
            Dim priorMatrix As System.Drawing.Drawing2D.Matrix = Nothing
            Dim newMatrix As System.Drawing.Drawing2D.Matrix = Nothing
            Try
                If rotate Then
                    priorMatrix = drawParams.Graphics.Transform
                    newMatrix = New System.Drawing.Drawing2D.Matrix()
                    newMatrix.RotateAt(angle, RotatPt)

                    drawParams.Graphics.Transform = newMatrix
                End If
                drawParams.DrawImageResource("Infragistics.Win.Tabs.ButtonsImages.bmp", GetType(SpinButtonUIElement), src, rectSrc, remapAttributes)

            Finally
                If Not priorMatrix Is Nothing Then
                    drawParams.Graphics.Transform = priorMatrix
                End If
                If Not priorMatrix Is Nothing Then
                    priorMatrix.Dispose()
                End If
                If Not newMatrix Is Nothing Then
                    newMatrix.Dispose()
                End If

                If Not remapAttributes Is Nothing Then
                    remapAttributes.Dispose()
                End If
            End Try


            Return True
        End Function

#End Region ' Spin Scroll Buttons

#Region " Contained Element "

        ''' <summary>
        ''' Nothing by default, so the base strip holds only buttons; a derived class that returns
        ''' an element also decides its axis length through GetContainedElementExtent.
        ''' </summary>
        Protected Overridable ReadOnly Property ContainedElement() As UIElement
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' With the default 0 the buttons share the whole axis and the contained element gets only
        ''' the division remainder. Example: total 40, two buttons, extent 0: each button is 20
        ''' long, the middle is 0 high and the contained element is not added.
        ''' </summary>
        Protected Overridable Function GetContainedElementExtent(ByVal buttonCount As Integer, ByVal totalExtent As Integer) As Integer
            ' By default, we will just return 0 width or height if th contained element.
            ' Derived classes can override this function where they shoud return the
            ' extent (height or width based on the spin button's orientation) of the 
            ' contained element.
            Return 0
        End Function

#End Region ' Contained Element

    End Class

End Namespace

#End Region ' SpinButtonUIElement Base Class

#Region " CalendarCombo.SpinButtonUIElement Class "
#If INFRAGISTICS_SCHEDULE Then
Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    ''' <summary>
    ''' Vertical, item-only spin strip that routes spins to the owning calendar combo control and
    ''' blocks them while the hosting embeddable element reports read-only or disabled.
    ''' </summary>
    Public Class SpinButtonUIElement
        Inherits Infragistics.Win.SpinButtonUIElement

#Region " Private Variables "

        ''' <summary>
        ''' Nothing when the hosting control is not a calendar combo; the overrides below check for
        ''' that.
        ''' </summary>
        Private comboControl As UltraCalendarCombo

#End Region ' Private Variables

#Region " Constructor "

        ''' <summary>
        ''' Initializes a new <see cref="CalendarCombo.SpinButtonUIElement"/>
        ''' </summary>
        ''' <param name="parent">The parent <see cref="UIElement"/> for the scroll button.</param>
        ''' <param name="autoRepeatDelay">The repeat delay of the calendar combo from the Win32 SystemParameterInfo call.</param>
        ''' <param name="initialDelay">The initial delay of the calendar combo from the Win32 SystemParameterInfo call.</param>
        Public Sub New(ByVal parent As UIElement, ByVal autoRepeatDelay As Integer, ByVal initialDelay As Integer)

            ' Call the base class constructor passing in the orientation and parent. For calendar combo,
            ' this is always going to be Vertical.
            MyBase.New(System.Windows.Forms.Orientation.Vertical, parent, autoRepeatDelay, initialDelay)

            Me.comboControl = TryCast(Me.Control, UltraCalendarCombo)
        End Sub

#End Region ' Constructor

#Region " Base class overrides "

        ''' <summary>
        ''' Does nothing when no combo control was found (asserting in debug builds) or when the
        ''' parent embeddable element's owner reports read-only or disabled for its context;
        ''' otherwise the combo spins in the given direction. A parent that is not an embeddable
        ''' element skips the read-only and disabled check.
        ''' </summary>
        Protected Overrides Sub SpinButtonClick(ByVal direction As System.Windows.Forms.ScrollButton)
            ' Validate arguments
            '
            If Me.comboControl Is Nothing Then
                ' only the calendarCombo can be owned by this class.
                Debug.Assert(False)
                Return
            End If
            ' Return indicating no action taken if calendar combo is disabled
            ' or in a readonly state.
            Dim parentElement As EmbeddableUIElementBase = TryCast(Me.Parent, EmbeddableUIElementBase)
            If parentElement IsNot Nothing Then
                If parentElement.Owner.IsReadOnly(parentElement.OwnerContext) OrElse Not parentElement.Owner.IsEnabled(parentElement.OwnerContext) Then
                    Return
                End If
            End If

            ' Spin the calendar combo
            '
            Me.comboControl.Spin(direction)
        End Sub

        ''' <summary>
        ''' Same read-only and disabled gate as SpinButtonClick, then the combo decides; without a
        ''' combo it falls back to the base, which answers True. In the base class this overload is
        ''' reached from the click handler for the item pair, while creation and layout call the
        ''' two-argument form.
        ''' </summary>
        Protected Overrides Function CanSpin(ByVal direction As System.Windows.Forms.ScrollButton) As Boolean
            ' Return indicating no action is available if calendar combo is disabled
            ' or in a readonly state.
            Dim parentElement As EmbeddableUIElementBase = TryCast(Me.Parent, EmbeddableUIElementBase)
            If parentElement IsNot Nothing Then
                If parentElement.Owner.IsReadOnly(parentElement.OwnerContext) OrElse Not parentElement.Owner.IsEnabled(parentElement.OwnerContext) Then
                    Return False
                End If
            End If

            ' Check with the calendar combo to see if the control can spin
            '
            If Me.comboControl Is Nothing Then
                Return MyBase.CanSpin(direction)
            End If
            Return Me.comboControl.CanSpin(direction)
        End Function

        ''' <summary>
        ''' Uses the button style of the nearest CalendarComboEditorUIElement ancestor's owner,
        ''' treating an unset (Default) owner style as Button; with no such ancestor it returns
        ''' Default.
        ''' </summary>
        Protected Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
            Get
                Dim uideElem As CalendarComboEditorUIElement = TryCast(Me.GetAncestor(GetType(CalendarComboEditorUIElement)), CalendarComboEditorUIElement)
                If uideElem Is Nothing Then
                    Return UIElementButtonStyle.Default
                End If

                Dim ownerButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
                uideElem.Owner.GetButtonStyle(uideElem.OwnerContext, ownerButtonStyle)
                If ownerButtonStyle = UIElementButtonStyle.Default Then
                    Return UIElementButtonStyle.Button
                Else
                    Return ownerButtonStyle
                End If
            End Get
        End Property

        ''' <summary>
        ''' Resolves the appearance for the <see cref="CalendarCombo.SpinButtonUIElement"/>
        ''' </summary>
        ''' <param name="appearance">The appearance structure to resolve.</param>
        ''' <param name="requestedProps">The property flags for the appearance properties that are requested.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' Get the parent calendar combo editor so we can retrieve the button 
            ' specific appearance information.
            Dim uideElem As CalendarComboEditorUIElement = TryCast(Me.GetAncestor(GetType(CalendarComboEditorUIElement)), CalendarComboEditorUIElement)
            ' Order matters: the owner's button-area appearance (hot-tracked when the editor
            ' element is) fills what it can first, this method then supplies back and fore
            ' colours, and the base call comes last, where it skips values already set.
            If uideElem Is Nothing Then
                ' The element is not attached to the calendar combo editor, just use
                ' the default resolution logic.
                '
                MyBase.InitAppearance(appearance, requestedProps)
                Return
            End If

            ' The button style is specified so first grab the embeddable owners appearance.
            '
            uideElem.Owner.ResolveAppearance(uideElem.OwnerContext, appearance, requestedProps, _
                EmbeddableEditorArea.Button, uideElem.IsHotTracking)

            ' Use the default properties for the backcolor and forecolor if they have not
            ' been set yet.
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                ' Disabled or read-only editors get ControlDark as the fore colour instead of
                ' ControlText.
                Dim isDisabled As Boolean = Not uideElem.Owner.IsEnabled(uideElem.OwnerContext)
                Dim isReadOnly As Boolean = uideElem.Owner.IsReadOnly(uideElem.OwnerContext)

                If isDisabled OrElse isReadOnly Then
                    appearance.ForeColor = SystemColors.ControlDark
                Else
                    appearance.ForeColor = SystemColors.ControlText
                End If
                requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
            End If

            ' Call the base class to cover the properties that are also fetched from
            ' the button appearance
            '
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Behaves specially only when the direct parent is a CalendarComboEditorUIElement. The
        ''' mouse-down event is raised first, flagged for the left button, even when the owner is
        ''' disabled. For a left click on an enabled owner, edit mode is entered if the owner allows
        ''' entering on click; if the editor is still not in edit mode, the raised event's result is
        ''' returned and the base handling is skipped.
        ''' </summary>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean
            Dim calendarElem As CalendarComboEditorUIElement = TryCast(Me.Parent, CalendarComboEditorUIElement)
            If calendarElem Is Nothing Then
                ' only the calendarCombo can be owned by this class.
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            Dim doEvents As Boolean = calendarElem.RaiseMouseDownEvent(calendarElem, e, CType(e.Button, Integer) = CType(Windows.Forms.MouseButtons.Left, Integer))

            If Not calendarElem.Owner.IsEnabled(calendarElem.OwnerContext) Then
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            If CType(e.Button, Integer) = CType(Windows.Forms.MouseButtons.Left, Integer) Then
                If Not calendarElem.Editor.IsInEditMode AndAlso _
                    calendarElem.Owner.EnterEditModeOnClick(calendarElem.OwnerContext) Then
                    calendarElem.Editor.EnterEditMode(calendarElem)
                End If

                If Not calendarElem.Editor.IsInEditMode Then
                    Return doEvents
                End If
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

#End Region ' Base class overrides

    End Class

End Namespace

#End If
#End Region ' CalendarCombo.SpinButtonUIElement Class
