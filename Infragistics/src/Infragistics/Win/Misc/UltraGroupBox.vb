' Draws a group box whose header can sit on any side, and on, inside or outside the border, and
' whose borders, colors and alignment come from the chosen ViewStyle unless the user sets them.
' Property setters store the value and call NotifyPropChange; unless ISupportInitialize
' initialization is in progress, they first mark the UltraGroupBoxUIElement's children dirty or
' force a relayout. The "Resolved" properties turn Default settings into concrete ones per
' ViewStyle, and the layout helpers and DisplayRectangle use them to size borders and the area
' children are laid out in. The Resolve*Appearance methods merge the user's appearance first and
' then fill only requested, still-unset properties with view-style defaults. Changes inside the
' appearance holders and ContentPadding come back through one shared handler.
#Region "Using directives"
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Security
Imports System.Security.Permissions

Imports Infragistics.Win
Imports Infragistics.Shared

Imports Infragistics.Win.Misc.Design
#End Region

Namespace Infragistics.Win.Misc

    ''' <summary>
    ''' The <b>UltraGroupBox</b> is a flast mode Windows Forms control, with built-in appearance support, similar to the standard <see cref="System.Windows.Forms.GroupBox"></see> control.
    ''' </summary>
    <ToolboxBitmapAttribute(GetType(UltraGroupBox), "GroupBox.UltraGroupBox.bmp"), DefaultProperty("ViewStyle"), DesignerAttribute(GetType(UltraGroupBoxDesigner))> _
    Public Class UltraGroupBox
        Inherits Infragistics.Win.UltraControlBase
        Implements IUltraLicensedComponent, System.ComponentModel.ISupportInitialize

#Region "Constructor"
        ''' <summary>
        ''' Creates an instance of Ultra Group Box
        ''' </summary>
        Public Sub New()
            ' The license is checked before any style is set, and the result is kept in the
            ' license field so that IUltraLicensedComponent.License can return it and Dispose can
            ' release it.
            MyBase.New()

            ' Verify licensing
            ' 
            Me.license = Utilities.ValidateLicense(MyBase.GetType(), Me)

            ' initialize base class styles
            MyBase.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            ' UserPaint together with AllPaintingInWmPaint and DoubleBuffer makes the control draw
            ' everything itself in one buffered paint pass. SupportsTransparentBackColor, set just
            ' above, is what lets a Transparent BackColor be accepted.
            MyBase.SetStyle(ControlStyles.UserPaint, True)
            MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
            MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            ' ResizeRedraw repaints the whole control on every resize, because the border and
            ' header positions depend on the full size and not just on the newly exposed strip.
            MyBase.SetStyle(ControlStyles.ResizeRedraw, True)

            ' The group box never takes focus itself: it is not a tab stop and not selectable.
            ' ProcessMnemonic passes focus on to its children instead.
            Me.TabStop = False
            MyBase.SetStyle(ControlStyles.Selectable, False)

        End Sub
#End Region

        ''' <summary>
        ''' The appearance holder is created lazily, so reading this property creates one.
        ''' HasContentAreaAppearance is what tells whether a real appearance has been assigned. The
        ''' setter only replaces the appearance when GroupBoxUtil.ShouldUseNewAppearance agrees, and
        ''' only then raises a ContentAreaAppearance notification.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_ContentAreaAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ContentAreaAppearance() As Infragistics.Win.AppearanceBase
            Get
                If (Me.contentAreaAppearanceHolder Is Nothing) Then
                    Me.contentAreaAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
                End If

                Return Me.contentAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As Infragistics.Win.AppearanceBase)
                If (GroupBoxUtil.ShouldUseNewAppearance(Me.contentAreaAppearanceHolder, Value)) Then
                    If (Me.contentAreaAppearanceHolder Is Nothing) Then
                        Me.contentAreaAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
                    End If

                    Me.contentAreaAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(GroupBoxPropertyIds.ContentAreaAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Does nothing unless an appearance has been assigned. Otherwise it resets the holder,
        ''' dirties the element tree so the next paint re-resolves colors, calls the RefreshPanel
        ''' hook and notifies listeners.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetContentAreaAppearance()
            If Me.HasContentAreaAppearance Then
                Me.contentAreaAppearanceHolder.Reset()

                If Not (Me.UIElement Is Nothing) Then
                    Me.UIElement.DirtyChildElements(True)
                End If

                Me.RefreshPanel()
                Me.NotifyPropChange(GroupBoxPropertyIds.ContentAreaAppearance)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasContentAreaAppearance() As Boolean
            Get
                ' False both when the holder was never created and when it exists without an
                ' appearance, so merely reading ContentAreaAppearance does not make this true.
                Return (Not Me.contentAreaAppearanceHolder Is Nothing) AndAlso Me.contentAreaAppearanceHolder.HasAppearance
            End Get
        End Property
        ''' <summary>
        ''' The designer serializer finds this method by name. Nothing is written unless an
        ''' appearance exists and the holder itself reports something worth serializing.
        ''' </summary>
        Protected Function ShouldSerializeContentAreaAppearance() As Boolean
            Return Me.HasContentAreaAppearance AndAlso Me.contentAreaAppearanceHolder.ShouldSerialize()
        End Function

#Region "Layout"

        ''' <summary>
        ''' Windows Forms lays out docked and anchored children inside DisplayRectangle. Overriding
        ''' it keeps child controls off the borders and the header, and inside ContentPadding.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overrides ReadOnly Property DisplayRectangle() As System.Drawing.Rectangle
            Get
                ' UIElement is Nothing only when ControlUIElement yields an element that is not an
                ' UltraGroupBoxUIElement, since the base getter creates one on demand. In that
                ' case the plain client area is used.
                If Me.UIElement Is Nothing Then Return MyBase.ClientRectangle
                ' The child elements are verified first so that the content-area background and
                ' header rectangles read below reflect the current size and settings.
                Me.UIElement.VerifyChildElements()
                Dim result As Rectangle = Me.UIElement.ContentArea.BackgroundElem.Rect

                ' track some variables which we'll use below
                '
                Dim headerIsOnTop As Boolean = Me.HeaderIsOnTop
                Dim headerIsOnBottom As Boolean = Me.HeaderIsOnBottom
                Dim headerIsOnLeft As Boolean = Me.HeaderIsOnLeft
                ' Right is taken as whatever is not top, bottom or left. So a
                ' HeaderPositionResolved that falls in none of those three groups, such as an
                ' unresolved Default, is treated here as a right-hand header.
                Dim headerIsOnRight As Boolean = Not headerIsOnTop AndAlso Not headerIsOnBottom AndAlso Not headerIsOnLeft
                Dim headerIsOnBorder As Boolean = Me.HeaderIsOnBorder
                Dim headerIsOutsideBorder As Boolean = Me.HeaderIsOutsideBorder

                ' use the outline area (minus the header) for the display area
                ' so now we need to consider the borders and their widths
                '
                Dim headerIsHorizontal As Boolean = headerIsOnLeft OrElse headerIsOnRight
                ' In this getter the sense is the reverse of the HeaderIsVertical property:
                ' headerIsVertical is true when the header lies along the top or bottom, that is,
                ' when the borders parallel to it run horizontally.
                Dim headerIsVertical As Boolean = Not headerIsHorizontal
                ' BorderWidth is 1, 2 or 3 pixels depending on the resolved style, and 0 for None
                ' or any style it does not list.
                Dim borderWidth As Integer = Me.BorderWidth

                Dim topBorder As Integer = 0
                Dim leftBorder As Integer = 0
                Dim bottomBorder As Integer = 0
                Dim rightBorder As Integer = 0

                ' Header-only styles keep one border, on the header's side. For example,
                ' HeaderSolid with the header on the left gives Margins(1, 0, 0, 0).
                If (Me.BordersAreHeaderOnly) Then
                    ' use only the border on the side of the header
                    If headerIsOnTop Then
                        topBorder = borderWidth
                    ElseIf headerIsOnRight Then
                        rightBorder = borderWidth
                    ElseIf headerIsOnBottom Then
                        bottomBorder = borderWidth
                    Else
                        leftBorder = borderWidth
                    End If
                ElseIf (Me.BordersAreParallel) Then
                    ' use only the two borders parallel to the header
                    If headerIsVertical Then
                        topBorder = borderWidth
                        bottomBorder = borderWidth
                    Else
                        rightBorder = borderWidth
                        leftBorder = borderWidth
                    End If
                ElseIf (Me.BordersAreRectangular OrElse Me.BorderStyleResolved = GroupBoxBorderStyle.Rounded) Then
                    ' use all 4 borders
                    topBorder = borderWidth
                    bottomBorder = borderWidth

                    ' Rectangular3D gets one extra bottom pixel here, which the 3D adjustment
                    ' below takes away again. The net result is 2 on each side: the bottom goes 2,
                    ' then 3, then back to 2.
                    If Me.BorderStyleResolved = GroupBoxBorderStyle.Rectangular3D Then
                        bottomBorder += 1
                    End If

                    rightBorder = borderWidth
                    leftBorder = borderWidth

                End If

                ' The Margins arguments are left, top, right, bottom, in that order, so Margins(0,
                ' 0, 1, 0, False) further down means one pixel on the right only.
                Dim allMargins As Margins = New Margins(leftBorder, topBorder, rightBorder, bottomBorder, False)

                If Me.BorderStyleResolved = GroupBoxBorderStyle.Header3D OrElse _
                   Me.BorderStyleResolved = GroupBoxBorderStyle.Parallel3D OrElse _
                    Me.BorderStyleResolved = GroupBoxBorderStyle.Rectangular3D Then


                    ' The 3D styles give up one bottom pixel. The guard keeps the bottom from
                    ' going negative when that side has no border, for example Header3D with a top
                    ' header has a bottom of 0. Parallel3D with a top header goes from 2 to 1.
                    If (0 < allMargins.Bottom) Then
                        allMargins.Bottom = allMargins.Bottom - 1
                    End If
                End If

                ' Inset and Raised ignore the per-side widths computed above: their width of 2 on
                ' every side is replaced by a single pixel on the right.
                If BorderStyleResolved = GroupBoxBorderStyle.RectangularInset OrElse _
                    BorderStyleResolved = GroupBoxBorderStyle.RectangularRaised Then
                    allMargins = New Margins(0, 0, 1, 0, False)
                End If

                ' AdjustRect applies the border margins to the content-area background rectangle.
                ' The header trim below then works from the result.
                result = allMargins.AdjustRect(result, False)

                ' if the header is outside the border then adjust
                ' the content area to account for its size
                '
                If Not headerIsOutsideBorder Then
                    Dim contentAreaOrigin As Point = result.Location
                    Dim contentAreaSize As Size = result.Size

                    Dim headerRect As Rectangle = Me.UIElement.Header.Rect
                    If headerIsVertical Then
                        ' Top header example: result.Top 2, height 106, header bottom 20. The
                        ' origin moves to Y 20 and the height drops by 18 to 88, so the content
                        ' bottom stays where it was.
                        If headerIsOnTop Then
                            contentAreaOrigin.Y = headerRect.Bottom
                            contentAreaSize.Height -= (headerRect.Bottom - result.Top)
                        Else
                            ' For a bottom header only the height shrinks, by the distance from
                            ' the header's top edge to the content bottom. The origin stays put.
                            contentAreaSize.Height -= (result.Bottom - headerRect.Top)
                        End If
                    Else
                        ' Left and right headers trim the width the same way: a left header moves
                        ' the origin to the header's right edge, and a right header cuts off
                        ' everything from the header's left edge onward.
                        If (headerIsOnLeft) Then
                            contentAreaOrigin.X = headerRect.Right
                            contentAreaSize.Width -= (headerRect.Right - result.Left)
                        Else
                            contentAreaSize.Width -= (result.Right - headerRect.Left)
                        End If
                    End If

                    result = New Rectangle(contentAreaOrigin, contentAreaSize)
                End If

                ' ContentPadding is applied last, inside both the borders and the header, so it
                ' always measures from the visible content edge.
                result = Me.ContentPadding.AdjustRect(result, False)

                Return result

            End Get
        End Property


        ''' <summary>
        ''' Background images are not supported: the getter always returns Nothing, the setter
        ''' discards the value, and the attributes hide the property from the property grid and
        ''' IntelliSense.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                Return Nothing
            End Get
            Set(ByVal Value As Image)
                ' do nothing
            End Set
        End Property

        ''' <summary>
        ''' Always reports False and ignores assignments. It is hidden the same way as
        ''' BackgroundImage.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Property SupportThemes() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
                ' do nothing
            End Set
        End Property


        ''' <summary>
        ''' Changing the caption can change the header size and so the content area. The element
        ''' tree is rebuilt right away, not just dirtied, so the new header rectangle is available
        ''' to layout.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                ' Assigning the same text returns early, so no relayout and no Text notification
                ' happen.
                If String.Equals(value, Me.Text) Then
                    Return
                End If

                MyBase.Text = value

                ' During initialization the element work is skipped, because EndInit dirties and
                ' re-verifies the elements once everything has been loaded.
                If Not Me._isInitializing AndAlso Not Me.UIElement Is Nothing Then
                    Me.UIElement.DirtyChildElements(True)
                    Me.UIElement.VerifyChildElements(True)

                    ' An expandable group box may size itself to its header, so a caption change
                    ' also needs a full layout pass there.
                    If TypeOf Me Is UltraExpandableGroupBox Then
                        Me.PerformLayout()
                    End If
                End If

                ' The notification is raised even while initializing, so listeners see every
                ' actual text change.
                Me.NotifyPropChange(GroupBoxPropertyIds.Text)
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UIElement() As UltraGroupBoxUIElement
            Get
                ' TryCast returns Nothing instead of throwing when a derived control's element is
                ' some other type. Callers here check for Nothing before using it.
                Return TryCast(Me.ControlUIElement, UltraGroupBoxUIElement)
            End Get
        End Property

        Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
            Get
                ' The element is created on first use, and created again if the old one was
                ' disposed, so this getter always returns a live element.
                If (controlElement Is Nothing OrElse Me.controlElement.Disposed) Then
                    Me.controlElement = New UltraGroupBoxUIElement(Me)
                End If

                Return Me.controlElement
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                ' These are the size Windows Forms gives a newly created instance.
                Return New System.Drawing.Size(200, 110)
            End Get
        End Property

        ''' <summary>
        ''' Header size depends on the font, so the element tree is dirtied and a layout is run
        ''' before the base class raises FontChanged.
        ''' </summary>
        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            If Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements(False)
            End If

            Me.PerformLayout()

            MyBase.OnFontChanged(e)
        End Sub

        ''' <summary>
        ''' Every layout pass dirties the child elements so they are rebuilt at the new size. The
        ''' argument is true only when the control is in design mode.
        ''' </summary>
        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            If Me.UIElement IsNot Nothing Then
                Me.UIElement.DirtyChildElements(MyBase.DesignMode)
            End If
            MyBase.OnLayout(levent)
        End Sub

#End Region

#Region "Appearances"

        ''' <summary>
        ''' Works like ContentAreaAppearance, with its own holder: the holder is created lazily on
        ''' read and replaced only when ShouldUseNewAppearance allows it. Its values are merged by
        ''' ResolveAppearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraGroupBox_P_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                If (Me.appearanceHolder Is Nothing) Then
                    Me.appearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
                End If

                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If (GroupBoxUtil.ShouldUseNewAppearance(Me.appearanceHolder, Value)) Then
                    If (Me.appearanceHolder Is Nothing) Then
                        Me.appearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
                    End If
                    Me.appearanceHolder.Appearance = Value
                    Me.NotifyPropChange(GroupBoxPropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern as the other appearance resets: it acts only when an appearance
        ''' exists, then dirties elements, calls RefreshPanel and notifies listeners.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()

                If Not (Me.UIElement Is Nothing) Then
                    Me.UIElement.DirtyChildElements(True)
                End If

                Me.RefreshPanel()

                Me.NotifyPropChange(GroupBoxPropertyIds.Appearance)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' Becomes true only once an appearance has actually been assigned, not just
                ' because the getter created the holder.
                Return (Not Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property
        ''' <summary>
        ''' Found by name by the designer serializer. It needs both a real appearance and a holder
        ''' that reports serializable content.
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Holds the user's choice, which may be Default. Drawing and layout read
        ''' BorderStyleResolved instead.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_BorderStyle"), DefaultValue(GroupBoxBorderStyle.[Default]), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property BorderStyle() As GroupBoxBorderStyle
            Get
                Return Me.contentAreaBorderStyle
            End Get
            Set(ByVal Value As GroupBoxBorderStyle)

                ' Rejects values that are not defined in the enum before anything is stored.
                GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxBorderStyle), Value)

                If Me.contentAreaBorderStyle <> Value Then
                    Me.contentAreaBorderStyle = Value

                    ' IsExpanded is always true for a plain group box, so it takes the
                    ' dirty-and-verify branch. A collapsed expandable group box is resized through
                    ' RefreshControlSize instead, before its element is touched.
                    If Not Me._isInitializing Then
                        ' The expandable group box should be resized before the element is touched, 
                        ' so the correct bounds are used in RefreshControlSize.
                        If Not Me.IsExpanded Then
                            Me.RefreshControlSize()
                        Else
                            Me.ControlUIElement.DirtyChildElements(True)
                            Me.ControlUIElement.VerifyChildElements(True)
                        End If

                        ' we need to do a layout to normalize the overall size
                        Me.PerformLayout()
                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.BorderStyle)

                End If

            End Set
        End Property

        ''' <summary>
        ''' An explicit style wins. Default maps to Rectangular3D for Office2000, RectangularSolid
        ''' for Office2003 and VisualStudio2005, and Rounded for XP. Any other view style leaves it
        ''' at Default, for which BorderWidth is 0.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable ReadOnly Property BorderStyleResolved() As GroupBoxBorderStyle
            Get

                Dim style As GroupBoxBorderStyle = Me.BorderStyle

                If Not style = GroupBoxBorderStyle.Default Then
                    Return style
                End If

                Select Case Me.ViewStyle

                    Case GroupBoxViewStyle.Office2000
                        style = GroupBoxBorderStyle.Rectangular3D

                    Case GroupBoxViewStyle.Office2003, GroupBoxViewStyle.VisualStudio2005
                        style = GroupBoxBorderStyle.RectangularSolid

                    Case GroupBoxViewStyle.XP
                        style = GroupBoxBorderStyle.Rounded

                End Select

                Return style
            End Get
        End Property

        ''' <summary>
        ''' Caption alignment only moves the header contents, so the setter dirties the elements and
        ''' does not trigger a layout. ResolveHeaderAppearance turns this value into image and text
        ''' alignment.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_CaptionAlignment"), DefaultValue(GroupBoxCaptionAlignment.Near), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property CaptionAlignment() As GroupBoxCaptionAlignment
            Get
                Return Me._captionAlignment
            End Get
            Set(ByVal Value As GroupBoxCaptionAlignment)
                GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxCaptionAlignment), Value)

                If Me._captionAlignment <> Value Then
                    Me._captionAlignment = Value

                    If Not Me._isInitializing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.CaptionAlignment)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Header appearance is merged first in ResolveHeaderAppearance, so anything set here
        ''' overrides the view-style defaults, the transparent back color and the computed
        ''' alignments.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_HeaderAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property HeaderAppearance() As Infragistics.Win.AppearanceBase
            Get
                If (Me.headerAppearanceHolder Is Nothing) Then
                    Me.headerAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
                End If

                Return Me.headerAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As Infragistics.Win.AppearanceBase)
                If (GroupBoxUtil.ShouldUseNewAppearance(Me.headerAppearanceHolder, Value)) Then
                    If (Me.headerAppearanceHolder Is Nothing) Then
                        Me.headerAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
                    End If

                    Me.headerAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(GroupBoxPropertyIds.HeaderAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' This reset dirties the elements and notifies listeners, but it does not call
        ''' RefreshPanel.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHeaderAppearance()
            If Me.HasHeaderAppearance Then
                Me.headerAppearanceHolder.Reset()

                If Not (Me.UIElement Is Nothing) Then
                    Me.UIElement.DirtyChildElements(True)
                End If

                Me.NotifyPropChange(GroupBoxPropertyIds.HeaderAppearance)
            End If
        End Sub

        ''' <summary>
        ''' True only once a header appearance has been assigned to a created holder.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasHeaderAppearance() As Boolean
            Get
                Return (Not Me.headerAppearanceHolder Is Nothing) AndAlso Me.headerAppearanceHolder.HasAppearance
            End Get
        End Property
        Protected Function ShouldSerializeHeaderAppearance() As Boolean
            Return Me.HasHeaderAppearance AndAlso Me.headerAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' An invalid enum value is rejected before storing. During initialization, dirtying the
        ''' elements is left to EndInit.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_HeaderBorderStyle"), DefaultValue(UIElementBorderStyle.[Default]), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property HeaderBorderStyle() As UIElementBorderStyle
            Get
                Return Me._headerBorderStyle
            End Get
            Set(ByVal Value As Infragistics.Win.UIElementBorderStyle)

                GroupBoxUtil.ValidateEnumValue(GetType(UIElementBorderStyle), Value)

                If Me._headerBorderStyle <> Value Then
                    Me._headerBorderStyle = Value

                    If Not Me._isInitializing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.HeaderBorderStyle)
                End If

            End Set
        End Property

        ''' <summary>
        ''' The Office2003 and VisualStudio2005 view styles always get a solid header border,
        ''' whatever was set. Otherwise any nonzero setting is returned as is. The remaining value
        ''' becomes None for XP and Office2000, and is returned unchanged for any other view style.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HeaderBorderStyleResolved() As UIElementBorderStyle
            Get
                Dim borderStyle As UIElementBorderStyle = Me.HeaderBorderStyle
                Dim viewStyle As GroupBoxViewStyle = Me.ViewStyle

                ' Always draw a solid border in VisualStudio2005 and Office2003 modes
                If (viewStyle = GroupBoxViewStyle.VisualStudio2005 OrElse viewStyle = GroupBoxViewStyle.Office2003) Then
                    Return UIElementBorderStyle.Solid
                ElseIf Not borderStyle = 0 Then
                    Return borderStyle
                End If

                Select Case viewStyle
                    Case GroupBoxViewStyle.XP, GroupBoxViewStyle.Office2000
                        borderStyle = UIElementBorderStyle.None
                End Select

                Return borderStyle
            End Get
        End Property

        ''' <summary>
        ''' The position affects both header and content geometry. So, outside initialization, the
        ''' element is rebuilt or the control resized, listeners are notified, and then a layout
        ''' pass runs.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_HeaderPosition"), DefaultValue(GroupBoxHeaderPosition.[Default]), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property HeaderPosition() As GroupBoxHeaderPosition
            Get
                Return Me._headerPosition
            End Get
            Set(ByVal Value As GroupBoxHeaderPosition)

                GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxHeaderPosition), Value)

                If Me._headerPosition <> Value Then
                    Me._headerPosition = Value

                    If Not Me._isInitializing Then
                        ' The expandable group box should be resized before the element is touched, 
                        ' so the correct bounds are used in RefreshControlSize.
                        If Not Me.IsExpanded Then
                            Me.RefreshControlSize()
                        Else
                            Me.ControlUIElement.DirtyChildElements(True)
                            Me.ControlUIElement.VerifyChildElements(True)
                        End If

                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.HeaderPosition)

                    ' we need to do a layout to normalize the overall size
                    If Not Me._isInitializing Then Me.PerformLayout()
                End If
            End Set
        End Property

        ''' <summary>
        ''' An explicit position wins. Default becomes TopOnBorder for the four listed view styles
        ''' and stays Default for any other, which none of the HeaderIsOn* properties match.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable ReadOnly Property HeaderPositionResolved() As GroupBoxHeaderPosition
            Get
                Dim position As GroupBoxHeaderPosition = Me.HeaderPosition

                If Not position = GroupBoxHeaderPosition.[Default] Then
                    Return position
                End If

                Select Case Me.ViewStyle
                    Case GroupBoxViewStyle.XP, GroupBoxViewStyle.Office2000, GroupBoxViewStyle.Office2003, GroupBoxViewStyle.VisualStudio2005
                        position = GroupBoxHeaderPosition.TopOnBorder
                End Select

                Return position
            End Get
        End Property

        ''' <summary>
        ''' The view style feeds almost every resolved property: borders, header position, colors
        ''' and expansion indicator size. So a change rebuilds the element tree and relayouts, or,
        ''' for an expandable group box, resizes through RefreshControlSize.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_ViewStyle"), DefaultValue(GroupBoxViewStyle.XP), RefreshProperties(RefreshProperties.Repaint)> _
        Public Overridable Property ViewStyle() As GroupBoxViewStyle
            Get
                Return Me._viewStyle
            End Get
            Set(ByVal Value As GroupBoxViewStyle)

                GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxViewStyle), Value)

                If Me._viewStyle <> Value Then
                    Me._viewStyle = Value

                    If Not Me._isInitializing Then

                        If TypeOf Me Is UltraExpandableGroupBox Then
                            Me.RefreshControlSize()
                        Else
                            Me.ControlUIElement.DirtyChildElements(True)
                            Me.ControlUIElement.VerifyChildElements(True)

                            Me.PerformLayout()
                        End If

                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.ViewStyle)

                End If
            End Set
        End Property

#End Region

#Region "ResetContentPadding"

        ''' <summary>
        ''' ContentPadding creates its Margins on first access, so the Nothing check here always
        ''' passes. Resetting the margins zeroes the padding, and the element tree is dirtied so
        ''' DisplayRectangle is recalculated.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub ResetContentPadding()
            If Me.ContentPadding IsNot Nothing Then
                Me.ContentPadding.[Reset]()
                If Me.UIElement IsNot Nothing Then
                    Me.UIElement.DirtyChildElements(True)
                End If
            End If
        End Sub

#End Region

#Region "New Props and support: (Designer, Behavior and Appearance)"

        ''' <summary>
        ''' Read-only, with Content serialization, so the designer writes the individual margin
        ''' values instead of a new object. The Margins instance is created lazily with zero
        ''' padding, and its change event is wired to the shared handler so padding edits trigger a
        ''' layout.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_ContentPadding"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ContentPadding() As Infragistics.Win.Margins
            Get
                If (Me._contentPadding Is Nothing) Then
                    Me._contentPadding = New Margins(0, 0, 0, 0, False)
                    AddHandler Me._contentPadding.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._contentPadding
            End Get
        End Property
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeContentPadding() As Boolean
            ' Reading ContentPadding here creates the margins if needed, so this never sees
            ' Nothing.
            Return Me.ContentPadding.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Only affects left and right headers, through HeaderImageVAlignResolved and the text
        ''' alignment in ResolveHeaderAppearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGroupBox_P_VerticalTextOrientation"), DefaultValue(GroupBoxVerticalTextOrientation.[Default]), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property VerticalTextOrientation() As GroupBoxVerticalTextOrientation
            Get
                Return Me._verticalTextOrientation
            End Get
            Set(ByVal Value As GroupBoxVerticalTextOrientation)

                GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxVerticalTextOrientation), Value)

                If Me._verticalTextOrientation <> Value Then
                    Me._verticalTextOrientation = Value

                    If Not Me._isInitializing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.VerticalTextOrientation)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The field starts True, matching DefaultValue, so the designer serializes only a change
        ''' to False.
        ''' </summary>
        <DefaultValue(True), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraGroupBox_P_WrapText")> _
        Public Property WrapText() As Boolean
            Get
                Return Me._wrapText
            End Get
            Set(ByVal Value As Boolean)
                If Me._wrapText <> Value Then
                    Me._wrapText = Value

                    If Not Me._isInitializing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.WrapText)
                End If
            End Set
        End Property

        ''' <summary>
        ''' When False, ProcessMnemonic ignores access keys in the caption. The element tree is also
        ''' dirtied so the caption is redrawn.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraGroupBox_P_UseMnemonic"), DefaultValue(True)> _
        Public Property UseMnemonic() As Boolean
            Get
                Return Me._useMnemonic
            End Get
            Set(ByVal Value As Boolean)
                If Me._useMnemonic <> Value Then
                    Me._useMnemonic = Value

                    If Not Me._isInitializing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If

                    Me.NotifyPropChange(GroupBoxPropertyIds.UseMnemonic)
                End If
            End Set
        End Property

#End Region 'New Props and support: (Designer, Behavior and Appearance)

        ''' <summary>
        ''' Shadowed only to hide the inherited property from the property grid and IntelliSense.
        ''' Reads and writes go straight to the base class.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shadows Property FlatMode() As Boolean
            Get
                Return MyBase.FlatMode
            End Get
            Set(ByVal Value As Boolean)
                MyBase.FlatMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Hidden, with a default of False that matches the constructor, so a designer does not
        ''' serialize it.
        ''' </summary>
        <Browsable(False), DefaultValue(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shadows Property TabStop() As Boolean
            Get
                Return MyBase.TabStop
            End Get
            Set(ByVal Value As Boolean)
                MyBase.TabStop = Value
            End Set
        End Property

        ''' <summary>
        ''' The plain group box has no expansion indicator. Derived controls can override this to
        ''' report one.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Friend Overridable ReadOnly Property HasExpansionIndicator() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' One delegate is created and cached, so every AddHandler here and every RemoveHandler in
        ''' Dispose uses the same instance.
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If
                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        ''' <summary>
        ''' True only while RefreshControlSize is flipping Expanded back and forth. Derived controls
        ''' can read it to avoid raising expansion events for those internal toggles.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected ReadOnly Property SuppressExpansionEvents() As Boolean
            Get
                Return Me._suppressExpansionEvents
            End Get
        End Property

        ''' <summary>
        ''' Gives screen readers the caption as the name and a Grouping role, unless the control's
        ''' own accessibility properties say otherwise.
        ''' </summary>
        Protected Class GroupBoxAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            Private groupBox As UltraGroupBox

            Public Sub New(ByVal groupBox As UltraGroupBox)
                MyBase.New(groupBox)
                Me.groupBox = groupBox
            End Sub

            Public Overrides Property Name() As String
                Get
                    ' An explicit AccessibleName takes precedence. Otherwise the caption text is
                    ' reported, even when it is empty.
                    If Not Me.groupBox.AccessibleName Is Nothing Then
                        Return Me.groupBox.AccessibleName
                    End If

                    Return Me.groupBox.Text
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    ' If AccessibleRole was set on the control, the base role is used. Otherwise
                    ' the group box reports itself as a grouping.
                    If Me.groupBox.AccessibleRole <> AccessibleRole.Default Then
                        Return MyBase.Role
                    End If

                    Return AccessibleRole.Grouping
                End Get
            End Property
        End Class

#Region "AboutBox"

        ''' <summary>
        ''' Design-time only. The getter always returns Nothing. The editor attribute opens the
        ''' about dialog from the property grid, and the parenthesized name keeps the entry at the
        ''' top of the list.
        ''' </summary>
        <LocalizedDescription("LD_UltraGroupBox_P_About"), LocalizedCategory("LC_Design")> _
        <EditorAttribute(GetType(Infragistics.Shared.AboutDialogEditor), GetType(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Never)> _
        <MergableProperty(False), DesignOnly(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <ParenthesizePropertyName(True)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property

#End Region 'AboutBox

#Region "Data"

        ''' <summary>
        ''' The three appearance holders stay Nothing until their property is first read or
        ''' assigned. The Has* properties rely on that to tell an assigned appearance from an absent
        ''' one.
        ''' </summary>
        Private appearanceHolder As AppearanceHolder = Nothing
        Private _captionAlignment As GroupBoxCaptionAlignment = GroupBoxCaptionAlignment.Near
        Private contentAreaAppearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' Holds the raw BorderStyle setting, which may be Default. Callers that need a drawable
        ''' style use BorderStyleResolved.
        ''' </summary>
        Private contentAreaBorderStyle As GroupBoxBorderStyle = GroupBoxBorderStyle.[Default]
        Private _contentPadding As Margins = Nothing
        Private controlElement As UltraGroupBoxUIElement = Nothing
        Private headerAppearanceHolder As AppearanceHolder = Nothing
        Private _headerBorderStyle As UIElementBorderStyle = UIElementBorderStyle.[Default]
        Private _headerPosition As GroupBoxHeaderPosition = GroupBoxHeaderPosition.[Default]
        ''' <summary>
        ''' While True, property setters skip element and layout work but still raise notifications.
        ''' It is set by BeginInit and cleared in EndInit.
        ''' </summary>
        Private _isInitializing As Boolean = False
        ''' <summary>
        ''' Friend so other types in the assembly can reach the license validated in the
        ''' constructor. Dispose releases it and sets it back to Nothing.
        ''' </summary>
        Friend license As Infragistics.Shared.UltraLicense = Nothing
        Private _useMnemonic As Boolean = True
        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing
        Private _verticalTextOrientation As GroupBoxVerticalTextOrientation = GroupBoxVerticalTextOrientation.[Default]
        ''' <summary>
        ''' Starts as XP to match the DefaultValue on ViewStyle. Together with Default border style
        ''' and Default header position, this gives a rounded border with the header on the top
        ''' border.
        ''' </summary>
        Private _viewStyle As GroupBoxViewStyle = GroupBoxViewStyle.XP
        Private _wrapText As Boolean = True

        Private _suppressExpansionEvents As Boolean = False

#End Region

#Region "Dispose"

        ''' <summary>
        ''' Each holder and the padding is detached from the shared handler before the reference is
        ''' dropped. Then the element is disposed, if it is still live, and the license is released.
        ''' All of this happens only on explicit disposal, and the base class is always called last.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then
                If (Not Me.appearanceHolder Is Nothing) Then
                    RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.appearanceHolder = Nothing
                End If

                If (Not Me.contentAreaAppearanceHolder Is Nothing) Then
                    RemoveHandler Me.contentAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.contentAreaAppearanceHolder = Nothing
                End If

                ' Margins that were already disposed are left alone and the field keeps its
                ' reference. Only live padding is unhooked and cleared.
                If (Not Me._contentPadding Is Nothing AndAlso Not Me._contentPadding.Disposed) Then
                    RemoveHandler Me._contentPadding.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._contentPadding = Nothing
                End If

                If (Not Me.controlElement Is Nothing AndAlso Not Me.controlElement.Disposed) Then
                    Me.controlElement.Dispose()
                    Me.controlElement = Nothing
                End If

                If (Not Me.headerAppearanceHolder Is Nothing) Then
                    RemoveHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.headerAppearanceHolder = Nothing
                End If

                If Not Me.license Is Nothing Then
                    Me.license.Dispose()
                    Me.license = Nothing
                End If

            End If

            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region "Event handlers"



        ''' <summary>
        ''' Outside initialization, every nested change dirties the element tree. Padding changes
        ''' also relayout, because DisplayRectangle moves, and appearance changes call the
        ''' RefreshPanel hook. The change is always forwarded through NotifyPropChange with the
        ''' original property id and trigger, even during initialization.
        ''' </summary>
        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            If Not Me.IsInitializing Then
                Me.UIElement.DirtyChildElements(True)

                If propChangeInfo.Source Is Me.ContentPadding Then
                    Me.PerformLayout()

                End If

                If TypeOf propChangeInfo.Source Is AppearanceBase Then
                    Me.RefreshPanel()
                End If
            End If

            Me.NotifyPropChange(propChangeInfo.PropId, propChangeInfo.Trigger)
        End Sub

        ''' <summary>
        ''' Access keys are ignored when mnemonics are off, or when the control is disabled or
        ''' hidden. Control.IsMnemonic checks whether the character follows an ampersand in the
        ''' caption.
        ''' </summary>
        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            If Not Me.UseMnemonic OrElse Not MyBase.Enabled OrElse Not MyBase.Visible Then
                Return False
            End If
            If IsMnemonic(charCode, Me.Text) Then
                ' The permission is asserted for the focus change. Searching from the group box
                ' itself moves focus forward into its first selectable nested child, without
                ' wrapping. A SecurityException is swallowed, and the key still counts as handled.
                Dim uIPermission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
                Try
                    uIPermission.Assert()
                    MyBase.SelectNextControl(Me, True, False, True, False)
                Catch ex As SecurityException
                End Try
                Return True
            End If
            Return False
        End Function

#End Region

#Region "Operations"

        ''' <summary>
        ''' An empty overridable hook. It is called after appearance resets and appearance changes
        ''' so derived controls can repaint extra content.
        ''' </summary>
        Protected Overridable Sub RefreshPanel()
        End Sub

        ''' <summary>
        ''' Does nothing for a plain group box or during initialization. For an expandable group
        ''' box, Expanded is flipped twice with expansion events suppressed, so it ends in its
        ''' original state but recalculates its size from the current styles.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Sub RefreshControlSize()

            If Me._isInitializing Then Return

            Dim group As UltraExpandableGroupBox = TryCast(Me, UltraExpandableGroupBox)

            If group IsNot Nothing Then
                Me._suppressExpansionEvents = True
                group.Expanded = Not group.Expanded
                group.Expanded = Not group.Expanded
                Me._suppressExpansionEvents = False
            End If

        End Sub

#End Region

#Region "Private Properties"

        ''' <summary>
        ''' True for the three Header* styles, checked on the resolved style, which draw only the
        ''' border on the header's side.
        ''' </summary>
        Friend ReadOnly Property BordersAreHeaderOnly() As Boolean
            Get
                Dim borderStyle As GroupBoxBorderStyle = Me.BorderStyleResolved

                Return borderStyle = GroupBoxBorderStyle.Header3D OrElse borderStyle = GroupBoxBorderStyle.HeaderDoubleSolid OrElse borderStyle = GroupBoxBorderStyle.HeaderSolid
            End Get
        End Property

        ''' <summary>
        ''' True for the three Parallel* styles, which draw the two borders running alongside the
        ''' header.
        ''' </summary>
        Friend ReadOnly Property BordersAreParallel() As Boolean
            Get
                Dim borderStyle As GroupBoxBorderStyle = Me.BorderStyleResolved
                Return borderStyle = GroupBoxBorderStyle.Parallel3D OrElse borderStyle = GroupBoxBorderStyle.ParallelDoubleSolid OrElse borderStyle = GroupBoxBorderStyle.ParallelSolid
            End Get
        End Property

        ''' <summary>
        ''' Covers the five Rectangular* styles, including Inset and Raised, but not Rounded, which
        ''' DisplayRectangle handles separately.
        ''' </summary>
        Friend ReadOnly Property BordersAreRectangular() As Boolean
            Get
                Dim borderStyle As GroupBoxBorderStyle = Me.BorderStyleResolved
                Return borderStyle = GroupBoxBorderStyle.Rectangular3D OrElse borderStyle = GroupBoxBorderStyle.RectangularDoubleSolid OrElse _
                       borderStyle = GroupBoxBorderStyle.RectangularInset OrElse borderStyle = GroupBoxBorderStyle.RectangularRaised OrElse _
                       borderStyle = GroupBoxBorderStyle.RectangularSolid
            End Get
        End Property
        ''' <summary>
        ''' Reads the raw BorderStyle. An explicit Rounded, or Default under the XP view style, both
        ''' count. This is exactly when BorderStyleResolved gives Rounded.
        ''' </summary>
        Friend ReadOnly Property BordersAreRoundedWhenExpanded() As Boolean
            Get
                Return Me.BorderStyle = GroupBoxBorderStyle.Rounded OrElse (Me.BorderStyle = GroupBoxBorderStyle.[Default] AndAlso Me.ViewStyle = GroupBoxViewStyle.XP)
            End Get
        End Property

        ''' <summary>
        ''' Widths in pixels: 1 for solid, 2 for 3D, Inset, Raised and Rounded, and 3 for double
        ''' solid. None, and any unlisted style such as an unresolved Default, give 0.
        ''' </summary>
        Friend ReadOnly Property BorderWidth() As Integer
            Get
                Dim width As Integer = 0
                Select Case Me.BorderStyleResolved
                    Case GroupBoxBorderStyle.None
                        width = 0

                    Case GroupBoxBorderStyle.HeaderSolid, GroupBoxBorderStyle.ParallelSolid, GroupBoxBorderStyle.RectangularSolid
                        width = 1

                    Case GroupBoxBorderStyle.Header3D, GroupBoxBorderStyle.Parallel3D, GroupBoxBorderStyle.Rectangular3D
                        width = 2

                    Case GroupBoxBorderStyle.HeaderDoubleSolid, GroupBoxBorderStyle.ParallelDoubleSolid, GroupBoxBorderStyle.RectangularDoubleSolid
                        width = 3

                    Case GroupBoxBorderStyle.RectangularInset, GroupBoxBorderStyle.RectangularRaised
                        width = 2

                    Case GroupBoxBorderStyle.Rounded
                        width = 2

                End Select

                Return width
            End Get
        End Property

        ''' <summary>
        ''' A rounded border puts the indicator flush against the border. Every other style leaves a
        ''' 2-pixel gap.
        ''' </summary>
        Friend ReadOnly Property ExpansionIndicatorOffsetFromBorder() As Integer
            Get
                Return If(Me.BordersAreRoundedWhenExpanded, 0, 2)
            End Get
        End Property

        Friend ReadOnly Property ExpansionIndicatorOffsetFromCaption() As Integer
            Get
                Return 2
            End Get
        End Property

        ''' <summary>
        ''' Office2000, or a view style whose underlying value is zero, gets 17 by 17. Office2003
        ''' gets 18 by 18, and every other style gets 13 wide by 16 high.
        ''' </summary>
        Friend ReadOnly Property ExpansionIndicatorSize() As System.Drawing.Size
            Get
                ' These sizes need to match what they are in other controls using this functionality in themes.
                If Me.ViewStyle = GroupBoxViewStyle.Office2000 OrElse Me.ViewStyle = 0 Then
                    Return New Size(17, 17)
                ElseIf Me.ViewStyle = GroupBoxViewStyle.Office2003 Then
                    Return New Size(18, 18)
                Else
                    Return New Size(13, 16)
                End If
            End Get
        End Property

        Friend ReadOnly Property HasCaptionText() As Boolean
            Get
                ' A missing caption and a caption of only whitespace both count as no caption,
                ' because the text is trimmed before its length is checked.
                If Me.Text Is Nothing Then

                    Return False
                End If

                Return Me.Text.Trim.Length > 0
            End Get
        End Property

        ''' <summary>
        ''' Top and bottom headers center images vertically. Vertical headers put the image at the
        ''' bottom when the text runs upward: on the left, any orientation except TopToBottom; on
        ''' the right, only BottomToTop. Otherwise the image goes at the top.
        ''' </summary>
        Friend ReadOnly Property HeaderImageVAlignResolved() As VAlign
            Get
                If Me.HeaderIsHorizontal Then
                    Return Infragistics.Win.VAlign.Middle
                End If

                ' vertical header

                Dim vAlign As VAlign = Infragistics.Win.VAlign.Top

                If Me.HeaderIsOnLeft AndAlso Me.VerticalTextOrientation <> GroupBoxVerticalTextOrientation.TopToBottom Then
                    vAlign = Infragistics.Win.VAlign.Bottom
                End If

                If Me.HeaderIsOnRight AndAlso Me._verticalTextOrientation = GroupBoxVerticalTextOrientation.BottomToTop Then
                    vAlign = Infragistics.Win.VAlign.Bottom
                End If

                Return vAlign
            End Get
        End Property

        ''' <summary>
        ''' The checks run in order. None gives 0. Rounded gives 0 under Office2003 or
        ''' VisualStudio2005 and 3 otherwise. RectangularSolid under those two view styles gives 1,
        ''' which is what their Default border resolves to. Any other style gives 2 for a top or
        ''' bottom header and 3 for a side header.
        ''' </summary>
        Friend ReadOnly Property HeaderInsideBorderOffset() As Integer
            Get
                Dim isOffice2003Style As Boolean = Me.ViewStyle = GroupBoxViewStyle.Office2003 OrElse Me.ViewStyle = GroupBoxViewStyle.VisualStudio2005

                If Me.BorderStyleResolved = GroupBoxBorderStyle.None Then Return 0

                If Me.BorderStyleResolved = GroupBoxBorderStyle.Rounded Then
                    If (isOffice2003Style) Then
                        Return 0
                    Else
                        Return 3
                    End If
                End If

                If isOffice2003Style AndAlso Me.BorderStyleResolved = GroupBoxBorderStyle.RectangularSolid Then Return 1

                If Not Me.HeaderIsVertical Then Return 2

                Return 3
            End Get
        End Property

        Friend ReadOnly Property HeaderIsHorizontal() As Boolean
            Get
                Return Me.HeaderIsOnBottom OrElse Me.HeaderIsOnTop
            End Get
        End Property

        ''' <summary>
        ''' The next six properties classify HeaderPositionResolved by group or by side. An
        ''' unresolved Default matches none of them.
        ''' </summary>
        Friend ReadOnly Property HeaderIsInsideBorder() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.BottomInsideBorder, _
                         GroupBoxHeaderPosition.LeftInsideBorder, GroupBoxHeaderPosition.RightInsideBorder, _
                         GroupBoxHeaderPosition.TopInsideBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsOnBorder() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.BottomOnBorder, _
                         GroupBoxHeaderPosition.LeftOnBorder, GroupBoxHeaderPosition.RightOnBorder, _
                         GroupBoxHeaderPosition.TopOnBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsOnBottom() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.BottomInsideBorder, _
                         GroupBoxHeaderPosition.BottomOnBorder, GroupBoxHeaderPosition.BottomOutsideBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsOnLeft() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.LeftInsideBorder, _
                         GroupBoxHeaderPosition.LeftOnBorder, GroupBoxHeaderPosition.LeftOutsideBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsOnRight() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.RightInsideBorder, _
                         GroupBoxHeaderPosition.RightOnBorder, GroupBoxHeaderPosition.RightOutsideBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsOnTop() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.TopInsideBorder, _
                         GroupBoxHeaderPosition.TopOnBorder, GroupBoxHeaderPosition.TopOutsideBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsOutsideBorder() As Boolean
            Get
                Select Case Me.HeaderPositionResolved
                    Case GroupBoxHeaderPosition.BottomOutsideBorder, _
                         GroupBoxHeaderPosition.LeftOutsideBorder, GroupBoxHeaderPosition.RightOutsideBorder, _
                         GroupBoxHeaderPosition.TopOutsideBorder

                        Return True
                End Select

                Return False
            End Get
        End Property

        Friend ReadOnly Property HeaderIsVertical() As Boolean
            Get
                Return Not Me.HeaderIsHorizontal
            End Get
        End Property

        Friend ReadOnly Property HeaderOutsideBorderOffset() As Integer
            Get
                Return 2
            End Get
        End Property

        ''' <summary>
        ''' Every non-rounded border makes the header span the full content width. Office2003 and
        ''' VisualStudio2005 keep it spanning even when the border is rounded.
        ''' </summary>
        Friend ReadOnly Property HeaderSpansEntireContentArea() As Boolean
            Get
                Return Not Me.BordersAreRoundedWhenExpanded OrElse Me.ViewStyle = GroupBoxViewStyle.Office2003 OrElse Me.ViewStyle = GroupBoxViewStyle.VisualStudio2005
            End Get
        End Property

        ''' <summary>
        ''' Rounded borders get 2 pixels. Spanning headers under Office2003 or VisualStudio2005 get
        ''' 0, and so does any header inside the border. Everything else gets
        ''' GroupBoxUtil.CaptionOffset.
        ''' </summary>
        Friend ReadOnly Property InsideHeaderCaptionPadding() As Integer
            Get
                ' pad rounded border style groupboxes
                If Me.BordersAreRoundedWhenExpanded Then
                    Return 2
                End If

                ' Since these views don't display leading/trailing spaces for the caption
                ' we can position it close to the edge
                '
                If Me.HeaderSpansEntireContentArea Then
                    If Me.ViewStyle = GroupBoxViewStyle.Office2003 OrElse Me.ViewStyle = GroupBoxViewStyle.VisualStudio2005 Then
                        Return 0
                    End If

                End If

                If Me.HeaderIsInsideBorder Then
                    Return 0
                End If

                Return GroupBoxUtil.CaptionOffset
            End Get
        End Property

        ''' <summary>
        ''' A non-expandable group box always counts as expanded. BorderStyle and HeaderPosition
        ''' rely on this so that a plain group box never goes through RefreshControlSize.
        ''' </summary>
        Friend ReadOnly Property IsExpanded() As Boolean
            Get
                'If this is not an expandable group return true
                If Not TypeOf Me Is UltraExpandableGroupBox Then Return True

                Return DirectCast(Me, UltraExpandableGroupBox).Expanded
            End Get
        End Property

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        ''' <summary>
        ''' Friend so the ISupportInitialize methods and other types in the assembly can toggle
        ''' initialization directly.
        ''' </summary>
        Friend Property IsInitializing() As Boolean
            Get
                Return Me._isInitializing
            End Get
            Set(ByVal value As Boolean)
                Me._isInitializing = value
            End Set
        End Property

        ''' <summary>
        ''' Headers that do not span the content area are set off from it by CaptionOffset. Spanning
        ''' headers sit flush.
        ''' </summary>
        Friend ReadOnly Property OutsideHeaderSpacing() As Integer
            Get
                If Not Me.HeaderSpansEntireContentArea Then
                    Return GroupBoxUtil.CaptionOffset
                End If

                Return 0
            End Get
        End Property

#End Region

#Region "Resolve appearances"

        ''' <summary>
        ''' Only the user's overall Appearance is merged here. No view-style defaults are added for
        ''' the control as a whole.
        ''' </summary>
        Friend Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.Appearance.MergeData(appearance, requestedProps)
        End Sub

        Friend Sub ResolveContentAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The user's content-area appearance is merged first. The view-style resolver then
            ' fills only requested properties that are still unset, so user values always win.
            Me.ContentAreaAppearance.MergeData(appearance, requestedProps)

            ' resolve based on view style
            '
            Select Case Me.ViewStyle

                Case GroupBoxViewStyle.Office2003
                    ResolveOffice2003ContentAreaAppearance(appearance, requestedProps)

                Case GroupBoxViewStyle.Office2000
                    ResolveOffice2000ContentAreaAppearance(appearance, requestedProps)

                Case GroupBoxViewStyle.VisualStudio2005
                    ResolveVisualStudio2005ContentAreaAppearance(appearance, requestedProps)

                Case GroupBoxViewStyle.XP
                    ResolveXPContentAreaAppearance(appearance, requestedProps)

            End Select

        End Sub

        ''' <summary>
        ''' Resolution runs in this order: the user's header appearance, then view-style defaults,
        ''' then a transparent back color, then the alignments. Each step fills a property only if
        ''' it is requested and still unset, and clears its request bit so later steps and the
        ''' caller skip it.
        ''' </summary>
        Friend Overridable Sub ResolveHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.HeaderAppearance.MergeData(appearance, requestedProps)

            ' resolved defaults based on view style
            '
            Select Case Me.ViewStyle
                Case GroupBoxViewStyle.Office2003
                    ResolveOffice2003HeaderAppearance(appearance, requestedProps)

                Case GroupBoxViewStyle.Office2000
                    ResolveOffice2000HeaderAppearance(appearance, requestedProps)

                Case GroupBoxViewStyle.VisualStudio2005
                    ResolveVisualStudio2005HeaderAppearance(appearance, requestedProps)

                Case GroupBoxViewStyle.XP
                    ResolveXPHeaderAppearance(appearance, requestedProps)

            End Select

            ' set BackgroundTransparent to true if BackColor is 
            ' Transparent ( this prevents caption shadow from 
            ' behind text from being erased when animating )
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then

                appearance.BackColor = System.Drawing.Color.Transparent
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

            ' resolve alignment based on text string size and orientation
            '
            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then

                Dim halign As Infragistics.Win.HAlign
                If Me.HeaderIsHorizontal Then
                    If Me.CaptionAlignment = GroupBoxCaptionAlignment.Near Then
                        halign = Infragistics.Win.HAlign.Left
                    ElseIf Me.CaptionAlignment = GroupBoxCaptionAlignment.Center Then
                        halign = Infragistics.Win.HAlign.Center
                    Else
                        halign = Infragistics.Win.HAlign.Right
                    End If
                Else
                    halign = Infragistics.Win.HAlign.Center
                End If

                appearance.ImageHAlign = halign
                requestedProps = requestedProps And (Not AppearancePropFlags.ImageHAlign)
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then

                appearance.ImageVAlign = Me.HeaderImageVAlignResolved
                requestedProps = requestedProps And (Not AppearancePropFlags.ImageVAlign)
            End If

            ' Horizontal text follows CaptionAlignment only when ShouldHonorHeaderTextHAlign
            ' agrees. For example, a 10-point bold caption is centered whatever CaptionAlignment
            ' says, while a 12-point bold one is honored. Side headers are always centered
            ' horizontally.
            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then

                Dim halign As Infragistics.Win.HAlign
                If Me.HeaderIsHorizontal AndAlso Me.ShouldHonorHeaderTextHAlign(appearance) Then
                    If Me.CaptionAlignment = GroupBoxCaptionAlignment.Near Then
                        halign = Infragistics.Win.HAlign.Left
                    ElseIf Me.CaptionAlignment = GroupBoxCaptionAlignment.Center Then
                        halign = Infragistics.Win.HAlign.Center
                    Else
                        halign = Infragistics.Win.HAlign.Right
                    End If
                Else
                    halign = Infragistics.Win.HAlign.Center
                End If

                appearance.TextHAlign = halign
                requestedProps = requestedProps And (Not AppearancePropFlags.TextHAlign)
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then

                Dim valign As Infragistics.Win.VAlign
                ' For side headers, CaptionAlignment maps to a vertical position that depends on
                ' text direction. On the left, Near is Top only for TopToBottom text, and Bottom
                ' otherwise. On the right, Near is Bottom only for BottomToTop text. Center is
                ' always Middle, and Far is the opposite of Near. Top and bottom headers are
                ' vertically centered.
                If Me.HeaderIsVertical Then
                    If Me.HeaderIsOnLeft Then
                        If Me.CaptionAlignment = GroupBoxCaptionAlignment.Near Then
                            If Me.VerticalTextOrientation = GroupBoxVerticalTextOrientation.TopToBottom Then
                                valign = Infragistics.Win.VAlign.Top
                            Else
                                valign = Infragistics.Win.VAlign.Bottom
                            End If
                        ElseIf Me.CaptionAlignment = GroupBoxCaptionAlignment.Center Then
                            valign = Infragistics.Win.VAlign.Middle
                        Else
                            If Me.VerticalTextOrientation = GroupBoxVerticalTextOrientation.TopToBottom Then
                                valign = Infragistics.Win.VAlign.Bottom
                            Else
                                valign = Infragistics.Win.VAlign.Top
                            End If
                        End If
                    Else
                        If Me.CaptionAlignment = GroupBoxCaptionAlignment.Near Then
                            If Me.VerticalTextOrientation = GroupBoxVerticalTextOrientation.BottomToTop Then
                                valign = Infragistics.Win.VAlign.Bottom
                            Else
                                valign = Infragistics.Win.VAlign.Top
                            End If
                        ElseIf Me.CaptionAlignment = GroupBoxCaptionAlignment.Center Then
                            valign = Infragistics.Win.VAlign.Middle
                        Else
                            If Me.VerticalTextOrientation = GroupBoxVerticalTextOrientation.BottomToTop Then
                                valign = Infragistics.Win.VAlign.Top
                            Else
                                valign = Infragistics.Win.VAlign.Bottom
                            End If
                        End If
                    End If
                Else
                    valign = Infragistics.Win.VAlign.Middle
                End If

                appearance.TextVAlign = valign
                requestedProps = requestedProps And (Not AppearancePropFlags.TextVAlign)
            End If
        End Sub

        ''' <summary>
        ''' Vertical headers always return True. A horizontal caption that is bold, either in the
        ''' appearance or in the control font, is honored only at 12 points or larger. Non-bold
        ''' captions are always honored.
        ''' </summary>
        Friend Function ShouldHonorHeaderTextHAlign(ByRef appData As AppearanceData) As Boolean
            If Me.HeaderIsVertical Then
                Return True
            End If

            Dim isBold As Boolean = appData.FontData.Bold = DefaultableBoolean.True OrElse Me.Font.Bold
            Dim is12Point As Boolean = appData.FontData.SizeInPoints >= 12 OrElse Me.Font.Size >= 12

            If isBold Then
                Return is12Point
            End If
            Return True
        End Function

#End Region

        ''' <summary>
        ''' Office2000 fills an unset border color with ControlDark and an unset 3D base color with
        ''' Control. The back color is left to later resolution.
        ''' </summary>
        Friend Sub ResolveOffice2000ContentAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) Then
                appearance.BorderColor = System.Drawing.SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If


            If ((requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase)) Then
                appearance.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If
        End Sub

        ''' <summary>
        ''' Office2003 content defaults to a white background. The border color is resolved to
        ''' Color.Empty and its request bit cleared, so nothing later fills it in and the border
        ''' images are keyed off the resolved background.
        ''' </summary>
        Friend Sub ResolveOffice2003ContentAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then
                appearance.BackColor = Color.White
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            ' don't set border colors so the images are correctly keyed off the resolved background color
            If ((requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) Then
                appearance.BorderColor = Color.Empty
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If


            If ((requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase)) Then
                appearance.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If
        End Sub

        ''' <summary>
        ''' Header gradient colors come from the library's Office2003 color table. The gradient runs
        ''' at right angles to the header's length: vertical for top and bottom headers, horizontal
        ''' for side headers.
        ''' </summary>
        Private Sub ResolveOffice2003HeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BackColor) <> 0) AndAlso (Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then
                appearance.BackColor = Office2003ColorTable.Colors.OutlookNavPaneLabelItemGradientLight
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If ((requestedProps And AppearancePropFlags.BackColor2) <> 0) AndAlso (Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2)) Then
                appearance.BackColor2 = Office2003ColorTable.Colors.OutlookNavPaneLabelItemGradientDark
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If ((requestedProps And AppearancePropFlags.BackGradientStyle) <> 0) AndAlso (Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle)) Then

                If Me.HeaderIsHorizontal Then
                    appearance.BackGradientStyle = GradientStyle.Vertical
                Else
                    appearance.BackGradientStyle = GradientStyle.Horizontal
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If

            If ((requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        ''' <summary>
        ''' Only the border color and fore color are filled here. The back color is resolved later
        ''' in ResolveHeaderAppearance, which makes it Transparent.
        ''' </summary>
        Private Sub ResolveOffice2000HeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If ((requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) Then
                appearance.BorderColor = System.Drawing.SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            ' Set the foreground to the default still, even though not
            ' relevant for this style
            '
            If ((requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) Then
                appearance.ForeColor = System.Drawing.SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        ''' <summary>
        ''' The content area gets a backward-diagonal gradient from the dark to the light toolbar
        ''' color. The header below uses the same two colors in the other order.
        ''' </summary>
        Friend Sub ResolveVisualStudio2005ContentAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then
                appearance.BackColor = VisualStudio2005ColorTable.Colors.ToolbarGradientDark
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If ((requestedProps And AppearancePropFlags.BackColor2) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2)) Then
                appearance.BackColor2 = VisualStudio2005ColorTable.Colors.ToolbarGradientLight
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If ((requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle)) Then
                appearance.BackGradientStyle = GradientStyle.BackwardDiagonal
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If

            If ((requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase)) Then
                appearance.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If
        End Sub

        ''' <summary>
        ''' Header gradient direction follows the header's orientation, as in the Office2003
        ''' resolver, starting from the light toolbar color.
        ''' </summary>
        Private Sub ResolveVisualStudio2005HeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then
                appearance.BackColor = VisualStudio2005ColorTable.Colors.ToolbarGradientLight
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If ((requestedProps And AppearancePropFlags.BackColor2) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2)) Then
                appearance.BackColor2 = VisualStudio2005ColorTable.Colors.ToolbarGradientDark
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If ((requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle)) Then
                If Me.HeaderIsHorizontal Then
                    appearance.BackGradientStyle = GradientStyle.Vertical
                Else
                    appearance.BackGradientStyle = GradientStyle.Horizontal
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If

            If ((requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        ''' <summary>
        ''' The XP border color comes from the current theme. ControlDark is used when the theme
        ''' reports an empty color.
        ''' </summary>
        Friend Sub ResolveXPContentAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) Then

                Dim borderColor As Color = XPThemes.Button.GroupBoxBorderColor
                If borderColor.IsEmpty Then borderColor = SystemColors.ControlDark

                appearance.BorderColor = borderColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor

            End If


            If ((requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase)) Then
                appearance.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase

            End If
        End Sub

        ''' <summary>
        ''' Header border and text colors also come from the theme, falling back to ControlDark and
        ''' ControlText when the theme gives an empty color.
        ''' </summary>
        Private Sub ResolveXPHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If ((requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) Then
                Dim borderColor As Color = XPThemes.Button.GroupBoxBorderColor
                If borderColor.IsEmpty Then borderColor = SystemColors.ControlDark
                appearance.BorderColor = borderColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If ((requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) Then
                Dim foreColor As Color = XPThemes.Button.GroupBoxTextColor
                If foreColor.IsEmpty Then foreColor = SystemColors.ControlText
                appearance.ForeColor = foreColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

#Region "ISupportInitialization Interface"

        ''' <summary>
        ''' Raised at the start of initialization.
        ''' </summary>
        Protected Overridable Sub OnBeginInit()
        End Sub

        ''' <summary>
        ''' Sets the initialization flag before the OnBeginInit hook, so property assignments made
        ''' during loading only store values and notify.
        ''' </summary>
        Private Sub ComponentModel_ISupportInitialize_BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            Me.IsInitializing = True
            Me.OnBeginInit()
        End Sub

        ''' <summary>
        ''' Raised at the end of initialization.
        ''' </summary>
        Protected Overridable Sub OnEndInit()
        End Sub

        ''' <summary>
        ''' The flag must be cleared before RefreshControlSize, which returns immediately while
        ''' initializing. It is cleared again below so it is also reset when no element exists. The
        ''' element is rebuilt once to pick up every value loaded during initialization.
        ''' </summary>
        Private Sub ComponentModel_ISupportInitialize_EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ' Dirty element so it picks up the designer view style
            If Me.UIElement IsNot Nothing Then

                Me.UIElement.DirtyChildElements()
                Me.UIElement.VerifyChildElements()

                Me.IsInitializing = False
                Me.RefreshControlSize()

            End If

            Me.IsInitializing = False
            Me.OnEndInit()
        End Sub

#End Region

#Region "Accessibility Related"

        ''' <summary>
        ''' Supplies the GroupBoxAccessibleObject so accessibility clients get the caption-based
        ''' name and the grouping role.
        ''' </summary>
        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New GroupBoxAccessibleObject(Me)
        End Function

#End Region

#Region "IUltraLicensedComponent Members"

        ''' <summary>
        ''' Returns the license obtained in the constructor. After Dispose it is Nothing.
        ''' </summary>
        Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

#End Region

    End Class
End Namespace
