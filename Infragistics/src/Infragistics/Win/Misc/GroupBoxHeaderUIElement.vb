' Draws and handles the header strip of a group box control: the header element lays out a caption
' element and, when the group box has one, an expansion indicator button, and it paints borders, a
' corner-trimmed region and a gradient according to the group box's ViewStyle. Layout runs in a
' fixed order: padding is taken off the work area, the indicator claims its slice and shrinks the
' work area by reference, the caption is sized and placed in what remains, and both are then
' centered across the header's thickness. A click is tracked through one flag kept on the header:
' a left mouse down on either element sets it, and a mouse up on either element checks it, clears
' it and may call DoHeaderClickAction to toggle Expanded. The indicator resolves its button style,
' theme, focus rectangle and back color from the owning expandable group box, and falls back to
' base behavior when the control is not one.
Imports System.Drawing
Imports Infragistics.Win.Misc

Namespace Infragistics.Win.Misc

#Region "GroupBoxExpansionIndicatorUIElement Class"
    ''' <summary>
    ''' A specialized ButtonUIElement used for the expansion indicator for an ultraExpandableGroupBox control.
    ''' </summary>
    Public Class GroupBoxExpansionIndicatorUIElement
        Inherits ButtonUIElementBase

        ' An ImageUIElement used to draw the expansion indicator image on the element.
        ' The image may be null.
        Private imageElement As ImageUIElement = Nothing

        ''' <summary>
        ''' The header creates this element with itself as parent in ExpansionElem, and HeaderElem
        ''' relies on that to reach the header's shared mouse-down flag.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)

        End Sub

#Region "ButtonStyle Override"

        ''' <summary>
        ''' Decision table: a built-in image under VisualStudio2005 gives PopupSoft while the cursor
        ''' is over the element and Borderless otherwise; a built-in image under any other style
        ''' uses the base style; a custom image or no expandable group box gives Borderless.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle

            Get
                ' Nothing is cached, so each query re-reads the group box and the live cursor
                ' position, which lets the VisualStudio2005 border appear and disappear as the
                ' mouse moves.
                Dim groupBox As UltraExpandableGroupBox = Me.ExpandableGroupBox

                If groupBox IsNot Nothing AndAlso _
                   Not groupBox.ExpansionIndicatorImageIsCustom Then

                    If groupBox.ViewStyle = GroupBoxViewStyle.VisualStudio2005 Then
                        ' In MS2005, we will only draw a border when the mouse 
                        ' is over the indicator.
                        If Me.IsMouseOver Then
                            Return UIElementButtonStyle.PopupSoft
                        Else
                            Return UIElementButtonStyle.Borderless
                        End If
                    Else
                        Return MyBase.ButtonStyle
                    End If
                Else
                    ' The Expand/Collapse is just a glyph and whenever the
                    ' image itself changes within the button, we don't want
                    ' any other images behind it.
                    Return UIElementButtonStyle.Borderless
                End If
            End Get
        End Property

#End Region 'ButtonStyle Override

#Region "Region Override"

        ''' <summary>
        ''' Widens the hit and paint region beyond Rect by the border gap along the header's length
        ''' only, e.g. with a gap of 2, a horizontal header and Rect X=10 width 16, the region spans
        ''' X 8 to 28 at the same height.
        ''' </summary>
        Public Overrides ReadOnly Property Region() As Region

            Get
                Dim groupBox As UltraExpandableGroupBox = Me.ExpandableGroupBox

                ' An element hosted by a control that is not an expandable group box keeps the
                ' plain base region.
                If groupBox Is Nothing Then Return MyBase.Region

                Dim r As Rectangle = Me.Rect
                If groupBox.HeaderIsHorizontal Then
                    r.Inflate(GroupBoxUtil.GapBetweenBorderAndExpansionIndicator, 0)
                Else
                    r.Inflate(0, GroupBoxUtil.GapBetweenBorderAndExpansionIndicator)
                End If

                ' A new Region object is built on every call from the inflated copy; Me.Rect
                ' itself is not changed.
                Return New Region(r)
            End Get
        End Property

#End Region 'Region Override

#Region "DrawFocus Override"

        ''' <summary>
        ''' Allows the focus rect to be drawn offset to provide some spacing.
        ''' </summary>
        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)

            ' Office2003 and VisualStudio2005 defer to the base focus drawing; any other style, or
            ' no expandable group box, draws its own rectangle inset 3 pixels per side, so a 16x16
            ' inner area gets a 10x10 focus rectangle starting 3 pixels in.
            Dim group As UltraExpandableGroupBox = Me.ExpandableGroupBox

            If group IsNot Nothing Then
                Select Case group.ViewStyle
                    Case GroupBoxViewStyle.Office2003, GroupBoxViewStyle.VisualStudio2005

                        MyBase.DrawFocus(drawParams)
                        Return
                End Select
            End If

            ' Everybody else gets the same treatment, because the indicator
            ' has no 3-D border there. Therefore, we are drawing the focus
            ' rect ourselves.
            drawParams.DrawFocusRectangle(Rectangle.Inflate(Me.RectInsideBorders, -3, -3))

        End Sub

        ''' <summary>
        ''' True only when the host is an expandable group box with ShowFocus set; any other host
        ''' yields False.
        ''' </summary>
        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                Dim groupBox As UltraExpandableGroupBox = Me.ExpandableGroupBox

                Return Not groupBox Is Nothing AndAlso groupBox.ShowFocus
            End Get
        End Property

#End Region 'DrawFocus Override

#Region "DrawTheme Override"

        ''' <summary>
        ''' Return values by case: no group box True, custom image False, XP and Office2000 whatever
        ''' the base themed drawing returns, Office2003 the result of the explorer button drawing,
        ''' VisualStudio2005 False, any other style True.
        ''' </summary>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean

            Dim group As UltraExpandableGroupBox = Me.ExpandableGroupBox
            If group Is Nothing Then Return True 'Don't want to pass if there's no group

            If group.ExpansionIndicatorImageIsCustom Then
                Return False
            End If

            Select Case group.ViewStyle
                Case GroupBoxViewStyle.XP, GroupBoxViewStyle.Office2000
                    Return MyBase.DrawTheme(drawParams)
                Case GroupBoxViewStyle.Office2003

                    Dim buttonType As ThemedExplorer.ExplorerButtonType

                    ' The glyph shows the action a click would take: an expanded box draws the
                    ' collapse button, a collapsed one the expand button.
                    If group.Expanded Then
                        buttonType = ThemedExplorer.ExplorerButtonType.NormalGroupCollapse
                    Else
                        buttonType = ThemedExplorer.ExplorerButtonType.NormalGroupExpand
                    End If

                    Dim state As ThemedExplorer.ExplorerButtonState

                    ' The hot look needs all three at once: cursor over the element, group box
                    ' enabled and HotTracking on; missing any one gives the normal state.
                    If Me.IsMouseOver AndAlso group.Enabled AndAlso group.HotTracking Then
                        state = ThemedExplorer.ExplorerButtonState.Hot
                    Else
                        state = ThemedExplorer.ExplorerButtonState.Normal
                    End If

                    ' The themed button is drawn over the whole element rectangle, limited to the
                    ' element's clip rectangle.
                    Return XPThemes.Explorer.DrawButton(buttonType, state, drawParams, Me.Rect, Me.ClipRect)

                Case GroupBoxViewStyle.VisualStudio2005
                    Return False
                Case Else
                    Return True
            End Select

        End Function

#End Region 'DrawTheme Override

#Region "InitAppearance Override"

        ''' <summary>
        ''' Besides the back color chain below, this clears two further flags from the request up
        ''' front so later resolution does not act on them.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            ' If the GroupBoxElement is NULL, than this element is being used outside of a Window Forms Group Box and 
            ' is actually being used to draw an expand down glyph by the hierarchy.

            If Me.ExpandableGroupBox Is Nothing Then Return

            requestedProps = requestedProps And Not CType(&H40L, AppearancePropFlags)
            requestedProps = requestedProps And Not CType(&H80L, AppearancePropFlags)

            ' Runs only when back color is both requested and not already set, so an explicit
            ' value wins. For Office2000 and XP the first non-empty of header appearance, control
            ' appearance and control BackColor is used, e.g. an empty header back color and a red
            ' Appearance back color yield red; every other style gets Transparent.
            If (0 <> (requestedProps And AppearancePropFlags.BackColor)) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                If Me.ExpandableGroupBox.ViewStyle = GroupBoxViewStyle.Office2000 OrElse Me.ExpandableGroupBox.ViewStyle = GroupBoxViewStyle.XP Then
                    appearance.BackColor = Me.ExpandableGroupBox.HeaderAppearance.BackColor
                    If appearance.BackColor.IsEmpty Then
                        appearance.BackColor = Me.ExpandableGroupBox.Appearance.BackColor
                        If appearance.BackColor.IsEmpty Then
                            appearance.BackColor = Me.ExpandableGroupBox.BackColor
                        End If
                    End If
                Else
                    appearance.BackColor = Color.Transparent
                End If
                ' make sure the prop is removed from the list so that we don't draw a background color over it
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

#End Region 'InitAppearance Override

#Region "IsMouseOver"

        ''' <summary>
        ''' Polls the global cursor position and converts it into the owning control's client
        ''' coordinates, the space Rect is in; with no owning control the answer is always False.
        ''' </summary>
        Private ReadOnly Property IsMouseOver() As Boolean
            Get
                Dim mousePosition As Point = System.Windows.Forms.Control.MousePosition

                Dim ctrl As System.Windows.Forms.Control = Me.Control

                If ctrl IsNot Nothing Then
                    Return Me.Rect.Contains(ctrl.PointToClient(mousePosition))
                End If

                Return False
            End Get
        End Property

#End Region 'IsMouseOver

#Region "OnMouseDown Override"

        ''' <summary>
        ''' Only the left button does anything here: it captures the mouse for this element, sets
        ''' the header's mouse-down flag and focuses the group box; other buttons pass straight to
        ''' the base.
        ''' </summary>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

            If System.Windows.Forms.MouseButtons.Left = e.Button Then
                captureMouseForElement = Me

                ' Mark the header as having received a mouse down.  It shouldn't perform its
                ' MouseUp behavior unless it also receives the MouseUp which is likely if the
                ' mouse up occurs within the expansion indicator
                ' Set the flag for the header since it performs the mouse up logic
                '
                Dim header As GroupBoxHeaderUIElement = Me.HeaderElem

                ' The flag lives on the header because the mouse up is handled by whichever
                ' element receives it, and the header's check must still see this press.
                If header IsNot Nothing Then
                    header.ReceivedMouseDown = True
                End If

                Dim eg As UltraExpandableGroupBox = Me.ExpandableGroupBox
                If eg IsNot Nothing Then
                    eg.Focus()
                End If
            End If

            ' The base handler always runs afterwards, and its result is what this method returns.
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

        End Function

#End Region 'OnMouseDown Override

#Region "OnMouseUp Override"

        ''' <summary>
        ''' Fires the header click action only when the header saw the press, the button is the left
        ''' one and the release point lies inside the chosen rectangle.
        ''' </summary>
        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean

            Dim headerElement As GroupBoxHeaderUIElement = Me.HeaderElem
            Dim groupBox As UltraExpandableGroupBox = Me.ExpandableGroupBox

            ' Without a header parent or an expandable group box only the base runs, and the flag
            ' is left as it is.
            If headerElement Is Nothing OrElse groupBox Is Nothing Then
                Return MyBase.OnMouseUp(e)
            End If

            ' We need to check whether the header received the previous 
            ' MouseDown. This is because the header's rect may encompass the 
            ' expansion indicator but the header's OnMouseUp wasn't called since 
            ' the presence of the indicator inside the header's rect causes the event
            ' to be routed to the indicator.

            Dim clientMouseLocation As New Point(e.X, e.Y)
            ' When the click action resolves to ToggleExpansion the whole header rectangle counts
            ' as a hit; otherwise only the indicator's own rectangle does, e.g. pressing on the
            ' indicator and releasing over the caption text then does not toggle.
            Dim inHeaderRect As Boolean = groupBox.HeaderClickActionResolved = GroupBoxHeaderClickAction.ToggleExpansion
            Dim rect As Rectangle = If(inHeaderRect, headerElement.Rect, Me.Rect)
            Dim fireAction As Boolean = headerElement.ReceivedMouseDown AndAlso rect.Contains(clientMouseLocation) AndAlso e.Button = System.Windows.Forms.MouseButtons.Left

            ' Cleared before acting, and whether or not the action fires, so a later mouse up with
            ' no new press cannot toggle again.
            headerElement.ReceivedMouseDown = False

            If fireAction Then
                headerElement.DoHeaderClickAction()
            End If

            Return MyBase.OnMouseUp(e)

        End Function

#End Region 'OnMouseUp Override

#Region "PositionChildElements Override"

        ''' <summary>
        ''' Rebuilds the child list on every layout with the single image element filling the area
        ''' inside the button borders; the image itself is set by the header's
        ''' ConfigureExpansionIndicator.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()

            Me.ChildElements.Clear()

            Me.ImageElem.Rect = Me.RectInsideButtonBorders

            Me.ChildElements.Add(Me.ImageElem)
        End Sub

#End Region 'PositionChildElements Override

#Region "Properties"

#Region "Non-Public"

        ''' <summary>
        ''' Nothing when the hosting control is not an expandable group box, which is why every
        ''' caller checks it before use.
        ''' </summary>
        Friend ReadOnly Property ExpandableGroupBox() As UltraExpandableGroupBox
            Get
                Return TryCast(Me.Control, UltraExpandableGroupBox)
            End Get
        End Property

        ''' <summary>
        ''' Nothing unless the parent is a header element, in which case the click flag cannot be
        ''' shared.
        ''' </summary>
        Friend ReadOnly Property HeaderElem() As GroupBoxHeaderUIElement
            Get
                Return TryCast(Me.Parent, GroupBoxHeaderUIElement)
            End Get
        End Property

        ''' <summary>
        ''' Created lazily and created again if the previous instance has been disposed, so callers
        ''' always get a live element to set the image on.
        ''' </summary>
        Friend ReadOnly Property ImageElem() As ImageUIElement
            Get
                If Me.imageElement Is Nothing OrElse Me.imageElement.Disposed Then
                    Me.imageElement = New ImageUIElement(Me, Nothing)
                End If

                Return Me.imageElement
            End Get
        End Property

#End Region 'Non-Public

#End Region 'Properties

    End Class

#End Region 'GroupBoxExpansionIndicatorUIElement Class

#Region "GroupBoxHeaderUIElement Class"

    ''' <summary>
    ''' The header strip of a group box: owns the caption element and the optional expansion
    ''' indicator, handles header clicks, and paints borders and back color by ViewStyle.
    ''' </summary>
    Public Class GroupBoxHeaderUIElement
        Inherits UIElement

        Private imageAndTextUIElementEx As ImageAndTextUIElementEx = Nothing
        ''' <summary>
        ''' Created on first demand by ExpansionElem and kept across layouts.
        ''' </summary>
        Private expansionIndicatorUIElement As GroupBoxExpansionIndicatorUIElement = Nothing
        ''' <summary>
        ''' Shared with the indicator through ReceivedMouseDown, so a press on either element can
        ''' complete as a click on either.
        ''' </summary>
        Private mouseDownReceived As Boolean = False 'Used to determine if a mouse down was received within the element's bounds.


        ' These two are used for caching the design mode.
        '
        Private cachedIsDesignMode As Boolean = False
        ''' <summary>
        ''' Once this is True, IsDesignMode returns the cached answer without asking the group box
        ''' again.
        ''' </summary>
        Private hasCheckedForDesignMode As Boolean = False

        Public Sub New(ByVal parent As UIElement)

            MyBase.New(parent)

        End Sub

        ''' <summary>
        ''' The header's border comes from the group box's resolved header border style; with no
        ''' group box there is no border.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me.GroupBox Is Nothing Then
                    Return UIElementBorderStyle.None
                Else
                    Return Me.GroupBox.HeaderBorderStyleResolved

                End If
            End Get

        End Property

        ''' <summary>
        ''' Reached through the parent element, which must be an UltraGroupBoxUIElement.
        ''' </summary>
        Public ReadOnly Property GroupBox() As UltraGroupBox

            Get
                Dim gbUIE As UltraGroupBoxUIElement = TryCast(Me.Parent, UltraGroupBoxUIElement)

                Return gbUIE.GroupBox

            End Get
        End Property

        ''' <summary>
        ''' Trims the header region only when the header spans the whole content area, sits inside
        ''' the border and the border is Rounded; in every other case the base region is used
        ''' unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property Region() As Region
            Get

                Dim gb As UltraGroupBox = Me.GroupBox

                If gb Is Nothing OrElse Not gb.HeaderSpansEntireContentArea OrElse _
                    Not gb.HeaderIsInsideBorder OrElse gb.BorderStyleResolved <> GroupBoxBorderStyle.Rounded Then
                    Return MyBase.Region
                Else
                    Dim topLeftCorner As Boolean = False
                    Dim topRightCorner As Boolean = False
                    Dim bottomLeftCorner As Boolean = False
                    Dim bottomRightCorner As Boolean = False

                    ' The trimmed corners are the two on the group box's outer edge that carries
                    ' the header, e.g. a top header trims top-left and top-right; the final branch
                    ' covers a left header.
                    If gb.HeaderIsOnTop Then
                        topLeftCorner = True
                        topRightCorner = True
                    ElseIf gb.HeaderIsOnRight Then
                        topRightCorner = True
                        bottomRightCorner = True
                    ElseIf gb.HeaderIsOnBottom Then
                        bottomRightCorner = True
                        bottomLeftCorner = True
                    Else
                        bottomLeftCorner = True
                        topLeftCorner = True
                    End If

                    Dim pp1 As Point
                    Dim pp2 As Point
                    Dim pp3 As Point
                    Dim ptArr(2) As Point
                    Using cornerRegion As New System.Drawing.Drawing2D.GraphicsPath()
                        ' Each corner cut is a right triangle with legs of 2 pixels for top
                        ' corners and 3 pixels for bottom ones, e.g. Rect (0,0,100,20) gives a
                        ' top-left cut of (2,0),(0,0),(0,2) and a top-right cut of
                        ' (98,0),(100,0),(100,2).
                        If topLeftCorner Then
                            pp1 = New Point(Me.Rect.X + 2, Me.Rect.Y)
                            pp2 = pp1
                            pp2.Offset(-2, 0)
                            pp3 = pp2
                            pp3.Offset(0, 2)

                            ptArr(0) = pp1
                            ptArr(1) = pp2
                            ptArr(2) = pp3
                            cornerRegion.AddPolygon(ptArr)
                        End If

                        If topRightCorner Then
                            pp1 = New Point(Me.Rect.Right - 2, Me.Rect.Y)
                            pp2 = pp1
                            pp2.Offset(2, 0)
                            pp3 = pp2
                            pp3.Offset(0, 2)

                            ptArr(0) = pp1
                            ptArr(1) = pp2
                            ptArr(2) = pp3
                            cornerRegion.AddPolygon(ptArr)
                        End If

                        If bottomLeftCorner Then
                            pp1 = New Point(Me.Rect.X + 3, Me.Rect.Bottom)
                            pp2 = pp1
                            pp2.Offset(-3, 0)
                            pp3 = pp2
                            pp3.Offset(0, -3)

                            ptArr(0) = pp1
                            ptArr(1) = pp2
                            ptArr(2) = pp3
                            cornerRegion.AddPolygon(ptArr)
                        End If

                        If bottomRightCorner Then
                            pp1 = New Point(Me.Rect.Right - 3, Me.Rect.Bottom)
                            pp2 = pp1
                            pp2.Offset(3, 0)
                            pp3 = pp2
                            pp3.Offset(0, -3)

                            ptArr(0) = pp1
                            ptArr(1) = pp2
                            ptArr(2) = pp3
                            cornerRegion.AddPolygon(ptArr)
                        End If

                        ' The base region has the triangles removed from it, so the header paint
                        ' stays off the rounded border's corners; the path is disposed by the
                        ' Using block while the region is handed back to the caller.
                        Dim headerRegion As Region = MyBase.Region

                        headerRegion.Exclude(cornerRegion)

                        Return headerRegion
                    End Using
                End If
            End Get
        End Property

        ''' <summary>
        ''' VisualStudio2005 uses a gradient blend; every other style, or no group box, uses the
        ''' base back color drawing.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            If Me.GroupBox IsNot Nothing AndAlso Me.GroupBox.ViewStyle = GroupBoxViewStyle.VisualStudio2005 Then

                Dim blend As New System.Drawing.Drawing2D.Blend()
                ' The factor rises only from 0 to 0.1 over the first half, reaches 0.35 at 60
                ' percent and 1.0 at 95 percent, so most of the color change happens between 60
                ' and 95 percent of the span.
                blend.Factors = New Single() {0.0F, 0.1F, 0.35F, 1.0F, 1.0F}
                blend.Positions = New Single() {0.0F, 0.5F, 0.6F, 0.95F, 1.0F}
                drawParams.DrawBackColor(drawParams.AppearanceData, Me.RectInsideBorders, drawParams.InvalidRect, Me.Enabled, blend)
            Else
                MyBase.DrawBackColor(drawParams)
            End If
        End Sub

        ''' <summary>
        ''' Overridden to allow for drawing a solid border for Office2003 and VS2005 style elements.
        ''' </summary>
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)

            ' Office2003 and VisualStudio2005 both take the solid border path; any other style
            ' uses the base 3-D borders.
            Dim office2003Style As Boolean = Me.GroupBox IsNot Nothing AndAlso (Me.GroupBox.ViewStyle = GroupBoxViewStyle.Office2003 OrElse Me.GroupBox.ViewStyle = GroupBoxViewStyle.VisualStudio2005)

            If office2003Style Then
                Me.DrawSolidBorders(drawParams)
            Else
                MyBase.DrawBorders(drawParams)
            End If
        End Sub

        ''' <summary>
        ''' Delegates the resolution of the header resolution to the GroupBox.
        ''' </summary>
        ''' <param name="appearance">An AppearanceData</param>
        ''' <param name="requestedProps">A flag value containing the properties to resolve.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Me.GroupBox.ResolveHeaderAppearance(appearance, requestedProps)
        End Sub

#Region "Mouse Up/Down/Enter/Leave"
        ''' <summary>
        ''' Mirrors the indicator's mouse down: a left press captures the mouse, sets the shared
        ''' flag and focuses the group box, which here may be any group box, not only an expandable
        ''' one.
        ''' </summary>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

            If System.Windows.Forms.MouseButtons.Left = e.Button Then
                captureMouseForElement = Me

                ' Track that the mouse went down within the header so that
                ' the click action only happens when it also comes up there.
                Me.ReceivedMouseDown = True

                Dim gb As UltraGroupBox = Me.GroupBox
                If gb IsNot Nothing Then gb.Focus()
            End If
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

        ''' <summary>
        ''' With hot tracking on, children are marked dirty so the indicator re-reads the cursor
        ''' position and redraws its hot or normal look.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter()
            Dim g As UltraExpandableGroupBox = TryCast(Me.GroupBox, UltraExpandableGroupBox)
            If Not g Is Nothing AndAlso g.HotTracking Then
                Me.DirtyChildElements(True)
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave()
            Dim g As UltraExpandableGroupBox = TryCast(Me.GroupBox, UltraExpandableGroupBox)
            If Not g Is Nothing AndAlso g.HotTracking Then
                Me.DirtyChildElements(True)
            End If
        End Sub

        ''' <summary>
        ''' Only an expandable group box whose click action resolves to ToggleExpansion toggles from
        ''' a header release; for other expandable boxes the flag is still cleared, and
        ''' non-expandable boxes go straight to the base.
        ''' </summary>
        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

            Dim eg As UltraExpandableGroupBox = TryCast(Me.GroupBox, UltraExpandableGroupBox)

            If Not eg Is Nothing Then

                Dim doAction As Boolean = False

                ' Only check for MouseUp in the header's rect if the mouse clicks are 
                ' configured to be handled as expando actions.
                Dim clientMouseLocation As New Point(e.X, e.Y)
                If eg.HeaderClickActionResolved = GroupBoxHeaderClickAction.ToggleExpansion AndAlso Me.ReceivedMouseDown AndAlso Me.Rect.Contains(clientMouseLocation) Then
                    doAction = e.Button = System.Windows.Forms.MouseButtons.Left
                End If

                Me.ReceivedMouseDown = False

                If doAction Then
                    Me.DoHeaderClickAction()
                End If
            End If

            Return MyBase.OnMouseUp(e)
        End Function

#End Region

        ''' <summary>
        ''' Layout order matters: padding first, then the indicator, which shrinks workRect by
        ''' reference, then the caption in what remains, then centering across the header's
        ''' thickness.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim gb As UltraGroupBox = Me.GroupBox
            If gb Is Nothing Then Return

            Dim workRect As Rectangle = Me.RectInsideBorders
            ' Padding is taken along the header's length, e.g. a horizontal header with inner
            ' width 200 and padding 5 yields X+5 and width 190.
            If gb.HeaderIsVertical Then
                workRect.Inflate(0, -gb.InsideHeaderCaptionPadding)
            Else
                workRect.Inflate(-gb.InsideHeaderCaptionPadding, 0)
            End If


            If gb.HasExpansionIndicator Then

                ConfigureExpansionIndicator(gb, workRect)
            End If

            ConfigureCaptionElement(gb, workRect)

            Dim insideRect As Rectangle

            ' Centering uses the full RectInsideBorders rather than workRect, so indicator and
            ' caption share one centerline across the header's thickness.
            If gb.HasExpansionIndicator Then
                insideRect = Me.ExpansionElem.Rect
                If gb.HeaderIsHorizontal Then
                    DrawUtility.AdjustVAlign(VAlign.Middle, insideRect, Me.RectInsideBorders)
                Else
                    DrawUtility.AdjustHAlign(HAlign.Center, insideRect, Me.RectInsideBorders)
                End If

                Me.ExpansionElem.Rect = insideRect
            End If

            insideRect = Me.CaptionElem.Rect
            If gb.HeaderIsHorizontal Then
                DrawUtility.AdjustVAlign(VAlign.Middle, insideRect, Me.RectInsideBorders)
            Else
                DrawUtility.AdjustHAlign(HAlign.Center, insideRect, Me.RectInsideBorders)
            End If
            Me.CaptionElem.Rect = insideRect

        End Sub

        ''' <summary>
        ''' Drawing is clipped to this element's own bounds.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipSelf() As Boolean
            Get
                Return True
            End Get
        End Property


#Region "Properties"

#Region "Non-Public"
        ''' <summary>
        ''' Reached from both mouse-up paths; Expanded flips only if GiveFocus reports success or
        ''' the control is in design mode, and a non-expandable group box is ignored.
        ''' </summary>
        Friend Sub DoHeaderClickAction()
            Dim g As UltraExpandableGroupBox = TryCast(Me.GroupBox, UltraExpandableGroupBox)
            If Not g Is Nothing Then
                If g.GiveFocus() OrElse Me.IsDesignMode Then g.Expanded = Not g.Expanded
            End If
        End Sub

        ''' <summary>
        ''' An ImageAndTextUIElementEx associated with this element.
        ''' </summary>
        Friend ReadOnly Property CaptionElem() As ImageAndTextUIElementEx
            Get
                ' Created once on first use and reused by every later layout.
                If Me.imageAndTextUIElementEx Is Nothing Then
                    Me.imageAndTextUIElementEx = New ImageAndTextUIElementEx(Me)
                End If

                Return Me.imageAndTextUIElementEx
            End Get
        End Property

        ''' <summary>
        ''' A GroupBoxExpansionIndicatorUIElement associated with this element
        ''' </summary>
        Friend ReadOnly Property ExpansionElem() As GroupBoxExpansionIndicatorUIElement

            Get
                ' Nothing whenever there is no group box or it shows no indicator, so callers must
                ' check before use.
                If Me.GroupBox Is Nothing OrElse Not Me.GroupBox.HasExpansionIndicator Then Return Nothing

                If Me.expansionIndicatorUIElement Is Nothing Then
                    Me.expansionIndicatorUIElement = New GroupBoxExpansionIndicatorUIElement(Me)
                End If

                Return Me.expansionIndicatorUIElement
            End Get
        End Property

        ''' <summary>
        ''' Set by a left press on the header or the indicator, and read and cleared by the mouse-up
        ''' handler of either.
        ''' </summary>
        Friend Property ReceivedMouseDown() As Boolean
            Get
                Return Me.mouseDownReceived
            End Get
            Set(ByVal value As Boolean)
                Me.mouseDownReceived = value
            End Set
        End Property

        ''' <summary>
        ''' The group box is asked at most once; with no group box the cached value, initially
        ''' False, is returned without being marked as checked, so a later call asks again.
        ''' </summary>
        Private ReadOnly Property IsDesignMode() As Boolean
            Get
                Dim gb As UltraGroupBox = Me.GroupBox
                If Me.hasCheckedForDesignMode OrElse gb Is Nothing Then
                    Return Me.cachedIsDesignMode
                End If

                Me.cachedIsDesignMode = gb.IsDesignMode
                Me.hasCheckedForDesignMode = True
                Return Me.cachedIsDesignMode
            End Get
        End Property

#End Region 'Non-Public

#End Region 'Properties

#Region "CaptionElement"

#Region "Non-Public"

        ''' <summary>
        ''' Sizes the caption from the image size, or empty when there is no image, and the parent's
        ''' precomputed CaptionSize, with no padding or borders.
        ''' </summary>
        Private Function CalculateSizeOfImageAndTextElement(ByVal image As Image, ByVal gb As UltraGroupBox, ByVal workRect As Rectangle) As Size

            Dim imageSize As Size = Size.Empty
            If Not image Is Nothing Then imageSize = image.Size

            Dim vertical As Boolean = gb.HeaderIsVertical
            Dim result As Size = ImageAndTextUIElement.CalculateImageAndTextSize(imageSize, CType(Me.Parent, UltraGroupBoxUIElement).CaptionSize, New Size(0, 0), New Size(0, 0), New Size(0, 0), vertical, UIElementBorderStyle.None, Border3DSide.All, ContentAlignment.MiddleLeft)

            ' if the text does not wrap then limit the size to the top region for vertical
            ' items or the left region for horizontal items
            If Not gb.WrapText Then
                If vertical Then
                    result.Height = Math.Min(workRect.Height, result.Height)
                Else
                    result.Width = Math.Min(workRect.Width, result.Width)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Must run after ConfigureExpansionIndicator, because workRect has by then lost the
        ''' indicator's slice; appearance is resolved through InitAppearance, which hands the work
        ''' to the group box.
        ''' </summary>
        Private Sub ConfigureCaptionElement(ByVal gb As UltraGroupBox, ByRef workRect As Rectangle)

            ' Initialize the appearance data 
            Dim appearanceData As New AppearanceData()
            Dim appearanceFlags As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.InitAppearance(appearanceData, appearanceFlags)

            ' Only an actual Image is used; any other value in the appearance leaves the caption
            ' without an image.
            Dim image As Image = TryCast(appearanceData.Image, Image)

            Dim size As Size = Me.CalculateSizeOfImageAndTextElement(image, gb, workRect)

            Dim ce As ImageAndTextUIElementEx = Me.CaptionElem
            ce.Text = gb.Text
            ce.Image = image
            ' The rect for the element is placed at the work rect location and sized
            ' to accomodate either text or image or both.
            ce.Rect = New Rectangle(workRect.Location, size)

            ce.Vertical = gb.HeaderIsVertical

            ce.MultiLine = gb.WrapText
            ce.WrapText = gb.WrapText
            ' UseMnemonic decides whether an ampersand in the text is shown as an underlined
            ' hotkey.
            ce.HotkeyPrefix = If(gb.UseMnemonic, System.Drawing.Text.HotkeyPrefix.Show, System.Drawing.Text.HotkeyPrefix.None)


            ' Horizontal text alignment is copied only when the group box allows it; otherwise the
            ' caption keeps its existing setting.
            If gb.ShouldHonorHeaderTextHAlign(appearanceData) Then
                ce.TextHAlign = appearanceData.TextHAlign
            End If

            ce.TextVAlign = appearanceData.TextVAlign
            ce.ImageHAlign = appearanceData.ImageHAlign
            ce.ImageVAlign = appearanceData.ImageVAlign
            ConfigureTextPlacement(gb, appearanceData)

            If gb.HeaderIsHorizontal Then
                ' not vertical
                Me.PositionHorizontalCaptionElement(gb, workRect)
                ' set rotate text false so that the text is handled like
                ' any other element 
                ce.RotateText = False
            Else
                ' vertical
                Me.PositionVerticalCaptionElement(gb, workRect)
                ' Vertical headers also decide whether the text is rotated, based on which side
                ' the header sits on.
                Me.EnforceVerticalTextOrientation(gb)
            End If

            ' Added after the indicator, so the indicator comes first in the child list.
            Me.ChildElements.Add(ce)
        End Sub

        ''' <summary>
        ''' Places the indicator at the start or end of the work area and removes its size plus both
        ''' offsets from workRect. E.g. horizontal, workRect X=5 width 190, size 16, border offset
        ''' 3, caption offset 4: AtStart puts the indicator at X=8, moves X to 28 and sets width to
        ''' 167, keeping the right edge at 195; at the end it goes at 195-1-16-3=175 and workRect
        ''' keeps X=5 with width 167.
        ''' </summary>
        Private Sub ConfigureExpansionIndicator(ByVal gb As UltraGroupBox, ByRef workRect As Rectangle)
            Dim eg As UltraExpandableGroupBox = TryCast(gb, UltraExpandableGroupBox)
            Dim ei As GroupBoxExpansionIndicatorUIElement = Me.ExpansionElem
            Dim padtopOrLeft As Integer = gb.ExpansionIndicatorOffsetFromBorder
            Dim padBottomOrRight As Integer = gb.ExpansionIndicatorOffsetFromCaption

            If Not eg Is Nothing AndAlso Not ei Is Nothing Then
                'we have an expandablegroupbox

                If eg.HeaderIsHorizontal Then
                    If eg.ExpansionIndicator = GroupBoxExpansionIndicator.AtStart Then
                        Dim locIn As Point = workRect.Location
                        locIn.Offset(padtopOrLeft, 0)
                        ' Only the position along the header is set here; the cross position is
                        ' centered later in PositionChildElements.
                        ei.Rect = New Rectangle(locIn, gb.ExpansionIndicatorSize)
                        'add the remainder to the offset below
                        workRect.X = ei.Rect.Right + padBottomOrRight
                    Else
                        Dim locIn As New Point(workRect.Right - 1 - gb.ExpansionIndicatorSize.Width - padtopOrLeft, workRect.Y)
                        ei.Rect = New Rectangle(locIn, gb.ExpansionIndicatorSize)
                    End If
                    workRect.Width = workRect.Width - (gb.ExpansionIndicatorSize.Width + padtopOrLeft + padBottomOrRight)
                Else
                    If eg.ExpansionIndicator = GroupBoxExpansionIndicator.AtStart Then
                        Dim locIn As Point = workRect.Location
                        locIn.Offset(0, padtopOrLeft)
                        ei.Rect = New Rectangle(locIn, gb.ExpansionIndicatorSize)
                        'add the remainder to the offset below
                        workRect.Y = ei.Rect.Bottom + padBottomOrRight
                    Else
                        Dim locIn As New Point(workRect.Left, workRect.Bottom - 1 - gb.ExpansionIndicatorSize.Height - padtopOrLeft)
                        ei.Rect = New Rectangle(locIn, gb.ExpansionIndicatorSize)
                    End If
                    ' The vertical branch applies the same arithmetic to Y and Height.
                    workRect.Height = workRect.Height - (gb.ExpansionIndicatorSize.Height + padtopOrLeft + padBottomOrRight)
                End If

                ei.HotTracking = eg.HotTracking
                ei.ImageElem.Image = eg.ExpansionIndicatorImage

                ' Custom images are scaled to fit; built-in ones are drawn centered at natural
                ' size and recolored, white becoming transparent and black becoming the foreground
                ' color.
                If eg.ExpansionIndicatorImageIsCustom Then
                    ei.ImageElem.Scaled = True
                Else
                    ei.ImageElem.Scaled = False

                    ei.ImageElem.CenterImage = True
                    Dim cm1 As New System.Drawing.Imaging.ColorMap
                    cm1.OldColor = Color.White
                    cm1.NewColor = Color.Transparent
                    Dim cm2 As New System.Drawing.Imaging.ColorMap
                    cm2.OldColor = Color.Black
                    If eg.ExpansionIndicatorUsesEmbeddedChevronBitmap Then
                        Dim ad As New AppearanceData()
                        ' The enabled state picks both which flag value is resolved and whether
                        ' ForeColor or ForeColorDisabled is read back.
                        Dim flags As AppearancePropFlags = CType(If(eg.Enabled, 2L, 524288L), AppearancePropFlags)
                        eg.ResolveHeaderAppearance(ad, flags)
                        cm2.NewColor = If(eg.Enabled, ad.ForeColor, ad.ForeColorDisabled)
                    Else
                        ' Any other built-in image draws in the system control text color.
                        cm2.NewColor = System.Drawing.SystemColors.ControlText
                    End If
                    ei.ImageElem.ColorMaps = New System.Drawing.Imaging.ColorMap() {cm1, cm2}
                End If

                Me.ChildElements.Add(ei)
            End If
        End Sub

        ''' <summary>
        ''' Text goes after the image unless the image is aligned to the far end: below it unless
        ''' the image is bottom-aligned on vertical headers, and to its right unless it is
        ''' right-aligned on horizontal headers.
        ''' </summary>
        Private Sub ConfigureTextPlacement(ByVal gb As UltraGroupBox, ByRef appData As AppearanceData)

            If gb.HeaderIsVertical Then

                If appData.ImageVAlign <> VAlign.Bottom Then
                    Me.CaptionElem.TextPlacement = TextPlacement.BelowImage
                Else
                    Me.CaptionElem.TextPlacement = TextPlacement.AboveImage
                End If
            Else

                If appData.ImageHAlign <> HAlign.Right Then
                    Me.CaptionElem.TextPlacement = TextPlacement.RightOfImage
                Else
                    Me.CaptionElem.TextPlacement = TextPlacement.LeftOfImage
                End If
            End If
        End Sub

        ''' <summary>
        ''' When the header sits inside the border and the box is expanded, only the one side facing
        ''' the content is drawn, with the dark pen; otherwise all four sides are drawn, top and
        ''' left with the light pen and right and bottom with the dark one.
        ''' </summary>
        Private Sub DrawSolidBorders(ByRef drawParams As UIElementDrawParams)
            Dim gb As UltraGroupBox = Me.GroupBox
            If gb Is Nothing Then
                Exit Sub
            End If

            Dim o2003Style As Boolean = gb.ViewStyle = GroupBoxViewStyle.Office2003
            Dim vs2005Style As Boolean = gb.ViewStyle = GroupBoxViewStyle.VisualStudio2005

            Dim insideBorders As Boolean = gb.HeaderIsInsideBorder AndAlso gb.IsExpanded

            If insideBorders Then
                Dim borderSideWithHeader As Border3DSide = Me.GetBorderSideToDraw(gb)
                Dim pen As Pen

                If o2003Style Then
                    pen = GroupBoxUtil.GetOffice2003DarkPen(drawParams)
                ElseIf vs2005Style Then
                    pen = GroupBoxUtil.GetVisualStudio2005DarkPen(drawParams)
                Else
                    Debug.Assert(False, "Either this is called when the style is not office2003 or vs2005!")
                    Return
                End If

                ' A missing dark pen falls back to the system window frame pen.
                If pen Is Nothing Then
                    pen = System.Drawing.SystemPens.WindowFrame
                End If

                Me.DrawSolidLine(drawParams, pen, borderSideWithHeader)
            Else
                Dim penToUse As Pen

                penToUse = Me.GetPenToDrawBorderSideWith(drawParams, o2003Style, vs2005Style, Border3DSide.Top)
                Me.DrawSolidLine(drawParams, penToUse, Border3DSide.Top)
                Me.DrawSolidLine(drawParams, penToUse, Border3DSide.Left)

                penToUse = Me.GetPenToDrawBorderSideWith(drawParams, o2003Style, vs2005Style, Border3DSide.Right)
                Me.DrawSolidLine(drawParams, penToUse, Border3DSide.Right)
                Me.DrawSolidLine(drawParams, penToUse, Border3DSide.Bottom)
            End If

        End Sub

        ''' <summary>
        ''' The line's endpoints come from the element's own border-side calculation.
        ''' </summary>
        Private Sub DrawSolidLine(ByRef drawParams As UIElementDrawParams, ByVal pen As Pen, ByVal borderSide As Border3DSide)
            Dim firstPoint As Point
            Dim secondPoint As Point

            Me.GetStartAndEndPointsFromBorder3DSide(firstPoint, secondPoint, borderSide)

            drawParams.Graphics.DrawLine(pen, firstPoint, secondPoint)
        End Sub

        ''' <summary>
        ''' A left header rotates the text, reading bottom to top, for Default or BottomToTop; a
        ''' right header rotates only for an explicit BottomToTop, so Default reads top to bottom
        ''' there.
        ''' </summary>
        Private Sub EnforceVerticalTextOrientation(ByVal gb As UltraGroupBox)

            If gb.HeaderIsOnLeft Then
                If gb.VerticalTextOrientation = GroupBoxVerticalTextOrientation.Default OrElse _
                    gb.VerticalTextOrientation = GroupBoxVerticalTextOrientation.BottomToTop Then
                    ' set rotate text true so that the default text 
                    ' orientation is handled as bottom to top
                    Me.CaptionElem.RotateText = True
                Else
                    ' set rotate text false so that the alternate text 
                    ' orientation is handled as top to bottom
                    Me.CaptionElem.RotateText = False
                End If
            Else
                If gb.VerticalTextOrientation = GroupBoxVerticalTextOrientation.BottomToTop Then
                    ' set rotate text true so that the alternate text 
                    ' orientation is handled as bottom to top
                    Me.CaptionElem.RotateText = True
                Else
                    ' set rotate text false so that the default text 
                    ' orientation is handled as top to bottom
                    Me.CaptionElem.RotateText = False
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns the side opposite the header's outer edge, which is the side adjoining the
        ''' content, e.g. a top header draws its Bottom side.
        ''' </summary>
        Private Function GetBorderSideToDraw(ByVal gb As UltraGroupBox) As Border3DSide
            Dim borderSideWithHeader As Border3DSide

            If gb.HeaderIsOnTop Then
                borderSideWithHeader = Border3DSide.Bottom
            ElseIf gb.HeaderIsOnRight Then
                borderSideWithHeader = Border3DSide.Left
            ElseIf gb.HeaderIsOnBottom Then
                borderSideWithHeader = Border3DSide.Top
            Else
                borderSideWithHeader = Border3DSide.Right
            End If

            Return borderSideWithHeader
        End Function

        Private Function GetPenToDrawBorderSideWith(ByRef drawParams As UIElementDrawParams, ByVal isOffice2003 As Boolean, ByVal isVS2005 As Boolean, ByVal borderSide As Border3DSide) As Pen
            ' Top and Left take the light pen and Right and Bottom the dark one; a style other
            ' than the two solid ones gets the window frame pen.
            Dim isShadow As Boolean = borderSide = Border3DSide.Top OrElse borderSide = Border3DSide.Left
            Dim pen As Pen

            If isOffice2003 Then
                If isShadow Then
                    pen = GroupBoxUtil.GetOffice2003LightPen(drawParams)
                Else
                    pen = GroupBoxUtil.GetOffice2003DarkPen(drawParams)
                End If
            ElseIf isVS2005 Then
                If isShadow Then
                    pen = GroupBoxUtil.GetVisualStudio2005LightPen(drawParams)
                Else
                    pen = GroupBoxUtil.GetVisualStudio2005DarkPen(drawParams)
                End If
            Else
                Return System.Drawing.SystemPens.WindowFrame
            End If

            Return pen
        End Function

        ''' <summary>
        ''' Maps Near, Center and Far to Left, Center and Right within workRect, which already
        ''' excludes the padding and the indicator's slice.
        ''' </summary>
        Private Sub PositionHorizontalCaptionElement(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)
            Dim align As HAlign = HAlign.Default

            If gb.CaptionAlignment = GroupBoxCaptionAlignment.Center Then
                ' centered
                align = HAlign.Center
            ElseIf gb.CaptionAlignment = GroupBoxCaptionAlignment.Far Then
                ' right aligned
                align = HAlign.Right
            Else
                ' left aligned
                Debug.Assert(gb.CaptionAlignment = GroupBoxCaptionAlignment.Near, "Invalid header alignment!")
                align = HAlign.Left
            End If

            Dim rect As Rectangle = Me.CaptionElem.Rect
            DrawUtility.AdjustHAlign(align, rect, workRect)
            Me.CaptionElem.Rect = rect
        End Sub

        ''' <summary>
        ''' Left and right headers read Default orientation differently, so each has its own
        ''' mapping.
        ''' </summary>
        Private Sub PositionVerticalCaptionElement(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)

            If gb.HeaderIsOnLeft Then
                Me.PositionVerticalLeftCaptionElement(gb, workRect)
            Else
                Me.PositionVerticalRightCaptionElement(gb, workRect)
            End If

        End Sub

        ''' <summary>
        ''' Works on copies, so the caller's workRect is never changed.
        ''' </summary>
        Private Sub PositionVerticalCaptionElementOnBottom(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)
            Dim rect As Rectangle = Me.CaptionElem.Rect
            Dim newWorkRect As Rectangle = workRect

            DrawUtility.AdjustVAlign(VAlign.Bottom, rect, newWorkRect)

            Me.CaptionElem.Rect = rect
        End Sub

        Private Sub PositionVerticalCaptionElementOnCenter(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)
            Dim rect As Rectangle = Me.CaptionElem.Rect

            DrawUtility.AdjustVAlign(VAlign.Middle, rect, workRect)

            Me.CaptionElem.Rect = rect
        End Sub

        Private Sub PositionVerticalCaptionElementOnTop(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)
            Dim rect As Rectangle = Me.CaptionElem.Rect
            Dim newWorkRect As Rectangle = workRect

            DrawUtility.AdjustVAlign(VAlign.Top, rect, newWorkRect)

            Me.CaptionElem.Rect = rect
        End Sub

        ''' <summary>
        ''' Used where the text reads bottom to top, so Near, the reading start, is the bottom end.
        ''' </summary>
        Private Sub PositionVerticalCaptionElementWhenNearMeansOnBottom(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)

            If gb.CaptionAlignment = GroupBoxCaptionAlignment.Near Then
                Me.PositionVerticalCaptionElementOnBottom(gb, workRect)
            ElseIf gb.CaptionAlignment = GroupBoxCaptionAlignment.Far Then
                Me.PositionVerticalCaptionElementOnTop(gb, workRect)
            Else
                Me.PositionVerticalCaptionElementOnCenter(gb, workRect)
            End If
        End Sub

        ''' <summary>
        ''' Used where the text reads top to bottom, so Near is the top end.
        ''' </summary>
        Private Sub PositionVerticalCaptionElementWhenNearMeansOnTop(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)

            If gb.CaptionAlignment = GroupBoxCaptionAlignment.Near Then
                Me.PositionVerticalCaptionElementOnTop(gb, workRect)
            ElseIf gb.CaptionAlignment = GroupBoxCaptionAlignment.Far Then
                Me.PositionVerticalCaptionElementOnBottom(gb, workRect)
            Else
                Me.PositionVerticalCaptionElementOnCenter(gb, workRect)
            End If

        End Sub

        ''' <summary>
        ''' Any orientation other than TopToBottom counts as bottom to top here, matching
        ''' EnforceVerticalTextOrientation, which rotates left-header text for Default and
        ''' BottomToTop.
        ''' </summary>
        Private Sub PositionVerticalLeftCaptionElement(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)
            Dim orientationIsDefault As Boolean = gb.VerticalTextOrientation <> GroupBoxVerticalTextOrientation.TopToBottom

            If orientationIsDefault Then
                Me.PositionVerticalCaptionElementWhenNearMeansOnBottom(gb, workRect)
            Else
                Me.PositionVerticalCaptionElementWhenNearMeansOnTop(gb, workRect)
            End If
        End Sub

        ''' <summary>
        ''' Only an explicit BottomToTop counts as bottom to top on a right header; Default reads
        ''' top to bottom, so Near stays at the top.
        ''' </summary>
        Private Sub PositionVerticalRightCaptionElement(ByVal gb As UltraGroupBox, ByVal workRect As Rectangle)
            Dim orientationIsDefault As Boolean = gb.VerticalTextOrientation = GroupBoxVerticalTextOrientation.BottomToTop

            If orientationIsDefault Then
                Me.PositionVerticalCaptionElementWhenNearMeansOnBottom(gb, workRect)
            Else
                Me.PositionVerticalCaptionElementWhenNearMeansOnTop(gb, workRect)
            End If
        End Sub
#End Region 'Non-Public

#End Region 'CaptionElement

    End Class

#End Region 'GroupBoxHeaderUIElement Class

End Namespace
