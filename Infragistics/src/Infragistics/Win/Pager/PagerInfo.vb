' Holds the settings of a pager editor and turns them into layout, scrolling and drawing
' decisions. Assigning ContentControl links this object to a content control: orientation and
' position are copied into it, its ControlToScroll becomes Control, and its position, control and
' maximum-position events are handled here. Scroll buttons and the content area get their
' appearance through a layered chain: a callback, then a user appearance, then built-in defaults.
' Each property setter goes through NotifyPropChange into OnObjectPropChanged, which marks the UI
' elements of ActiveElement dirty. ActiveElement must be set before the resolved styles and
' element dirtying have anything to work with.
#Region "Using directives"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports System.Drawing.Design

#End Region ' Using directives

Namespace Infragistics.Win.Pager
    ''' <summary>
    ''' An object that is used to initially configure the <see cref="UltraPagerEditor"/>
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class PagerInfo
        Inherits Infragistics.Shared.SubObjectBase

#Region "Const(ants)"
        Private Const AutoScrollDefault As Boolean = True
        Private Const OrientationDefault As System.Windows.Forms.Orientation = System.Windows.Forms.Orientation.Vertical
        ''' <summary>
        ''' -1 means the extent was never set. ButtonExtentResolved raises any value below
        ''' MinimumButtonExtent, so -1 resolves to 10.
        ''' </summary>
        Private Const ButtonExtentDefault As Integer = -1
        ''' <summary>
        ''' -1 means no explicit increment. ScrollIncrementResolved then uses ButtonExtentResolved,
        ''' so each click moves by one button width.
        ''' </summary>
        Private Const ScrollIncrementDefault As Integer = -1
        Private Const PositionDefault As Integer = 0
        Private Const DisplayStyleDefault As PagerDisplayStyle = PagerDisplayStyle.Office2003

        ''' <summary>
        ''' Floor for the resolved button extent. The default -1, 0 and any other value below 10 all
        ''' resolve to 10.
        ''' </summary>
        Private Const MinimumButtonExtent As Integer = 10

#End Region ' Const(ants)

#Region "Member Variables"

        ''' <summary>
        ''' The backing fields start at the constants above, so ShouldSerialize can tell a changed
        ''' value by comparing each field with its constant.
        ''' </summary>
        Private _autoScroll As Boolean = AutoScrollDefault
        ''' <summary>
        ''' Taken from ContentControl.ControlToScroll. While it is Nothing, SetPosition stores
        ''' values without clamping and IsScrollButtonVisible returns False.
        ''' </summary>
        Private _control As System.Windows.Forms.Control = Nothing
        Private _orientation As System.Windows.Forms.Orientation = OrientationDefault
        Private _buttonExtent As Integer = ButtonExtentDefault
        Private _contentAreaBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _scrollIncrement As Integer = ScrollIncrementDefault
        Private _position As Integer = PositionDefault
        Private _displayStyle As PagerDisplayStyle = DisplayStyleDefault
        ''' <summary>
        ''' The three appearance holders are created lazily by their getters or setters. They stay
        ''' Nothing until first touched, which is why every Has and ShouldSerialize check tests for
        ''' Nothing first.
        ''' </summary>
        Private scrollButtonAppearanceHolder As AppearanceHolder
        Private hotTrackScrollButtonAppearanceHolder As AppearanceHolder
        Private contentAreaAppearanceHolder As AppearanceHolder

        Private _contentControl As UltraPagerContentControl
        ''' <summary>
        ''' The pager element currently drawing this object. The resolved style properties pass it
        ''' to DrawUtility, and DirtyElements uses it to reach the element tree.
        ''' </summary>
        Private _activeElement As PagerUIElement

        ''' <summary>
        ''' These callbacks run before the stored appearances in ResolveScrollButtonAppearance, so
        ''' anything a callback sets takes priority over the user appearance and the defaults.
        ''' </summary>
        Private _scrollButtonResolveCallback As ResolveAppearanceCallback
        Private _hotTrackScrollButtonResolveCallback As ResolveAppearanceCallback

        ''' <summary>
        ''' Cache used by BeforePositionPagerElements. It lets that method skip raising
        ''' PagerControlResize when the available size, the cross-axis size and the control are all
        ''' unchanged since the last call.
        ''' </summary>
        Private lastResizeHashCode As Integer
        Private lastResizeAvailableSize As Size
        Private lastResizeCalculatedSize As Size

#End Region ' Member Variables

#Region "Constructor"
        ''' <summary>
        ''' All initial state comes from the field initializers.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region ' Constructor

#Region "Public Properties"

#Region "ScrollButtonAppearance"

        ''' <summary>
        ''' Provides access to the appearance that will be used to draw the scroll buttons.
        ''' </summary>
        ''' <remarks>
        ''' <p class='note'><b>Note: </b>The pager uses the <see cref="AppearanceBase.BackColor"/> and <see cref="AppearanceBase.BorderColor"/>properties to determine the color of the scroll buttons.</p>
        ''' </remarks>
        <LocalizedDescription("LD_PagerInfo_P_ScrollButtonAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property ScrollButtonAppearance() As AppearanceBase
            Get
                ' Reading the property creates the holder, and that also hooks its change
                ' notifications. A plain read therefore leaves a holder in place even when no
                ' appearance is ever assigned.
                If Me.scrollButtonAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.scrollButtonAppearanceHolder)
                End If

                Return Me.scrollButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The change notification is raised on every set, including when
                ' SetAppearanceHolder skips reassigning the same appearance object.
                Me.SetAppearanceHolder(Me.scrollButtonAppearanceHolder, value)
                Me.NotifyPropChange(PagerInfoPropertyIds.ScrollButtonAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the <see cref="ScrollButtonAppearance"/> has been set.
        ''' </summary>
        ''' <seealso cref="ScrollButtonAppearance"/>
        ''' <seealso cref="ResetScrollButtonAppearance"/>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasScrollButtonAppearance() As Boolean
            Get
                ' A holder can exist without an appearance (for example, after the getter ran), so
                ' both the holder and its HasAppearance flag must be checked.
                Return Not (Me.scrollButtonAppearanceHolder Is Nothing) AndAlso _
                        Me.scrollButtonAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns a flag indicating if the appearance associated with this object needs to be serialized -[Infragistics]
        ''' </summary>
        Protected Function ShouldSerializeScrollButtonAppearance() As Boolean
            ' A Nothing holder means nothing was ever configured, so there is nothing to
            ' serialize.
            Return Not (Me.scrollButtonAppearanceHolder Is Nothing) AndAlso Me.scrollButtonAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Reset's back to the default appearance 
        ''' </summary>
        ''' <seealso cref="ScrollButtonAppearance"/>
        ''' <seealso cref="HasScrollButtonAppearance"/>
        Public Sub ResetScrollButtonAppearance()
            ' Resetting only when an appearance exists avoids raising a change notification when
            ' nothing actually changes.
            If Me.HasScrollButtonAppearance Then
                Me.scrollButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PagerInfoPropertyIds.ScrollButtonAppearance)
            End If
        End Sub

#End Region ' ScrollButtonAppearance

#Region "HotTrackScrollButtonAppearance"

        ''' <summary>
        ''' Provides access to the appearance that will be used to draw the scroll buttons when the mouse is hovering over the specific button.
        ''' </summary>
        ''' <remarks>
        ''' <p class='note'><b>Note: </b>The pager uses the <see cref="AppearanceBase.BackColor"/> and <see cref="AppearanceBase.BorderColor"/>properties to determine the color of the scroll buttons during Hot Track.</p>
        ''' </remarks>
        <LocalizedDescription("LD_PagerInfo_P_HotTrackScrollButtonAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property HotTrackScrollButtonAppearance() As AppearanceBase
            Get
                ' Same lazy creation as ScrollButtonAppearance. The hot-track holder is separate,
                ' so it has its own creation and its own change routing.
                If Me.hotTrackScrollButtonAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.hotTrackScrollButtonAppearanceHolder)
                End If

                Return Me.hotTrackScrollButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Any assigned value is passed through. When the mouse is over a button, this
                ' appearance is merged before the normal scroll-button appearance in
                ' ResolveScrollButtonAppearance.
                Me.SetAppearanceHolder(Me.hotTrackScrollButtonAppearanceHolder, value)
                Me.NotifyPropChange(PagerInfoPropertyIds.HotTrackScrollButtonAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the <see cref="HotTrackScrollButtonAppearance"/> has been set.
        ''' </summary>
        ''' <seealso cref="HotTrackScrollButtonAppearance"/>
        ''' <seealso cref="ResetHotTrackScrollButtonAppearance"/>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasHotTrackScrollButtonAppearance() As Boolean
            Get
                ' Holder existence and HasAppearance are checked together, as for the normal
                ' scroll-button appearance.
                Return Not (Me.hotTrackScrollButtonAppearanceHolder Is Nothing) AndAlso _
                        Me.hotTrackScrollButtonAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns a flag indicating if the appearance associated with this object needs to be serialized -[Infragistics]
        ''' </summary>
        Protected Function ShouldSerializeHotTrackScrollButtonAppearance() As Boolean
            Return Not (Me.hotTrackScrollButtonAppearanceHolder Is Nothing) AndAlso Me.hotTrackScrollButtonAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Reset's back to the default appearance 
        ''' </summary>
        ''' <seealso cref="HotTrackScrollButtonAppearance"/>
        ''' <seealso cref="HasHotTrackScrollButtonAppearance"/>
        Public Sub ResetHotTrackScrollButtonAppearance()
            ' Only an existing appearance is reset, so no notification is raised for an unset
            ' appearance.
            If Me.HasHotTrackScrollButtonAppearance Then
                Me.hotTrackScrollButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PagerInfoPropertyIds.HotTrackScrollButtonAppearance)
            End If
        End Sub

#End Region ' HotTrackScrollButtonAppearance

#Region "ContentAreaAppearance"

        ''' <summary>
        ''' Provides access to the appearance that will be used to draw the content area of the pager.
        ''' </summary>
        ''' <remarks>
        ''' <p class='note'><b>Note: </b>When the <see cref="Infragistics.Win.Pager.PagerInfo.ContentControl"/> is set to <b>Nothing</b> you can handle the <see cref="Infragistics.Win.Pager.UltraPagerEditor.PaintContentArea"/> event to draw custom content at the top-left of the return of the <see cref="Infragistics.Win.Pager.PagerUIElement.RectInsideBorders"/> property.</p>
        ''' </remarks>
        ''' <seealso cref="Infragistics.Win.Pager.PagerInfo.ContentControl"/>
        ''' <seealso cref="Infragistics.Win.Pager.UltraPagerEditor.PaintContentArea"/>
        ''' <seealso cref="Infragistics.Win.Pager.PagerUIElement.RectInsideBorders"/>
        <LocalizedDescription("LD_PagerInfo_P_ContentAreaAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property ContentAreaAppearance() As AppearanceBase
            Get
                ' Lazily created like the other holders. ResolveContentAreaAppearance reads it
                ' only when HasContentAreaAppearance is True, so drawing alone never creates it.
                If Me.contentAreaAppearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(Me.contentAreaAppearanceHolder)
                End If

                Return Me.contentAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' A changed content-area appearance dirties the elements and invalidates a created
                ' content control through OnObjectPropChanged.
                Me.SetAppearanceHolder(Me.contentAreaAppearanceHolder, value)
                Me.NotifyPropChange(PagerInfoPropertyIds.ContentAreaAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the <see cref="ContentAreaAppearance"/> has been set.
        ''' </summary>
        ''' <seealso cref="ContentAreaAppearance"/>
        ''' <seealso cref="ResetContentAreaAppearance"/>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
         Public ReadOnly Property HasContentAreaAppearance() As Boolean
            Get
                ' Used by ResolveContentAreaAppearance to decide whether to merge the user
                ' appearance before applying the centered-text defaults.
                Return Not (Me.contentAreaAppearanceHolder Is Nothing) AndAlso _
                        Me.contentAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns a flag indicating if the appearance associated with this object needs to be serialized -[Infragistics]
        ''' </summary>
        Protected Function ShouldSerializeContentAreaAppearance() As Boolean
            Return Not (Me.contentAreaAppearanceHolder Is Nothing) AndAlso Me.contentAreaAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Reset's back to the default appearance 
        ''' </summary>
        ''' <seealso cref="ContentAreaAppearance"/>
        ''' <seealso cref="HasContentAreaAppearance"/>
        Public Sub ResetContentAreaAppearance()
            ' Guarded like the other resets so that resetting an unset appearance stays silent.
            If Me.HasContentAreaAppearance Then
                Me.contentAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(PagerInfoPropertyIds.ContentAreaAppearance)
            End If
        End Sub

#End Region ' ContentAreaAppearance

#Region "AutoScroll"
        ''' <summary>
        ''' The DefaultValue attribute uses the same constant the field starts with, so the designer
        ''' and ShouldSerialize agree on what counts as default.
        ''' </summary>
        <DefaultValue(AutoScrollDefault)> _
        <LocalizedDescription("LD_PagerInfo_P_AutoScroll")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property AutoScroll() As Boolean
            Get
                Return _autoScroll
            End Get
            Set(ByVal value As Boolean)
                ' An equal value returns early, so no property-change notification is raised for a
                ' no-op assignment.
                If value = _autoScroll Then
                    Return
                End If

                _autoScroll = value
                Me.NotifyPropChange(PagerInfoPropertyIds.AutoScroll)
            End Set
        End Property

#End Region '  AutoScroll

#Region "Control"
        ''' <summary>
        ''' Read-only: the value is set only from the content control, when it is assigned or when
        ''' its ControlToScroll changes.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Control() As System.Windows.Forms.Control
            Get
                Return Me._control
            End Get
        End Property

#End Region ' Control

#Region "Orientation"

        <DefaultValue(OrientationDefault)> _
        <LocalizedDescription("LD_PagerInfo_P_Orientation")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property Orientation() As System.Windows.Forms.Orientation
            Get
                Return _orientation
            End Get
            Set(ByVal value As System.Windows.Forms.Orientation)
                ' The equality check comes before validation, so assigning the current value skips
                ' the enum check and the notification.
                If _orientation = value Then
                    Return
                End If

                ' Validation happens before the field is written. An undefined value throws
                ' InvalidEnumArgumentException and leaves the current orientation unchanged.
                Infragistics.Win.Pager.PagerInfo.VerifyIsValidEnum(GetType(System.Windows.Forms.Orientation), value)
                _orientation = value

                ' Keeps the content control's orientation in step. The ContentControl setter
                ' copies the same value in the other direction when a control is first assigned.
                If Not (Me.ContentControl Is Nothing) Then
                    Me.ContentControl.Orientation = value
                End If

                ' The Orientation notification makes OnObjectPropChanged resize the content
                ' control to the element's inner rectangle.
                Me.NotifyPropChange(PagerInfoPropertyIds.Orientation)
            End Set
        End Property

#End Region ' Orientation

#Region "ButtonExtent"

        <DefaultValue(ButtonExtentDefault)> _
        <LocalizedDescription("LD_PagerInfo_P_ButtonExtent")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property ButtonExtent() As Integer
            Get
                Return _buttonExtent
            End Get
            Set(ByVal value As Integer)
                ' No range check: any integer is stored and serialized, and consumers read
                ' ButtonExtentResolved, which enforces the minimum.
                If value = _buttonExtent Then
                    Return
                End If

                _buttonExtent = value
                Me.NotifyPropChange(PagerInfoPropertyIds.ButtonExtent)
            End Set
        End Property

        ''' <summary>
        ''' Examples: a stored -1 or 4 resolves to 10, and 24 stays 24. Scroll-button visibility,
        ''' click stepping and the default scroll increment all use this value.
        ''' </summary>
        Friend ReadOnly Property ButtonExtentResolved() As Integer
            Get
                If _buttonExtent < MinimumButtonExtent Then
                    Return MinimumButtonExtent
                End If

                Return _buttonExtent
            End Get
        End Property

#End Region ' ButtonExtent

#Region "ButtonStyle"

        <DefaultValue(UIElementButtonStyle.Default)> _
        <LocalizedDescription("LD_PagerInfo_P_ButtonStyle")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return _buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                If _buttonStyle = value Then
                    Return
                End If

                Infragistics.Win.Pager.PagerInfo.VerifyIsValidEnum(GetType(UIElementButtonStyle), value)
                _buttonStyle = value
                Me.NotifyPropChange(PagerInfoPropertyIds.ButtonStyle)
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                ' An explicit style is passed to DrawUtility together with the active element,
                ' which may be Nothing if no element is drawing yet.
                If _buttonStyle <> UIElementButtonStyle.Default Then
                    Return DrawUtility.AdjustedButtonStyle(_buttonStyle, Me.ActiveElement)
                End If

                ' With Default left as the style, the display style decides. The Default display
                ' style gives ButtonSoft, and every other display style gives Flat.
                If Me._displayStyle = PagerDisplayStyle.Default Then
                    Return UIElementButtonStyle.ButtonSoft
                End If

                Return UIElementButtonStyle.Flat
            End Get
        End Property

#End Region ' ButtonStyle

#Region "BorderStyle"

        <LocalizedDescription("LD_PagerInfo_P_BorderStyle")> _
        <DefaultValue(UIElementBorderStyle.Default)> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If _borderStyle = value Then
                    Return
                End If

                VerifyIsValidEnum(GetType(UIElementBorderStyle), value)
                _borderStyle = value
                Me.NotifyPropChange(PagerInfoPropertyIds.BorderStyle)
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Only an explicitly chosen border style is adjusted for the active element.
                ' Default resolves to no border.
                If _borderStyle <> UIElementBorderStyle.Default Then
                    Return DrawUtility.AdjustBorderStyle(_borderStyle, Me.ActiveElement)
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region ' BorderStyle

#Region "ContentAreaBorderStyle"
        <LocalizedDescription("LD_PagerInfo_P_ContentAreaBorderStyle")> _
        <DefaultValue(UIElementBorderStyle.Default)> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property ContentAreaBorderStyle() As UIElementBorderStyle
            Get
                Return _contentAreaBorderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If _contentAreaBorderStyle = value Then
                    Return
                End If

                VerifyIsValidEnum(GetType(UIElementBorderStyle), value)
                _contentAreaBorderStyle = value
                Me.NotifyPropChange(PagerInfoPropertyIds.ContentAreaBorderStyle)
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ContentAreaBorderStyleResolved() As UIElementBorderStyle
            Get
                ' Same resolution as BorderStyleResolved. IsScrollButtonVisible subtracts the
                ' widths of this style from the available space.
                If _contentAreaBorderStyle <> UIElementBorderStyle.Default Then
                    Return DrawUtility.AdjustBorderStyle(_contentAreaBorderStyle, Me.ActiveElement)
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region ' ContentAreaBorderStyle

#Region "ScrollIncrement"
        <LocalizedCategory("LC_Behavior")> _
        <DefaultValue(ScrollIncrementDefault)> _
        <LocalizedDescription("LD_PagerInfo_P_ScrollIncrement")> _
        Public Property ScrollIncrement() As Integer
            Get
                Return _scrollIncrement
            End Get
            Set(ByVal value As Integer)
                ' Like ButtonExtent, any integer is accepted. Values other than -1 are used
                ' exactly as given by ScrollIncrementResolved.
                If value = _scrollIncrement Then
                    Return
                End If

                _scrollIncrement = value
                Me.NotifyPropChange(PagerInfoPropertyIds.ScrollIncrement)
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ScrollIncrementResolved() As Integer
            Get
                ' Examples: increment -1 with extent -1 gives 10, increment -1 with extent 20
                ' gives 20, and increment 5 gives 5 even though that is below the button minimum.
                If Me.ScrollIncrement = ScrollIncrementDefault Then
                    Return Me.ButtonExtentResolved
                End If

                Return Me.ScrollIncrement
            End Get
        End Property

#End Region ' ScrollIncrement

#Region "Position"
        <LocalizedCategory("LC_Behavior")> _
        <DefaultValue(PositionDefault)> _
        <LocalizedDescription("LD_PagerInfo_P_Position")> _
        Public Property Position() As Integer
            Get
                Return Me._position
            End Get
            Set(ByVal value As Integer)
                ' All writes go through SetPosition with notification on, so the stored value is
                ' clamped to the content control's range whenever a Control exists.
                Me.SetPosition(value, True)
            End Set
        End Property
#End Region '  Position

#Region "ContentControl"
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ContentControl() As Infragistics.Win.Pager.UltraPagerContentControl
            Get
                Return Me._contentControl
            End Get
            Set(ByVal value As Infragistics.Win.Pager.UltraPagerContentControl)
                ' The old control is unhooked before the field is replaced. Otherwise its events
                ' would keep calling this object after a new control takes over.
                Me.UnhookContentControl()

                Me._contentControl = value

                Me.HookContentControl()

                ' A newly assigned control receives the current orientation and position, and its
                ' ControlToScroll becomes Control.
                If Not (Me.ContentControl Is Nothing) Then
                    Me.ContentControl.Orientation = Me.Orientation
                    Me.ContentControl.Position = Me.Position

                    Me._control = Me.ContentControl.ControlToScroll
                End If
            End Set
        End Property

        ''' <summary>
        ''' Without a content control there is no upper bound, which is expressed as
        ''' Integer.MaxValue.
        ''' </summary>
        Friend ReadOnly Property MaximumScrollPosition() As Integer
            Get
                If Me.ContentControl Is Nothing Then
                    Return Integer.MaxValue
                End If

                Return Me.ContentControl.MaxScrollPosition
            End Get
        End Property
#End Region ' ContentControl

#Region "ColorTable"
        ''' <summary>
        ''' Only two display styles have a color table. For any other style this returns Nothing,
        ''' and the color properties below fall back to system or XP item colors.
        ''' </summary>
        Private ReadOnly Property ColorTable() As MicrosoftColorTable
            Get
                If Me.IsVisualStudio2005 Then
                    Return VisualStudio2005ColorTable.Colors
                End If

                If Me.IsOffice2003 Then
                    Return Office2003ColorTable.Colors
                End If

                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IsVisualStudio2005() As Boolean
            Get
                Return Me._displayStyle = PagerDisplayStyle.VisualStudio2005
            End Get
        End Property

        Private ReadOnly Property IsOffice2003() As Boolean
            Get
                Return Me._displayStyle = PagerDisplayStyle.Office2003
            End Get
        End Property

        Private ReadOnly Property IsOfficeXP() As Boolean
            Get
                Return Me._displayStyle = PagerDisplayStyle.OfficeXP
            End Get
        End Property

        ''' <summary>
        ''' Normal button background: the color table entry when there is one, otherwise
        ''' SystemColors.Control.
        ''' </summary>
        Private ReadOnly Property TaskPaneScrollButtonColor() As Color
            Get
                If Not (Me.ColorTable Is Nothing) Then
                    Return Me.ColorTable.TaskPaneScrollButton
                End If

                Return SystemColors.Control
            End Get
        End Property

        ''' <summary>
        ''' Normal button border: the color table entry when there is one, otherwise
        ''' SystemColors.ControlDark.
        ''' </summary>
        Private ReadOnly Property TaskPaneScrollButtonBorderColor() As Color
            Get
                If Not (Me.ColorTable Is Nothing) Then
                    Return Me.ColorTable.TaskPaneScrollButtonBorder
                End If

                Return SystemColors.ControlDark
            End Get
        End Property

        ''' <summary>
        ''' Hot-track background. The color table highlight is used first. For the Default display
        ''' style the normal button color is reused, so hovering shows no change in color. Other
        ''' styles without a table use XPItemColor.HighlightMouseOver.
        ''' </summary>
        Private ReadOnly Property HotTrackTaskPaneScrollButtonColor() As Color
            Get
                If Not (Me.ColorTable Is Nothing) Then
                    Return Me.ColorTable.HighlightTaskPaneScrollButton
                End If

                If Me.DisplayStyle = PagerDisplayStyle.Default Then
                    Return Me.TaskPaneScrollButtonColor
                End If

                Return XPItemColor.HighlightMouseOver
            End Get
        End Property

        ''' <summary>
        ''' Hot-track border, chosen in the same order as the hot-track background, with
        ''' XPItemColor.HighlightBorder as the last fallback.
        ''' </summary>
        Private ReadOnly Property HotTrackTaskPaneScrollButtonBorderColor() As Color
            Get
                If Not (Me.ColorTable Is Nothing) Then
                    Return Me.ColorTable.HighlightTaskPaneScrollButtonBorder
                End If

                If Me.DisplayStyle = PagerDisplayStyle.Default Then
                    Return Me.TaskPaneScrollButtonBorderColor
                End If

                Return XPItemColor.HighlightBorder
            End Get
        End Property
#End Region ' ColorTable

#Region "DisplayStyle"

        ''' <summary>
        ''' Besides the colors, the display style decides ButtonStyleResolved when ButtonStyle is
        ''' Default. A change dirties the elements and invalidates the content control.
        ''' </summary>
        <LocalizedDescription("LD_PagerInfo_P_DisplayStyle")> _
        <DefaultValue(DisplayStyleDefault)> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property DisplayStyle() As PagerDisplayStyle
            Get
                Return _displayStyle
            End Get
            Set(ByVal value As PagerDisplayStyle)
                If value = _displayStyle Then
                    Return
                End If

                VerifyIsValidEnum(GetType(PagerDisplayStyle), value)
                _displayStyle = value
                Me.NotifyPropChange(PagerInfoPropertyIds.DisplayStyle)
            End Set
        End Property

#End Region ' DisplayStyle

#Region "Internal Properties"

        ''' <summary>
        ''' Plain field access with no notification. The pager element sets this so that the
        ''' resolved styles and the dirtying logic can reach the element tree.
        ''' </summary>
        Friend Property ActiveElement() As PagerUIElement
            Get
                Return Me._activeElement
            End Get
            Set(ByVal value As PagerUIElement)
                Me._activeElement = value
            End Set
        End Property

        ''' <summary>
        ''' Any delegate or Nothing may be stored. Nothing just skips this step of the scroll-button
        ''' resolution chain.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ScrollButtonResolveCallback() As ResolveAppearanceCallback
            Get
                Return Me._scrollButtonResolveCallback
            End Get
            Set(ByVal value As ResolveAppearanceCallback)
                Me._scrollButtonResolveCallback = value
            End Set
        End Property

        ''' <summary>
        ''' Invoked only while the button state includes MouseOver, and before the hot-track
        ''' appearance is merged.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property HotTrackScrollButtonResolveCallback() As ResolveAppearanceCallback
            Get
                Return Me._hotTrackScrollButtonResolveCallback
            End Get
            Set(ByVal value As ResolveAppearanceCallback)
                Me._hotTrackScrollButtonResolveCallback = value
            End Set
        End Property

#End Region ' Internal Properties

#End Region ' Public Properties

#Region "Private/Internal Methods"

#Region "HookContentControl / UnhookContentControl"
        ''' <summary>
        ''' RemoveHandler with AddressOf on the same methods matches the delegates added in
        ''' HookContentControl, so the three subscriptions are fully undone.
        ''' </summary>
        Private Sub UnhookContentControl()
            If Me._contentControl Is Nothing Then
                Return
            End If

            RemoveHandler Me._contentControl.PositionChanged, AddressOf OnContentControlPositionChanged
            RemoveHandler Me._contentControl.ControlToScrollChanged, AddressOf OnContentControlContainedControlChanged
            RemoveHandler Me._contentControl.MaxScrollPositionChanged, AddressOf OnContentControlMaxScrollPositionChanged

        End Sub

        ''' <summary>
        ''' Subscribes to position, contained-control and maximum-position changes. These keep
        ''' Position and Control in sync and trigger re-layout through OnPositionInfoChanged.
        ''' </summary>
        Private Sub HookContentControl()
            If Me._contentControl Is Nothing Then
                Return
            End If

            AddHandler Me._contentControl.PositionChanged, AddressOf OnContentControlPositionChanged
            AddHandler Me._contentControl.ControlToScrollChanged, AddressOf OnContentControlContainedControlChanged
            AddHandler Me._contentControl.MaxScrollPositionChanged, AddressOf OnContentControlMaxScrollPositionChanged
        End Sub
#End Region ' HookContentControl / UnhookContentControl

#Region "ResolveAppearanceCallback"

        ''' <summary>
        ''' The user appearance is merged first. Then centered horizontal and middle vertical text
        ''' alignment are supplied only for properties that were requested and not yet set. Clearing
        ''' each bit from requestedProps marks it as handled for the caller.
        ''' </summary>
        Friend Sub ResolveContentAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasContentAreaAppearance Then
                Me.ContentAreaAppearance.MergeData(appearance, requestedProps)
            End If

            If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = Infragistics.Win.HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If
        End Sub

        ''' <summary>
        ''' Resolution order: on hover, the hot-track callback, the hot-track appearance and the
        ''' hot-track colors run first, then the normal callback, the normal appearance and the
        ''' normal defaults. The hover block fills BackColor and BorderColor when they are
        ''' requested, so the normal color defaults cannot replace them while the mouse is over the
        ''' button.
        ''' </summary>
        Friend Sub ResolveScrollButtonAppearance(ByVal state As UIElementButtonState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (state And UIElementButtonState.MouseOver) <> 0 Then

                If Not Me._hotTrackScrollButtonResolveCallback Is Nothing Then
                    Me._hotTrackScrollButtonResolveCallback.Invoke(appearance, requestedProps)
                End If

                If Me.HasHotTrackScrollButtonAppearance Then
                    Me.HotTrackScrollButtonAppearance.MergeData(appearance, requestedProps)
                End If

                ' ShouldSetAppearanceProperty returns False once a property has been set, so a
                ' color from the callback or the merged appearance is never overwritten by the
                ' default.
                If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
                    appearance.BackColor = Me.HotTrackTaskPaneScrollButtonColor
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor) Then
                    appearance.BorderColor = Me.HotTrackTaskPaneScrollButtonBorderColor
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If

            End If

            ' Runs in both states. During hover it can still supply properties that the hot-track
            ' layers left unset and still requested.
            If Not Me._scrollButtonResolveCallback Is Nothing Then
                Me._scrollButtonResolveCallback.Invoke(appearance, requestedProps)
            End If

            If Me.HasScrollButtonAppearance Then
                Me.ScrollButtonAppearance.MergeData(appearance, requestedProps)
            End If

            If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
                appearance.BackColor = Me.TaskPaneScrollButtonColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor) Then
                appearance.BorderColor = Me.TaskPaneScrollButtonBorderColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            ' Transparent is used only when nothing earlier set ThemedElementAlpha and the caller
            ' requested it.
            If Infragistics.Win.Pager.PagerInfo.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.ThemedElementAlpha) Then
                appearance.ThemedElementAlpha = Alpha.Transparent
                requestedProps = requestedProps And Not AppearancePropFlags.ThemedElementAlpha
            End If

        End Sub

#End Region ' ResolveAppearanceCallback

#Region "AppearanceHolders"

#Region "CreateAppearanceHolder"

        ''' <summary>
        ''' ByRef lets the caller's field receive the new holder. Hooking SubObjectPropChangeHandler
        ''' routes changes inside the appearance to OnSubObjectPropChanged.
        ''' </summary>
        Private Sub CreateAppearanceHolder(ByRef appearanceHolder As Infragistics.Win.AppearanceHolder)
            If appearanceHolder Is Nothing Then
                appearanceHolder = New AppearanceHolder
                AddHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
            End If
        End Sub
#End Region ' CreateAppearanceHolder

#Region "SetAppearanceHolder"

        Private Sub SetAppearanceHolder(ByRef appearanceHolder As Infragistics.Win.AppearanceHolder, ByVal value As AppearanceBase)
            ' The appearance is assigned when there is no holder, the holder is empty, or a
            ' different object is given. Assigning the object already held does nothing here.
            If appearanceHolder Is Nothing OrElse _
                Not appearanceHolder.HasAppearance OrElse _
                value IsNot appearanceHolder.Appearance Then

                If appearanceHolder Is Nothing Then
                    Me.CreateAppearanceHolder(appearanceHolder)
                End If

                appearanceHolder.Appearance = value
            End If

            Return
        End Sub
#End Region ' SetAppearanceHolder

#Region "DisposeAppearanceHolder"

        ''' <summary>
        ''' The handler is removed before Reset, so any change notification raised by the reset is
        ''' not routed back through this object.
        ''' </summary>
        Private Sub DisposeAppearanceHolder(ByRef appearanceHolder As Infragistics.Win.AppearanceHolder)
            If Not (appearanceHolder Is Nothing) Then
                RemoveHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler

                ' reset the appearance holder
                '
                appearanceHolder.Reset()
                ' Because the parameter is ByRef, this clears the field itself. A later getter
                ' call would build a fresh holder.
                appearanceHolder = Nothing
            End If
        End Sub
#End Region ' DisposeAppearanceHolder

#End Region ' AppearanceHolders

#Region "OnDispose"

        ''' <summary>
        ''' Overriden. Disposes the appearances.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            ' Each holder is unhooked and reset before the base class disposes. The helper ignores
            ' holders that were never created.
            Me.DisposeAppearanceHolder(Me.contentAreaAppearanceHolder)
            Me.DisposeAppearanceHolder(Me.hotTrackScrollButtonAppearanceHolder)
            Me.DisposeAppearanceHolder(Me.scrollButtonAppearanceHolder)

            MyBase.OnDispose()
        End Sub
#End Region ' OnDispose

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Called when a property of a subobject (e.g. an appearance) has changed.
        ''' </summary>
        ''' <param name="propChangeInfo">Provides information about what property was changed and what object caused the change.</param>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)

            ' The changed object is matched against each holder's RootAppearance, and the first
            ' match is reported under that appearance's id. The original propChangeInfo is passed
            ' along so the chain of changes is kept.
            If Me.HasContentAreaAppearance AndAlso _
                Me.contentAreaAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                Me.NotifyPropChange(PagerInfoPropertyIds.ContentAreaAppearance, propChangeInfo)
                Return
            End If

            If Me.HasScrollButtonAppearance AndAlso _
                Me.scrollButtonAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                Me.NotifyPropChange(PagerInfoPropertyIds.ScrollButtonAppearance, propChangeInfo)
                Return
            End If

            If Me.HasHotTrackScrollButtonAppearance AndAlso _
                Me.hotTrackScrollButtonAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                Me.NotifyPropChange(PagerInfoPropertyIds.HotTrackScrollButtonAppearance, propChangeInfo)
                Return
            End If

            ' Changes from sources other than the three appearances are left to the base class.
            MyBase.OnSubObjectPropChanged(propChangeInfo)
        End Sub
#End Region ' OnSubObjectPropChanged

#Region "ShouldSerialize"
        ''' <summary>
        ''' True when any appearance needs serializing, the tag needs serializing, or any stored
        ''' field differs from its constant. A designer can use this to omit the whole object when
        ''' it is all defaults.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeContentAreaAppearance OrElse _
                    Me.ShouldSerializeHotTrackScrollButtonAppearance OrElse _
                    Me.ShouldSerializeScrollButtonAppearance OrElse _
                    Me.ShouldSerializeTag OrElse _
                    Me._autoScroll <> AutoScrollDefault OrElse _
                    Me._borderStyle <> UIElementBorderStyle.Default OrElse _
                    Me._buttonExtent <> ButtonExtentDefault OrElse _
                    Me._buttonStyle <> UIElementButtonStyle.Default OrElse _
                    Me._contentAreaBorderStyle <> UIElementBorderStyle.Default OrElse _
                    Me._displayStyle <> DisplayStyleDefault OrElse _
                    Me._orientation <> OrientationDefault OrElse _
                    Me._position <> PositionDefault OrElse _
                    Me._scrollIncrement <> ScrollIncrementDefault
        End Function
#End Region ' ShouldSerialize

#Region "Reset"
        ''' <summary>
        ''' Each setter ignores an unchanged value, so only properties that actually change raise
        ''' notifications. Position is set through SetPosition, so it is reset with notification on.
        ''' </summary>
        Public Sub Reset()
            Me.ResetContentAreaAppearance()
            Me.ResetHotTrackScrollButtonAppearance()
            Me.ResetScrollButtonAppearance()
            Me.ResetTag()
            Me.AutoScroll = AutoScrollDefault
            Me.BorderStyle = UIElementBorderStyle.Default
            Me.ButtonExtent = ButtonExtentDefault
            Me.ButtonStyle = UIElementButtonStyle.Default
            Me.ContentAreaBorderStyle = UIElementBorderStyle.Default
            Me.DisplayStyle = DisplayStyleDefault
            Me.Orientation = OrientationDefault
            Me.Position = PositionDefault
            Me.ScrollIncrement = ScrollIncrementDefault
        End Sub
#End Region ' Reset

#Region "VerifyIsValidEnum"
        ''' <summary>
        ''' The value is checked as an integer against the enum's defined members. A value that is
        ''' not one of those members is rejected.
        ''' </summary>
        Private Shared Sub VerifyIsValidEnum(ByVal enumType As Type, ByVal value As Integer)
            If Not [Enum].IsDefined(enumType, value) Then
                Throw New InvalidEnumArgumentException("value", value, enumType)
            End If
        End Sub
#End Region ' VerifyIsValidEnum

#Region "SetPosition"
        ''' <summary>
        ''' Example with a content control whose maximum is 300: a request of 450 is clamped to 300,
        ''' and -20 is raised to 0. The value is then written to the content control and read back,
        ''' so the stored position is whatever the control accepted.
        ''' </summary>
        Private Sub SetPosition(ByVal newPosition As Integer, ByVal notify As Boolean)
            If Me._position = newPosition Then
                Return
            End If

            Dim oldPosition As Integer = Me._position

            ' With no Control the value is stored as given, even if negative, and no notification
            ' is raised regardless of notify.
            If Me.Control Is Nothing Then
                Me._position = newPosition
                Return
            End If

            ' The upper clamp uses the content control's maximum for the current Control. Without
            ' a content control only the lower bound of 0 applies.
            If Not Me.ContentControl Is Nothing Then
                Dim maxPosition As Integer = Me.ContentControl.GetMaxScrollPosition(Me.Control)
                newPosition = Math.Min(maxPosition, newPosition)
            End If

            newPosition = Math.Max(0, newPosition)

            Me._position = newPosition
            If Not (Me.ContentControl Is Nothing) Then
                Me.ContentControl.Position = newPosition
                Me._position = Me.ContentControl.Position
            End If

            ' The comparison uses the final value, so a request that clamps back to the old
            ' position raises no notification.
            If notify AndAlso oldPosition <> Me.Position Then
                Me.NotifyPropChange(PagerInfoPropertyIds.Position)
            End If
        End Sub
#End Region ' SetPosition

#Region "DrawScrollButton / IsScrollButtonVisible"

#Region "IsScrollButtonVisible"

        ''' <summary>
        ''' Decides whether the leading (leftTop) or trailing scroll button is shown, given the
        ''' pager's available size. The leading button depends only on Position. The trailing button
        ''' depends on the control's length along the scroll axis, the content border, the leading
        ''' button and the remaining hidden length.
        ''' </summary>
        Friend Function IsScrollButtonVisible(ByVal leftTop As Boolean, ByVal sizeAvailable As Size, ByVal isFlatMode As Boolean) As Boolean

            If Me.Control Is Nothing Then
                Return False
            End If

            If leftTop Then

                ' if any content is scrolled, then show the leftTop scrollbutton
                '
                Return Me.Position > 0
            End If

            Dim sizeContainer As Integer
            If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
                sizeContainer = Me.Control.Height
            Else
                sizeContainer = Me.Control.Width
            End If

            ' The content-area border takes space inside the pager, so its widths are subtracted
            ' from both dimensions before the comparison.
            Dim adjustedContentAreaBorderStyle As UIElementBorderStyle = Infragistics.Win.DrawUtility.AdjustBorderStyle(Me.ContentAreaBorderStyleResolved, isFlatMode)
            Dim contentAreaBorderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(adjustedContentAreaBorderStyle, Border3DSide.All, Nothing)

            sizeAvailable.Width -= contentAreaBorderWidths.Left + contentAreaBorderWidths.Right
            sizeAvailable.Height -= contentAreaBorderWidths.Top + contentAreaBorderWidths.Bottom

            ' This recursive call with leftTop True returns from the Position test at once, so it
            ' never goes deeper. A shown leading button takes one ButtonExtentResolved of space
            ' along the scroll axis.
            If Me.IsScrollButtonVisible(True, sizeAvailable, isFlatMode) Then
                If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
                    sizeAvailable.Height -= Me.ButtonExtentResolved
                Else
                    sizeAvailable.Width -= Me.ButtonExtentResolved
                End If
            End If

            ' Vertical example: the control is 500 high and 200 is available. One-pixel borders on
            ' each side leave 198. At Position 0 the leading button is hidden, and 198 < 500, so
            ' the trailing button is shown.
            Dim available As Integer
            If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
                available = sizeAvailable.Height
            Else
                available = sizeAvailable.Width
            End If

            ' if the entire control is showing then don't need a scrollbutton
            '
            If available >= sizeContainer - Me.Position Then
                Return False
            End If

            ' if the left over is <= size of button, then just show the whole thing
            '
            If Me.Position > 0 Then
                ' Continuing the example with extent 10: at Position 150 the leading button leaves
                ' 188, and 500-(188+150)=162 exceeds 10, so the button is shown. At Position 305
                ' the remainder is 7, so it is hidden.
                Dim remainingExtent As Integer = sizeContainer - (available + Me.Position)
                If remainingExtent <= Me.ButtonExtentResolved Then
                    Return False
                End If
            End If

            ' there will be some clipping, so show the scrollbar button
            '
            Return True
        End Function
#End Region ' IsScrollButtonVisible


#End Region ' DrawScrollButton / IsScrollButtonVisible

#Region "OnContentControlPositionChanged / OnContentControlContainedControlChanged / OnContentControlMaxScrollPositionChanged"
        ''' <summary>
        ''' Raised by the content control when it scrolls on its own. A backward move that lands
        ''' within one button extent of the start snaps to 0. For example, going from 40 to 8 with
        ''' extent 10 gives 0. A forward move to 8 is kept.
        ''' </summary>
        Private Sub OnContentControlPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim newPosition As Integer = Me.ContentControl.Position

            If newPosition < Me.Position AndAlso _
                newPosition <= Me.ButtonExtentResolved Then

                newPosition = 0
            End If

            ' Routed through the Position setter, so the value is clamped, written back to the
            ' content control and notified only if it changed.
            Me.Position = newPosition

        End Sub

        ''' <summary>
        ''' The new ControlToScroll replaces Control. When it is Nothing, SetPosition stores 0
        ''' directly and, with no Control, raises no notification.
        ''' </summary>
        Private Sub OnContentControlContainedControlChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me._control = Me.ContentControl.ControlToScroll
            If Me._control Is Nothing Then
                Me.SetPosition(0, True)
            End If

            ' Raised in every case so the pager re-lays out its elements for the new control.
            Me.OnPositionInfoChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' A new maximum can change which scroll buttons are needed, so the layout is refreshed.
        ''' </summary>
        Private Sub OnContentControlMaxScrollPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.OnPositionInfoChanged(EventArgs.Empty)
        End Sub
#End Region ' OnContentControlPositionChanged / OnContentControlContainedControlChanged / OnContentControlMaxScrollPositionChanged

#Region "ProcessScrollButtonClick"

        ''' <summary>
        ''' Turns a scroll-button click into a new position. Up and Left subtract
        ''' ScrollIncrementResolved. Down and Right add it, but from below one button extent they
        ''' jump to extent plus increment. With extent and increment both 10, Down from 0 gives 20,
        ''' and Up from 20 gives 10, which then snaps to 0.
        ''' </summary>
        Friend Sub ProcessScrollButtonClick(ByVal scrollButton As PagerScrollButtonUIElement)
            If scrollButton Is Nothing Then
                Return
            End If

            Dim newPosition As Integer = Me.Position
            Dim bottomRightClicked As Boolean = False

            Select Case scrollButton.ScrollButtonType
                Case System.Windows.Forms.ScrollButton.Left, System.Windows.Forms.ScrollButton.Up
                    newPosition -= Me.ScrollIncrementResolved
                    Exit Select

                Case System.Windows.Forms.ScrollButton.Right, System.Windows.Forms.ScrollButton.Down
                    bottomRightClicked = True

                    ' The jump past the first button extent accounts for the leading button that
                    ' appears once Position is above 0.
                    If Me.Position < Me.ButtonExtentResolved Then
                        newPosition = Me.ButtonExtentResolved + Me.ScrollIncrementResolved
                    Else
                        newPosition += Me.ScrollIncrementResolved
                    End If

                    Exit Select

            End Select

            Dim resolvedExtent As Integer = Me.ButtonExtentResolved
            ' Only backward moves snap to 0. A forward move never ends inside the first button
            ' extent because of the jump above.
            If Not bottomRightClicked AndAlso newPosition <= resolvedExtent Then
                newPosition = 0
            End If

            If newPosition <> Me.Position Then

                ' Handlers of Scrolling can cancel the move, and the position is then left
                ' unchanged. Scrolled is raised only after a move is applied.
                Dim ce As New CancelEventArgs
                Me.OnScrolling(ce)
                If ce.Cancel Then
                    Return
                End If

                ' The setter clamps to the content control's range, so the stored value can be
                ' smaller than newPosition.
                Me.Position = newPosition

                Me.OnScrolled(EventArgs.Empty)
            End If
        End Sub
#End Region ' ProcessScrollButtonClick

#Region "ShouldSetAppearanceProperty"
        ''' <summary>
        ''' False once the appearance already has the property. Otherwise True only when every bit
        ''' of appearanceProperty is in requestedProps. Neither ByRef argument is modified here.
        ''' </summary>
        Friend Shared Function ShouldSetAppearanceProperty(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal appearanceProperty As AppearancePropFlags) As Boolean
            If appearance.HasPropertyBeenSet(appearanceProperty) Then
                Return False
            End If

            Return (requestedProps And appearanceProperty) = appearanceProperty
        End Function
#End Region ' ShouldSetAppearanceProperty

#End Region ' Private/Internal Methods

#Region "Internal Methods/Events"

#Region "OnPositionInfoChanged"
        ''' <summary>
        ''' Dirties the parent of the active element, with invalidation and verification, only when
        ''' that parent exists. The event is raised even when no element is attached.
        ''' </summary>
        Friend Sub OnPositionInfoChanged(ByVal e As EventArgs)

            Const DirtyChildElements As Boolean = True
            Const DirtyParent As Boolean = True
            Const VerifyChildElements As Boolean = True

            If Not (Me._activeElement Is Nothing) AndAlso _
                Not (Me._activeElement.Parent Is Nothing) Then

                Me.DirtyElements(DirtyParent, DirtyChildElements, VerifyChildElements)
            End If

            RaiseEvent PositionInfoChanged(Me, e)
        End Sub
#End Region ' OnPositionInfoChanged

#Region "DirtyElements"
        ''' <summary>
        ''' parent chooses between the active element and its parent. invalidate is passed to
        ''' DirtyChildElements, and verify also rebuilds the child elements right away.
        ''' </summary>
        Private Sub DirtyElements(ByVal parent As Boolean, ByVal invalidate As Boolean, ByVal verify As Boolean)
            If Me._activeElement Is Nothing Then
                Return
            End If
            ' When parent is True and the active element has no parent, element is Nothing and
            ' nothing happens.
            Dim element As UIElement = If(parent, Me._activeElement.Parent, Me._activeElement)

            If Not element Is Nothing Then
                element.DirtyChildElements(invalidate)

                If verify Then
                    element.VerifyChildElements()
                End If
            End If

        End Sub
#End Region ' DirtyElements

#Region "OnObjectPropChanged"
        ''' <summary>
        ''' Reacts to this object's own property ids: Position dirties the active element's children
        ''' without invalidating, Orientation also resizes the content control, and appearance or
        ''' style ids dirty and repaint. Other ids, such as AutoScroll and ScrollIncrement, go only
        ''' to the base class, which is always called last.
        ''' </summary>
        Protected Overrides Sub OnObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            If TypeOf propChangeInfo.PropId Is PagerInfoPropertyIds Then

                Select Case DirectCast(propChangeInfo.PropId, PagerInfoPropertyIds)
                    Case PagerInfoPropertyIds.Position
                        ' if the position has changed we need to dirty the child
                        ' elements because the scrollbox will have either shrunk or
                        ' grown
                        '
                        DirtyElements(False, False, False)
                        Exit Select

                    Case PagerInfoPropertyIds.Orientation
                        If Me.ContentControl Is Nothing OrElse Me.ActiveElement Is Nothing Then
                            Exit Select
                        End If

                        ' The content control is fitted to the inside of the pager element's
                        ' borders before the children are dirtied, so the layout uses the new
                        ' bounds.
                        Me.ContentControl.Bounds = Me.ActiveElement.RectInsideBorders
                        Me.DirtyElements(False, True, False)
                        Exit Select

                    Case PagerInfoPropertyIds.ScrollButtonAppearance, _
                        PagerInfoPropertyIds.HotTrackScrollButtonAppearance, _
                        PagerInfoPropertyIds.ContentAreaAppearance, _
                        PagerInfoPropertyIds.ButtonExtent, _
                        PagerInfoPropertyIds.BorderStyle, _
                        PagerInfoPropertyIds.ContentAreaBorderStyle, _
                        PagerInfoPropertyIds.ButtonStyle, _
                        PagerInfoPropertyIds.DisplayStyle

                        Me.DirtyElements(False, True, False)
                        ' Invalidate is called only after the control's window handle exists, so
                        ' there is something to repaint.
                        If Not (Me.ContentControl Is Nothing) AndAlso _
                            Me.ContentControl.IsHandleCreated Then

                            Me.ContentControl.Invalidate()
                        End If

                End Select
            End If

            MyBase.OnObjectPropChanged(propChangeInfo)
        End Sub
#End Region ' OnObjectPropChanged

#Region "OnScrolling"

        Friend Sub OnScrolling(ByVal e As CancelEventArgs)
            RaiseEvent Scrolling(Me, e)
        End Sub
#End Region ' OnScrolling

#Region "OnScrolled"

        Friend Sub OnScrolled(ByVal e As EventArgs)
            RaiseEvent Scrolled(Me, e)
        End Sub
#End Region ' OnScrolled

#Region "OnPagerControlResize"
        ''' <summary>
        ''' Raised from BeforePositionPagerElements so handlers can change the size applied to
        ''' Control.
        ''' </summary>
        Private Sub OnPagerControlResize(ByVal e As PagerControlResizeEventArgs)
            RaiseEvent PagerControlResize(Me, e)
        End Sub
#End Region ' OnPagerControlResize

#Region "BeforePositionPagerElements"
        ''' <summary>
        ''' Runs before the pager element lays out its children. It sizes Control to fill the cross
        ''' axis of the element: vertically, a 150x800 control in a 200x300 element needs 200x800.
        ''' It then resets Position when the whole control fits. It does nothing for elements other
        ''' than ActiveElement or while there is no Control.
        ''' </summary>
        Friend Sub BeforePositionPagerElements(ByVal pagerElement As PagerUIElement)
            If pagerElement IsNot Me.ActiveElement Then
                Return
            End If

            If Me.Control Is Nothing Then
                Return
            End If

            Dim sizeAvailable As Size = pagerElement.Rect.Size
            Dim sizeNeeded As Size = Me.Control.Size
            If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
                sizeNeeded.Width = sizeAvailable.Width
            Else
                sizeNeeded.Height = sizeAvailable.Height
            End If

            ' Only the cross-axis dimension of the last calculated size is compared. The
            ' scroll-axis length is not part of the cache test.
            Dim controlSizeChanged As Boolean = If(Me.Orientation = System.Windows.Forms.Orientation.Vertical, _
                sizeNeeded.Width <> Me.lastResizeCalculatedSize.Width, _
                sizeNeeded.Height <> Me.lastResizeCalculatedSize.Height)

            ' The same available size, the same cross-axis size and the same control hash code
            ' mean the last resize still applies, so the event and the resize are skipped.
            If Me.lastResizeAvailableSize = sizeAvailable AndAlso Not controlSizeChanged AndAlso Me.lastResizeHashCode = Me.Control.GetHashCode Then
                Return
            End If

            Me.lastResizeAvailableSize = sizeAvailable
            Me.lastResizeCalculatedSize = sizeNeeded
            Me.lastResizeHashCode = Me.Control.GetHashCode

            ' Whatever NewControlSize holds after the handlers run is applied to Control.
            Dim e As New PagerControlResizeEventArgs(Me.Orientation, sizeAvailable, sizeNeeded, Me.Control)
            Me.OnPagerControlResize(e)

            Me.Control.Size = e.NewControlSize

            ' When the resized control fits along its scroll axis, no scrolling is possible. The
            ' position is reset to 0 without a notification, because this runs during layout.
            If Me.Orientation = System.Windows.Forms.Orientation.Horizontal AndAlso Me.Control.Width <= sizeAvailable.Width Then
                Me.SetPosition(0, False)
                Return
            End If

            If Me.Orientation = System.Windows.Forms.Orientation.Vertical AndAlso Me.Control.Height <= sizeAvailable.Height Then
                Me.SetPosition(0, False)
                Return
            End If

        End Sub
#End Region ' BeforePositionPagerElements

#Region "DrawContentArea / OnPaintContentArea"
        Private Sub OnPaintContentArea(ByVal e As System.Windows.Forms.PaintEventArgs)
            RaiseEvent PaintContentArea(Me, e)
        End Sub

        ''' <summary>
        ''' Custom painting is offered only when there is no content control. The PaintEventArgs is
        ''' built from the draw parameters' Graphics and InvalidRect.
        ''' </summary>
        Friend Sub DrawContentArea(ByRef drawParams As UIElementDrawParams)
            If Not (Me.ContentControl Is Nothing) Then
                Return
            End If

            Me.OnPaintContentArea(New PaintEventArgs(drawParams.Graphics, drawParams.InvalidRect))
        End Sub
#End Region ' DrawContentArea / OnPaintContentArea

#End Region ' Internal Methods/Events

#Region "Internal Events"

        ''' <summary>
        ''' Friend events, raised only by the On methods of this class. PositionInfoChanged,
        ''' Scrolling and Scrolled follow layout and click processing, and PagerControlResize and
        ''' PaintContentArea come from layout and drawing.
        ''' </summary>
        Friend Event PositionInfoChanged As EventHandler
        Friend Event Scrolling As CancelEventHandler
        Friend Event Scrolled As EventHandler
        Friend Event PagerControlResize As PagerControlResizeEventHandler
        Friend Event PaintContentArea As PaintEventHandler

#End Region ' Internal Events

    End Class

End Namespace
