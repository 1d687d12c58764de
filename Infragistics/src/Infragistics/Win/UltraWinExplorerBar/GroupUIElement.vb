#Region "Imports statements"

Imports Infragistics.Win

#End Region ' Imports statements

Namespace Infragistics.Win.UltraWinExplorerBar


    '		/// <summary>
    '		/// This class represents the UIElement of each group in the ExplorerBar.
    '		/// It handles drawing the themed background of the group as well as positioning its child
    '		/// elements.
    '		/// </summary>
    Public Class GroupUIElement
        Inherits UIElement

        ''' <summary>
        ''' Gap in pixels between a header and its scroll button. Only the Office 2000 toolbox
        ''' layout uses it; every other layout uses a gap of 0.
        ''' </summary>
        Friend Shared ReadOnly SCROLL_BUTTON_PADDING As Integer = 2

#Region "Constructor"

        '				/// <summary>
        '				/// Constructor. Initializes the new instance
        '				/// </summary>
        ''' <param name="parent">The parent element</param>
        ''' <param name="group">The group associated with this element</param>
        Public Sub New(ByVal parent As UIElement, ByVal group As UltraExplorerBarGroup)

            MyBase.New(parent)

            ' Group and ExplorerBar both read from PrimaryContext, so neither returns anything
            ' until this call has run.
            Me.InitializeElement(group)

        End Sub

#End Region ' Constructor

#Region "Protected Interface"

#Region "DrawTheme"

        '				/// <summary>
        '				/// Draws the themed background of the group when themes
        '				/// are active and an explorer bar view style is used.
        '				/// </summary>
        ''' <param name="drawParams">A UIElementDrawParams instance which contains information on what, 
        ''' how and where everything should be drawn.</param>
        ''' <returns>True if the themed drawing was handled; otherwise false</returns>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean

            ' Returning False makes the base class fall back to normal drawing. This happens when
            ' there is no bar, when themes are off, or when the view style is not an explorer bar
            ' style.
            If Me.ExplorerBar Is Nothing Then
                Return False
            End If

            If Not Me.ExplorerBar.ThemesActive Then
                Return False
            End If

            If Me.ExplorerBar.IsViewStyleExplorerBar Then
                Dim content As Rectangle = Me.RectInsideBorders

                Dim rectBackground As Rectangle = content
                Dim rectBorder As Rectangle = content

                ' set the height of the background rectangle to the header height
                rectBackground.Height = Me.ExplorerBar.Metrics.Header.GetHeight(Me.Group, rectBackground.Width)

                ' if the header is displayed then exclude its height from the border rect
                If Me.Group.SettingsResolved.HeaderVisible Then
                    ' The themed group background then covers only the area below the header. For
                    ' a header 24 high on a content rect from Y=0 to Y=200, the border rect runs
                    ' from Y=24 to Y=200.
                    rectBorder.Y += rectBackground.Height
                    rectBorder.Height -= rectBackground.Height

                    ' draw a transparent background for the header area
                    Using brush As SolidBrush = New SolidBrush(Color.Transparent)
                        drawParams.Graphics.FillRectangle(brush, rectBackground)
                    End Using
                End If


                ' While an expand or collapse animation runs for this group, returning True stops
                ' both themed and normal painting, so the animation's own frames are not painted
                ' over.
                If Me.ExplorerBar.AnimationGroup Is Me.Group AndAlso _
                    Not Me.ExplorerBar.IsAnimationPending AndAlso _
                    (Me.ExplorerBar.AnimationType = UltraExplorerBar.AnimationTypes.ExplorerBarCollapse OrElse _
                    Me.ExplorerBar.AnimationType = UltraExplorerBar.AnimationTypes.ExplorerBarExpand) Then
                    ' the animation handles the drawing
                    Return True
                Else
                    ' Only the part of the border rect that needs repainting is drawn.
                    Dim clipRectangle As Rectangle = System.Drawing.Rectangle.Intersect(drawParams.InvalidRect, rectBorder)

                    ' Nothing to repaint. True is returned so the base class does not paint the
                    ' non-themed background either.
                    If clipRectangle.IsEmpty Then
                        Return True
                    End If

                    ' border is normal group background
                    rectBorder.Inflate(1, 1)

                    ' The rect is grown by one pixel on each side before drawing. A width of 100
                    ' becomes 102, so the theme's edges lie one pixel outside the content.
                    Return XPThemes.Explorer.DrawBackground(ThemedExplorer.BackgroundType.NormalGroup, _
                        drawParams, rectBorder, clipRectangle)
                End If

            End If

            ' Themes are active but the view style is not an explorer bar style, so normal drawing
            ' is used.
            Return False
        End Function

#End Region ' DrawTheme

#Region "DrawBackColor"

        '            /// <summary>
        '            /// Overriden. Nothing is drawn for the back color of the group.
        '            /// </summary>
        ''' <param name="drawParams">A UIElementDrawParams instance which contains information on what, 
        ''' how and where everything should be drawn.</param>
        Protected Overrides Sub DrawBackColor( _
            ByRef drawParams As UIElementDrawParams)
            ' Don't need to draw anything here - the child elements draw the group.
        End Sub

#End Region ' DrawBackColor


#Region "InitAppearance"
        '            /// <summary>
        '            /// Overriden. Returns the base appearance for the Element
        '            /// </summary>
        ''' <param name="appearance">The appearance object to fill in the resolved appearance data</param>
        ''' <param name="requestedProps">A bitwise combination of values found in the AppearancePropFlags enum specifying the requested properties.</param>
        ''' <remarks>See <see cref="UIElement"><c>UIElement</c></see> class for more information on the base class implementation of this member.</remarks>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' nothing to do here

        End Sub
#End Region ' InitAppearance

#End Region ' Protected Interface

#Region "Public Interface"

#Region "ExplorerBar"
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                ' Returns Nothing when the group is missing or not yet on a bar, even if this
                ' element sits in a control.
                If Me.Group Is Nothing OrElse Me.Group.ExplorerBar Is Nothing Then
                    Return Nothing
                End If

                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property
#End Region ' ExplorerBar

#Region "Group"
        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                ' Nothing when the element was not created for a group.
                Return TryCast(Me.PrimaryContext, UltraExplorerBarGroup)
            End Get
        End Property
#End Region ' Group

#End Region ' Public Interface

#Region "Private Interface"

#Region "InitializeElement"
        '				/// <summary>
        '				/// Associates the element with its group
        '				/// </summary>
        Friend Sub InitializeElement(ByVal explorerBarGroup As UltraExplorerBarGroup)
            Me.PrimaryContext = explorerBarGroup
        End Sub
#End Region ' InitializeElement

#Region "GetHeaderUIElement"
        '				/// <summary>
        '				/// Method used to either extract an existing element of the specified type or to 
        '				/// create a new one.
        '				/// </summary>
        ''' <param name="oldElements">The collection of old elements. An attempt will be made to extract an 
        ''' existing element of the desired type from this collection.</param>
        ''' <returns>A UltraExplorerBarGroupHeaderUIElement instance</returns>
        Private Function GetHeaderUIElement(ByVal oldElements As UIElementsCollection) As UltraExplorerBarGroupHeaderUIElement
            Dim element As UltraExplorerBarGroupHeaderUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(UltraExplorerBarGroupHeaderUIElement), True), UltraExplorerBarGroupHeaderUIElement)

            If element Is Nothing Then
                element = New UltraExplorerBarGroupHeaderUIElement(Me)
            End If

            ' Enabled is set on every layout, so a reused header picks up any change to the
            ' group's enabled state.
            element.Enabled = Me.Group.EnabledResolved
            Return element
        End Function
#End Region ' GetHeaderUIElement

#Region "GetItemAreaOuterUIElement"
        '				/// <summary>
        '				/// Method used to either extract an existing element of the specified type or to 
        '				/// create a new one.
        '				/// </summary>
        ''' <param name="oldElements">The collection of old elements. An attempt will be made to extract an 
        ''' existing element of the desired type from this collection.</param>
        ''' <returns>A ItemAreaOuterUIElement instance</returns>
        Private Function GetItemAreaOuterUIElement(ByVal oldElements As UIElementsCollection) As ItemAreaOuterUIElement
            Dim element As ItemAreaOuterUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemAreaOuterUIElement), True), ItemAreaOuterUIElement)

            If element Is Nothing Then
                element = New ItemAreaOuterUIElement(Me)
            End If

            Return element
        End Function
#End Region ' GetItemAreaOuterUIElement

#Region "GetScrollButtonUIElement"
        '				/// <summary>
        '				/// Method used to either extract an existing element of the specified type or to 
        '				/// create a new one.
        '				/// </summary>
        ''' <param name="oldElements">The collection of old elements. An attempt will be made to extract an 
        ''' existing element of the desired type from this collection.</param>
        ''' <returns>A ListbarScrollButtonUIElement instance</returns>
        Private Function GetScrollButtonUIElement(ByVal oldElements As UIElementsCollection, ByVal up As Boolean) As ListbarScrollButtonUIElement
            Dim element As ListbarScrollButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ListbarScrollButtonUIElement), True), ListbarScrollButtonUIElement)
            ' IIf returns Object, so the result is cast back to a ScrollButton.
            Dim sb As System.Windows.Forms.ScrollButton = CType(IIf(up, System.Windows.Forms.ScrollButton.Up, System.Windows.Forms.ScrollButton.Down), System.Windows.Forms.ScrollButton)

            If element Is Nothing Then
                element = New ListbarScrollButtonUIElement(Me, sb)
            Else
                ' A reused button may have served the other direction last time, so its direction
                ' is set again.
                element.ScrollButtonType = sb
            End If

            ' Called for both new and reused buttons, so the enabled state always matches the
            ' current scroll position.
            element.VerifyEnabledState()
            Return element
        End Function
#End Region ' GetScrollButtonUIElement

#Region "PositionChildElements"
        '				/// <summary>
        '				/// Positions the child elements
        '				/// </summary>
        Protected Overrides Sub PositionChildElements()
            ' The previous children are kept here so the layout methods can extract and reuse them
            ' rather than create new elements.
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' We need to readd the child elements in their proper position
            ' so clear the childElementsCollection.
            '
            Me.childElementsCollection = Nothing

            ' based on the style, position the children differently
            '
            If Me.ExplorerBar.CurrentStyleSupportsExpandableGroups Then
                ' Expandable-group styles stack the header above the item area. The other styles
                ' use the listbar layout, which includes scroll buttons.
                Me.PositionChildElementsExplorerBar(oldElements)
            Else
                Me.PositionChildElementsListbar(oldElements)
            End If
        End Sub
#End Region ' PositionChildElements

#Region "PositionChildElementsExplorerBar"
        '				/// <summary>
        '				/// Positions the child elements for Explorer Bar styles
        '				/// </summary>
        Private Sub PositionChildElementsExplorerBar(ByVal oldElements As UIElementsCollection)

            Dim content As Rectangle = Me.RectInsideBorders
            ' Stays empty when there is no header, so the item area below then fills the whole
            ' content rect.
            Dim headerRect As Rectangle = New Rectangle(0, 0, 0, 0)
            Dim clientRect As Rectangle = New Rectangle(0, 0, 0, 0)
            Dim bar As UltraExplorerBar = Me.ExplorerBar

            ' Add the group's child header element

            If Me.Group.HeaderHeight > 0 Then
                Dim headerElement As UltraExplorerBarGroupHeaderUIElement = Me.GetHeaderUIElement(oldElements)

                ' put the header at the top of the group
                headerRect = content
                headerRect.Height = Me.Group.HeaderHeight

                ' The indent shrinks the header by 2 pixels on each side. A width of 200 becomes
                ' 196, at X+2. The item area below is not indented.
                If bar IsNot Nothing AndAlso _
                    bar.IsVisualStudio2005ToolboxStyle Then
                    ' indent the header
                    headerRect.Inflate(-2, 0)
                End If

                headerElement.Rect = headerRect
                Me.ChildElements.Add(headerElement)
            End If

            ' Add the itemarea child element
            Dim itemAreaElement As ItemAreaOuterUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemAreaOuterUIElement), True), ItemAreaOuterUIElement)

            If itemAreaElement Is Nothing Then
                itemAreaElement = New ItemAreaOuterUIElement(Me)
            End If

            ' the rect of the itemarea inherits the content rect 
            ' of the group, but is shifted down based on the 
            ' header height
            clientRect = content
            ' Content from Y=10 with height 200 and a header 24 high gives an item area from Y=34
            ' with height 176.
            clientRect.Y = content.Top + headerRect.Height
            clientRect.Height -= headerRect.Height

            itemAreaElement.Rect = clientRect
            Me.ChildElements.Add(itemAreaElement)
        End Sub
#End Region ' PositionChildElementsExplorerBar

#Region "PositionChildElementsListbar"
        '				/// <summary>
        '				/// Positions the child elements for Listbar styles
        '				/// </summary>
        Private Sub PositionChildElementsListbar(ByVal oldElements As UIElementsCollection)

            Dim borderContent As Rectangle = Me.RectInsideBorders
            Dim padding As Integer = 0

            ' Only the Office 2000 toolbox leaves a gap between a header and its scroll button.
            If Me.ExplorerBar.IsViewStyleOffice2000 AndAlso _
                Me.ExplorerBar.Style = UltraExplorerBarStyle.Toolbox Then
                padding = GroupUIElement.SCROLL_BUTTON_PADDING
            End If


            ' if the group is selected and its header is hidden,
            ' only the item area is added
            '
            Dim itemAreaElement As ItemAreaOuterUIElement = Nothing

            ' A selected group with a hidden header gets no header or scroll buttons. Its item
            ' area takes the whole content rect.
            If Me.Group.Selected AndAlso Not Me.Group.SettingsResolved.HeaderVisible Then
                itemAreaElement = Me.GetItemAreaOuterUIElement(oldElements)
                itemAreaElement.Rect = borderContent
                Me.ChildElements.Add(itemAreaElement)

                ' show the container control unless an animation is in progress
                If Me.Group.IsControlContainer AndAlso Not Me.ExplorerBar.IsAnimationActive AndAlso Not Me.ExplorerBar.IsAnimationPending Then
                    Me.Group.SetContainerControlVisibleStatus(True)
                End If

            Else
                ' Starts as the full content rect. The height is set below, and in toolbox style
                ' the width is reduced to leave room for the scroll button.
                Dim headerRect As Rectangle = borderContent

                ' In navigation pane style, the header height depends on whether this element lies
                ' inside a NavigationAreaUIElement.
                If Me.ExplorerBar.IsOutlookNavigationPaneStyle Then

                    ' we need to get the height and maxlines into account
                    ' for navigation pane style
                    headerRect.Height = Me.ExplorerBar.Metrics.Header.GetHeight( _
                        Me.Group, borderContent.Width, Not Me.IsInNavigationGroupHeaderArea)

                Else
                    headerRect.Height = _
                        Me.ExplorerBar.Metrics.Header.GetHeight(Me.Group, borderContent.Width)
                End If

                ' SCROLL BUTTON

                Dim scrollBtnElement As ScrollButtonUIElement = Nothing

                ' create the scroll button element - this only applies
                ' for toolbox style
                If Me.ExplorerBar.IsToolboxStyle Then

                    ' we only add the child scroll button element if this 
                    ' is the selected group or if it directly follows the
                    ' selected group.
                    If Me.Group.Selected OrElse _
                        Me.Group.VisibleIndex = Me.ExplorerBar.SelectedGroup.VisibleIndex + 1 Then
                        ' modify the header's size to not include 
                        ' the scroll button area
                        headerRect.Width -= System.Windows.Forms.SystemInformation.VerticalScrollBarWidth + padding

                        ' The Selected flag picks the direction. The selected group gets Up and
                        ' the next group gets Down.
                        scrollBtnElement = GetScrollButtonUIElement(oldElements, Me.Group.Selected)

                        ' With content width 200, scrollbar width 17 and padding 2, the header is
                        ' 181 wide. The button then starts at Left+183 and ends at Left+200.
                        scrollBtnElement.Rect = New Rectangle(headerRect.Right + padding, headerRect.Top, _
                            System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, headerRect.Height)
                    End If
                End If

                ' now add the header
                Dim headerElement As UltraExplorerBarGroupHeaderUIElement = Me.GetHeaderUIElement(oldElements)

                ' for toolbox style, the header area excludes 
                ' the scroll button region
                headerElement.Rect = headerRect
                ' Hot tracking is set again on every layout, so changes to the settings take
                ' effect on reused headers.
                headerElement.HotTracking = Me.Group.SettingsResolved.HotTracking
                Me.ChildElements.Add(headerElement)

                ' The header is added before the scroll button; the button is only present in
                ' toolbox style.
                If Not (scrollBtnElement Is Nothing) Then
                    Me.ChildElements.Add(scrollBtnElement)
                End If

                ' Taken together, this holds only for the selected group, and never for its copy
                ' inside the navigation group header area.
                If (Not Me.ExplorerBar.IsOutlookNavigationPaneStyle AndAlso Me.Group.Selected) OrElse _
                    (Me.ExplorerBar.IsOutlookNavigationPaneStyle AndAlso Me.Group.Selected AndAlso Not Me.IsInNavigationGroupHeaderArea) Then
                    Dim headerHeight As Integer = headerRect.Height

                    ' The last visible selected group in toolbox style reserves a second header
                    ' height below its item area for the down scroll button.
                    If Me.ExplorerBar.IsToolboxStyle AndAlso Me.Group.Selected AndAlso Me.Group.IsLastVisibleGroup Then
                        headerHeight *= 2
                    End If

                    itemAreaElement = Me.GetItemAreaOuterUIElement(oldElements)

                    ' The item area starts below the header and uses headerHeight, which may be
                    ' doubled. With content height 300 and a header 20 high, it is 280 high, or
                    ' 260 for the last visible group.
                    Dim clipRect As Rectangle = New Rectangle(borderContent.Left, borderContent.Top + headerRect.Height, borderContent.Width, borderContent.Height - headerHeight)
                    itemAreaElement.Rect = clipRect

                    ' add it as a child
                    Me.ChildElements.Add(itemAreaElement)

                    ' for toolbox style, the last group will have a down scroll button
                    ' below the item area
                    If Me.ExplorerBar.IsToolboxStyle AndAlso Me.Group.Selected AndAlso Me.Group.IsLastVisibleGroup Then
                        Dim scrollDownBtn As ScrollButtonUIElement = Nothing

                        scrollDownBtn = Me.GetScrollButtonUIElement(oldElements, False)
                        ' The down button lines up with the header's button column and starts one
                        ' pixel below the item area. It is one header height tall.
                        scrollDownBtn.Rect = New Rectangle(headerRect.Right + padding, itemAreaElement.Rect.Bottom + 1, _
                            System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, headerRect.Height)

                        Me.ChildElements.Add(scrollDownBtn)
                    End If

                    ' show the container control unless an animation is in progress
                    If Me.Group.IsControlContainer _
                        AndAlso Not Me.ExplorerBar.IsAnimationActive _
                        AndAlso Not Me.ExplorerBar.IsAnimationPending Then
                        Me.Group.SetContainerControlVisibleStatus(True)
                    End If
                ElseIf Me.Group.IsControlContainer Then
                    ' The selected group's element in the navigation header area leaves the
                    ' container control's visibility alone, so it cannot hide the control that the
                    ' group's main element shows.
                    If Me.ExplorerBar.IsOutlookNavigationPaneStyle AndAlso Me.IsInNavigationGroupHeaderArea AndAlso Me.Group.Selected Then
                        ' don't reset the visible status
                    Else
                        ' Container groups that show no item area have their control hidden.
                        Me.Group.SetContainerControlVisibleStatus(False)
                    End If
                End If
            End If
        End Sub
#End Region ' PositionChildElementsListbar

#Region "IsInNavigationGroupHeaderArea"
        Friend ReadOnly Property IsInNavigationGroupHeaderArea() As Boolean
            Get
                ' True only in navigation pane style, and only when this element has a
                ' NavigationAreaUIElement ancestor.
                Dim nav As NavigationAreaUIElement = TryCast(Me.GetAncestor(GetType(NavigationAreaUIElement)), NavigationAreaUIElement)

                Return Me.ExplorerBar.IsOutlookNavigationPaneStyle AndAlso Not nav Is Nothing
            End Get
        End Property
#End Region ' IsInNavigationGroupHeaderArea

#Region "IsPointInDropArea"
        Friend Function IsPointInDropArea(ByVal top As Boolean, ByVal location As Point) As Boolean

            Dim dropAreaRect As Rectangle
            ' Integer division, so an odd height leaves one middle row in neither half. A height
            ' of 21 gives a top area of rows 0 to 9 and a bottom area of rows 11 to 20.
            Dim pad As Integer = Me.Rect.Height \ 2


            If top = True Then
                dropAreaRect = New Rectangle(Me.Rect.Left, Me.Rect.Top, _
                    Me.Rect.Width, pad)
            Else
                dropAreaRect = New Rectangle(Me.Rect.Left, Me.Rect.Bottom - pad, _
                    Me.Rect.Width, pad)
            End If

            ' Rectangle.Contains excludes the right and bottom edges. A point on Rect.Bottom is
            ' therefore outside the bottom area.
            If dropAreaRect.Contains(location) Then
                Return True
            End If

            Return False
        End Function
#End Region ' IsPointInDropArea

#End Region ' Private Interface

    End Class


#Region "UltraExplorerBarGroupSettingsResolved"
    '		/// <summary>
    '		/// Resolves the settings of a group from the group and the ExplorerBar.
    '		/// </summary>
    Public Class UltraExplorerBarGroupSettingsResolved

#Region "Private Vars"

        ''' <summary>
        ''' Every property reads this group without a null check, so the constructor's argument must
        ''' not be Nothing.
        ''' </summary>
        Private group As UltraExplorerBarGroup = Nothing

#End Region ' Private Vars

#Region "Constructor"
        '// <summary>
        '// Constructor.
        '// </summary>
        Public Sub New(ByVal group As UltraExplorerBarGroup)
            Me.group = group
        End Sub
#End Region ' Constructor

#Region "AllowDrag"
        '// <summary>
        '// Returns whether the group is draggable or not
        '// </summary>
        Public ReadOnly Property AllowDrag() As Boolean
            Get
                ' In the designer, groups can always be dragged, whatever the settings say.
                If Me.group.ExplorerBar IsNot Nothing AndAlso Me.group.ExplorerBar.IsDesignMode Then
                    Return True
                End If

                ' With no bar, only an explicit False disables dragging.
                If Me.group.ExplorerBar Is Nothing Then
                    Return Me.group.Settings.AllowDrag <> DefaultableBoolean.False
                End If

                ' Order of precedence: group setting, then the bar's GroupSettings, then True.
                Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.AllowDrag, Me.group.ExplorerBar.GroupSettings.AllowDrag, True)
            End Get
        End Property
#End Region ' AllowDrag

#Region "AllowItemDrop"
        '// <summary>
        '// Returns whether items may be dropped on this group
        '// </summary>
        Public ReadOnly Property AllowItemDrop() As Boolean
            Get
                ' We don't need to allow the drop on a control container group.
                If Me.Style = GroupStyle.ControlContainer Then
                    ' This check comes before the design mode check, so even the designer cannot
                    ' drop items on a control container group.
                    Return False
                End If

                ' Always allow drop when in design mode
                If Me.group.ExplorerBar IsNot Nothing AndAlso Me.group.ExplorerBar.IsDesignMode Then Return True

                If Me.group.ExplorerBar Is Nothing Then
                    Return Me.group.Settings.AllowItemDrop <> DefaultableBoolean.False
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.AllowItemDrop, Me.group.ExplorerBar.GroupSettings.AllowItemDrop, True)
                End If
            End Get
        End Property
#End Region ' AllowItemDrop

#Region "AllowItemUncheck"
        Public ReadOnly Property AllowItemUncheck() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, only an explicit True allows unchecking. With a bar, the
                    ' default is False.
                    Return Me.group.Settings.AllowItemUncheck = DefaultableBoolean.True
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.AllowItemUncheck, Me.group.ExplorerBar.GroupSettings.AllowItemUncheck, False)
                End If
            End Get
        End Property
#End Region ' AllowItemUncheck

#Region "ContainerHeight"
        Public ReadOnly Property ContainerHeight() As Integer
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    ' -1 means not set. With no bar, an unset height becomes 150.
                    Return IIf(Me.group.Settings.ContainerHeight <> -1, Me.group.Settings.ContainerHeight, 150)
                Else
                    ' Group value, then bar value, then 150. Group -1 with bar 200 gives 200; both
                    ' -1 gives 150.
                    Return IIf(Me.group.Settings.ContainerHeight <> -1, Me.group.Settings.ContainerHeight, IIf(Me.group.ExplorerBar.GroupSettings.ContainerHeight <> -1, Me.group.ExplorerBar.GroupSettings.ContainerHeight, 150))
                End If
            End Get
        End Property
#End Region ' ContainerHeight

#Region "HeaderButtonStyle"
        '// <summary>
        '// Returns the button style used when hot-tracking headers
        '// </summary>
        Public ReadOnly Property HeaderButtonStyle() As Infragistics.Win.UIElementButtonStyle
            Get
                Dim result As UIElementButtonStyle = Me.group.Settings.HeaderButtonStyle

                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, an unset style resolves to FlatBorderless instead of the view
                    ' style default below.
                    Return IIf(result <> UIElementButtonStyle.Default, result, UIElementButtonStyle.FlatBorderless)
                End If

                If result <> UIElementButtonStyle.Default Then
                    Return result
                End If

                result = Me.group.ExplorerBar.GroupSettings.HeaderButtonStyle

                ' if the result from the group or explorer bar is anything 
                ' but the default return it
                '
                If result <> UIElementButtonStyle.Default Then
                    Return result
                End If


                ' otherwise, we return one that matches the default 
                ' appearance of the bar based on the view style
                '
                If Me.group.ExplorerBar.IsViewStyleOffice2000 Then
                    Return UIElementButtonStyle.ButtonSoft
                ElseIf Me.group.ExplorerBar.IsViewStyleXP Then
                    Return UIElementButtonStyle.WindowsXPCommandButton
                ElseIf Me.group.ExplorerBar.IsViewStyleOffice2003 Then
                    Return UIElementButtonStyle.Flat
                ElseIf Me.group.ExplorerBar.IsViewStyleVisualStudio2005 Then
                    Return UIElementButtonStyle.Flat
                Else
                    Return UIElementButtonStyle.Borderless
                End If
            End Get
        End Property
#End Region ' HeaderButtonStyle

#Region "BorderStyleItemArea"
        '				/// <summary>
        '				/// Returns the border style of the itemArea
        '				/// </summary>
        Public ReadOnly Property BorderStyleItemArea() As Infragistics.Win.UIElementBorderStyle
            Get
                Dim borderStyle As UIElementBorderStyle = Me.group.Settings.BorderStyleItemArea

                If Me.group.ExplorerBar Is Nothing Then
                    Return IIf(borderStyle <> UIElementBorderStyle.Default, borderStyle, UIElementBorderStyle.None)
                End If

                If borderStyle <> UIElementBorderStyle.Default Then
                    Return borderStyle
                End If

                borderStyle = Me.group.ExplorerBar.GroupSettings.BorderStyleItemArea

                If borderStyle <> UIElementBorderStyle.Default Then
                    Return borderStyle
                End If

                ' return the default based on the group and view style
                If Me.group.ExplorerBar.IsExplorerBarStyle Then
                    If Me.group.ExplorerBar.IsViewStyleOffice2000 OrElse Me.group.ExplorerBar.IsViewStyleXP Then
                        Return UIElementBorderStyle.RaisedSoft
                    End If
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property
#End Region ' BorderStyleItemArea

#Region "HeaderVisible"
        '// <summary>
        '// Returns whether the header is visible
        '// </summary>
        Public ReadOnly Property HeaderVisible() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, the header counts as visible unless it is explicitly set to
                    ' False.
                    Return Me.group.Settings.HeaderVisible <> DefaultableBoolean.False
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.HeaderVisible, Me.group.ExplorerBar.GroupSettings.HeaderVisible, True)
                End If
            End Get
        End Property
#End Region ' HeaderVisible

#Region "ItemAreaOuterMargins"
        '// <summary>
        '// Gets the space the items appear from the edges of the item area
        '// </summary>
        Public ReadOnly Property ItemAreaOuterMargins() As Infragistics.Win.Margins
            Get
                Dim left As Integer = Me.group.Settings.ItemAreaOuterMargins.Left
                Dim top As Integer = Me.group.Settings.ItemAreaOuterMargins.Top
                Dim right As Integer = Me.group.Settings.ItemAreaOuterMargins.Right
                Dim bottom As Integer = Me.group.Settings.ItemAreaOuterMargins.Bottom

                ' Each side is resolved separately, and -1 means not set on that side. Group left
                ' 5 with bar top 3 gives left 5 and top 3.
                If Me.group.ExplorerBar IsNot Nothing Then
                    ' Allow the settings on the ExplorerBar level to supply
                    ' the margins not set on the group.
                    '
                    If left = -1 Then
                        left = Me.group.ExplorerBar.GroupSettings.ItemAreaOuterMargins.Left
                    End If
                    If top = -1 Then
                        top = Me.group.ExplorerBar.GroupSettings.ItemAreaOuterMargins.Top
                    End If
                    If right = -1 Then
                        right = Me.group.ExplorerBar.GroupSettings.ItemAreaOuterMargins.Right
                    End If
                    If bottom = -1 Then
                        bottom = Me.group.ExplorerBar.GroupSettings.ItemAreaOuterMargins.Bottom
                    End If
                End If

                ' Sides still -1 after the group and bar are checked come from the group settings'
                ' resolved margins.
                If left = -1 Then
                    left = Me.group.Settings.ItemAreaOuterMarginsResolved.Left
                End If
                If top = -1 Then
                    top = Me.group.Settings.ItemAreaOuterMarginsResolved.Top
                End If
                If right = -1 Then
                    right = Me.group.Settings.ItemAreaOuterMarginsResolved.Right
                End If
                If bottom = -1 Then
                    bottom = Me.group.Settings.ItemAreaOuterMarginsResolved.Bottom
                End If


                ' A zeroed Margins is built first and then given the four resolved sides.
                Dim result As Margins = New Margins(0, 0, 0, 0, False)
                result.Left = left
                result.Top = top
                result.Right = right
                result.Bottom = bottom

                Return result
            End Get
        End Property
#End Region ' ItemAreaOuterMargins

#Region "ItemAreaInnerMargins"
        '// <summary>
        '// Gets the space the scrollable region appear from the edges of the item area
        '// </summary>
        Public ReadOnly Property ItemAreaInnerMargins() As Infragistics.Win.Margins
            Get
                Dim left As Integer = Me.group.Settings.ItemAreaInnerMargins.Left
                Dim top As Integer = Me.group.Settings.ItemAreaInnerMargins.Top
                Dim right As Integer = Me.group.Settings.ItemAreaInnerMargins.Right
                Dim bottom As Integer = Me.group.Settings.ItemAreaInnerMargins.Bottom

                ' The same per-side resolution as the outer margins, applied to the inner margins.
                If Me.group.ExplorerBar IsNot Nothing Then
                    ' Allow the settings on the ExplorerBar level to supply
                    ' the margins not set on the group.
                    '
                    If left = -1 Then
                        left = Me.group.ExplorerBar.GroupSettings.ItemAreaInnerMargins.Left
                    End If
                    If top = -1 Then
                        top = Me.group.ExplorerBar.GroupSettings.ItemAreaInnerMargins.Top
                    End If
                    If right = -1 Then
                        right = Me.group.ExplorerBar.GroupSettings.ItemAreaInnerMargins.Right
                    End If
                    If bottom = -1 Then
                        bottom = Me.group.ExplorerBar.GroupSettings.ItemAreaInnerMargins.Bottom
                    End If
                End If

                If left = -1 Then
                    left = Me.group.Settings.ItemAreaInnerMarginsResolved.Left
                End If
                If top = -1 Then
                    top = Me.group.Settings.ItemAreaInnerMarginsResolved.Top
                End If
                If right = -1 Then
                    right = Me.group.Settings.ItemAreaInnerMarginsResolved.Right
                End If
                If bottom = -1 Then
                    bottom = Me.group.Settings.ItemAreaInnerMarginsResolved.Bottom
                End If

                Dim result As Margins = New Margins(0, 0, 0, 0, False)
                result.Left = left
                result.Top = top
                result.Right = right
                result.Bottom = bottom

                Return result
            End Get
        End Property
#End Region ' ItemAreaInnerMargins

#Region "ItemSort"
        '// <summary>
        '// Returns how the items are sorted
        '// </summary>
        Public ReadOnly Property ItemSort() As Infragistics.Win.UltraWinExplorerBar.ItemSortType
            Get
                Dim [sort] As ItemSortType = Me.group.Settings.ItemSort

                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, Default means no sorting.
                    Return IIf([sort] <> ItemSortType.Default, [sort], ItemSortType.None)
                End If

                If [sort] <> ItemSortType.Default Then
                    Return [sort]
                End If

                ' return the properties set on the explorerbar
                '
                [sort] = Me.group.ExplorerBar.GroupSettings.ItemSort

                If [sort] <> ItemSortType.Default Then
                    Return [sort]
                End If

                ' default of no sorting
                '
                Return ItemSortType.None
            End Get
        End Property
#End Region ' ItemSort

#Region "ItemSortComparer"
        '// <summary>
        '// Returns the custom comparer to use when sorting items
        '// </summary>
        Public ReadOnly Property ItemSortComparer() As IComparer
            Get
                Dim result As IComparer = Me.group.Settings.ItemSortComparer

                ' With no bar, the group's comparer is returned as is, which may be Nothing.
                If Me.group.ExplorerBar Is Nothing Then
                    Return result
                End If

                If Not (result Is Nothing) Then
                    Return result
                End If

                ' Nothing here means neither the group nor the bar supplies a comparer.
                result = Me.group.ExplorerBar.GroupSettings.ItemSortComparer

                Return result
            End Get
        End Property
#End Region ' ItemSortComparer

#Region "NavigationAllowHide"
        '// <summary>
        '// Indicates whether this group can be hidden in NavigationPane Style
        '// </summary>
        Public ReadOnly Property NavigationAllowHide() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, only an explicit True allows hiding. With a bar, the default is
                    ' True.
                    Return Me.group.Settings.NavigationAllowHide = DefaultableBoolean.True
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.NavigationAllowHide, Me.group.ExplorerBar.GroupSettings.NavigationAllowHide, True)
                End If
            End Get
        End Property
#End Region ' NavigationAllowHide

#Region "Style"
        '// <summary>
        '// Returns the style of items that reside in the group.
        '// </summary>
        Public ReadOnly Property Style() As GroupStyle
            Get
                Dim result As GroupStyle = Me.group.Settings.Style

                ' If the ExplorerBar is null, simply return the style
                '
                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, Default resolves to SmallImagesWithText. With a bar, the
                    ' default depends on the group.
                    Return IIf(result <> GroupStyle.Default, result, GroupStyle.SmallImagesWithText)
                End If

                If result <> GroupStyle.Default Then
                    Return result
                End If

                result = Me.group.ExplorerBar.GroupSettings.Style

                If result <> GroupStyle.Default Then
                    Return result
                End If

                Return UltraExplorerBarUtility.GetDefaultGroupStyle(Me.group)
            End Get
        End Property
#End Region ' Style

#Region "ShowExpansionIndicator"
        '// <summary>
        '// Returns whether the expansion indicator is displayed
        '// </summary>
        Public ReadOnly Property ShowExpansionIndicator() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    Return Me.group.Settings.ShowExpansionIndicator <> DefaultableBoolean.False
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.ShowExpansionIndicator, Me.group.ExplorerBar.GroupSettings.ShowExpansionIndicator, True)
                End If

            End Get
        End Property
#End Region ' ShowExpansionIndicator

#Region "AllowEdit"
        '// <summary>
        '// Returns whether the item titles can be edited
        '// </summary>
        Public ReadOnly Property AllowEdit() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    Return Me.group.Settings.AllowEdit <> DefaultableBoolean.False
                Else
                    If Me.group.ExplorerBar.IsExplorerBarStyle Then
                        ' The default is False in explorer bar style and True in the other styles.
                        ' With no bar, only an explicit False disables editing.
                        Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.AllowEdit, Me.group.ExplorerBar.GroupSettings.AllowEdit, False)
                    Else
                        Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.AllowEdit, Me.group.ExplorerBar.GroupSettings.AllowEdit, True)
                    End If
                End If

            End Get
        End Property
#End Region ' AllowEdit

#Region "Editor"
        '        /// <summary>
        '        /// Returns the editor used to edit the header text
        '        /// </summary>
        Public ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Dim result As EmbeddableEditorBase = Me.group.Settings.Editor

                ' With no bar this returns Nothing, even when the group has its own editor.
                If Me.group.ExplorerBar Is Nothing Then
                    ' return null for no ExplorerBar
                    '
                    Return Nothing
                End If

                If Not (result Is Nothing) Then
                    Return result
                End If

                ' is there an editor control?
                Dim editorProvider As IProvidesEmbeddableEditor = TryCast(Me.group.Settings.EditorControl, IProvidesEmbeddableEditor)

                If Not (editorProvider Is Nothing) Then
                    Return editorProvider.Editor
                End If

                ' look up to the explorerbar settings
                result = Me.group.ExplorerBar.GroupSettings.Editor

                If Not (result Is Nothing) Then
                    Return result
                End If

                editorProvider = TryCast(Me.group.ExplorerBar.GroupSettings.EditorControl, IProvidesEmbeddableEditor)

                If Not (editorProvider Is Nothing) Then
                    Return editorProvider.Editor
                End If

                Return Me.group.ExplorerBar.DefaultEditor
            End Get

        End Property
#End Region ' Editor

#Region "HotTracking"
        '// <summary>
        '// Returns whether headers should show a hot tracking effect with the mouse is over them
        '// </summary>
        Public ReadOnly Property HotTracking() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    Return Me.group.Settings.HotTracking <> DefaultableBoolean.False
                End If

                ' An explicit True or False on the group takes precedence over the bar.
                Select Case Me.group.Settings.HotTracking
                    Case DefaultableBoolean.True
                        Return True
                    Case DefaultableBoolean.False
                        Return False
                End Select

                Select Case Me.group.ExplorerBar.GroupSettings.HotTracking
                    Case DefaultableBoolean.True
                        Return True
                    Case DefaultableBoolean.False
                        Return False
                End Select

                ' return the defaults
                If Me.group.ExplorerBar.IsViewStyleOffice2000 Then
                    Return False
                End If

                Return True
            End Get
        End Property
#End Region ' HotTracking

#Region "MaxLines"
        '// <summary>
        '// Returns the maximum number of lines of text that can be used for group headers
        '// </summary>
        Public ReadOnly Property MaxLines() As Integer
            Get
                Dim result As Integer = Me.group.Settings.MaxLines

                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar the raw value is returned, including the unset value 0.
                    Return result
                End If

                ' 0 means not set. Group 0 with bar 3 gives 3; both 0 gives 1.
                If result <> 0 Then
                    Return result
                End If

                result = Me.group.ExplorerBar.GroupSettings.MaxLines

                If result <> 0 Then
                    Return result
                End If

                Return 1
            End Get
        End Property
#End Region ' MaxLines

#Region "ShowToolTips"
        '// <summary>
        '// Returns whether the item titles appear as ToolTips when the cursor is hovering over item icons
        '// </summary>
        Public ReadOnly Property ShowToolTips() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    Return Me.group.Settings.ShowToolTips <> DefaultableBoolean.False
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.ShowToolTips, Me.group.ExplorerBar.GroupSettings.ShowToolTips, True)
                End If
            End Get
        End Property
#End Region ' ShowToolTips

#Region "UseMnemonics"
        '// <summary>
        '// Returns whether to handle mnemonics for group and item text
        '// </summary>
        Public ReadOnly Property UseMnemonics() As Boolean
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    ' With no bar, unset counts as True. With a bar, the default is False.
                    Return Me.group.Settings.UseMnemonics <> DefaultableBoolean.False
                Else
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.group.Settings.UseMnemonics, Me.group.ExplorerBar.GroupSettings.UseMnemonics, False)
                End If

            End Get
        End Property
#End Region ' UseMnemonics

#Region "ShowInkButton"
        Public ReadOnly Property ShowInkButton() As Infragistics.Win.ShowInkButton
            Get
                If Me.group.ExplorerBar Is Nothing Then
                    If Me.group.Settings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default Then
                        Return Me.group.Settings.ShowInkButton
                    Else
                        ' An unset ink button becomes Always, with or without a bar.
                        Return Infragistics.Win.ShowInkButton.Always
                    End If
                Else
                    If Me.group.Settings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default Then
                        Return Me.group.Settings.ShowInkButton
                    ElseIf Me.group.ExplorerBar.GroupSettings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default Then
                        Return Me.group.ExplorerBar.GroupSettings.ShowInkButton
                    Else
                        Return Infragistics.Win.ShowInkButton.Always
                    End If
                End If
            End Get
        End Property
#End Region ' ShowInkButton

    End Class
#End Region ' UltraExplorerBarGroupSettingsResolved

#Region "GroupsItemsTypeEditor"

    ''' <summary>
    ''' Designer editor that opens the bar's designer dialog on the groups-and-items tab instead of
    ''' editing the value itself.
    ''' </summary>
    Public NotInheritable Class GroupsItemsTypeEditor
        Inherits System.Drawing.Design.UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

            Dim explorerBar As UltraExplorerBar = Me.GetExplorerBar(context)

            If Not explorerBar Is Nothing Then
                ' The modal editor is offered only at design time and only while the designer
                ' dialog is not already open.
                If Not explorerBar.IsDesignMode OrElse explorerBar.IsDisplayingDesignerDialog Then
                    Return System.Drawing.Design.UITypeEditorEditStyle.None
                Else
                    Return System.Drawing.Design.UITypeEditorEditStyle.Modal
                End If
            End If

            Return System.Drawing.Design.UITypeEditorEditStyle.None
        End Function

        Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

            If Not context Is Nothing AndAlso _
                   Not context.Instance Is Nothing AndAlso _
                   Not provider Is Nothing Then
                Dim explorerBar As UltraExplorerBar = Me.GetExplorerBar(context)

                ' Checked again here, so a second edit request cannot open another dialog while
                ' one is already showing.
                If Not explorerBar Is Nothing AndAlso Not explorerBar.IsDisplayingDesignerDialog Then
                    explorerBar.DisplayDesignerDialog(Infragistics.Win.UltraWinExplorerBar.DesignerDialogTab.GroupsAndItems)
                End If

            End If

            ' The value is always returned unchanged. Changes are made by the dialog on the bar
            ' itself.
            Return value

        End Function

        ''' <returns>Returns the explorer bar associated with the specified context.</returns>
        Private Function GetExplorerBar(ByVal context As System.ComponentModel.ITypeDescriptorContext) As UltraExplorerBar
            ' The edited instance may be the bar itself or one of its groups. Any other instance
            ' type gives Nothing.
            Dim expBar As UltraExplorerBar = TryCast(context.Instance, UltraExplorerBar)

            If expBar Is Nothing Then
                Dim group As UltraExplorerBarGroup = TryCast(context.Instance, UltraExplorerBarGroup)

                If group IsNot Nothing Then
                    ' This is Nothing for a group that has not been added to a bar.
                    expBar = group.ExplorerBar
                Else
                    Return Nothing
                End If
            End If


            Return expBar
        End Function

    End Class

#End Region ' GroupsItemsTypeEditor

End Namespace
