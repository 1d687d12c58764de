#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization.Formatters.Soap
Imports Microsoft.Win32

#End Region

Namespace Infragistics.Win.UltraWinScrollBar
	<Serializable()> _
	Partial Public Class ScrollBarInfo
        Inherits Infragistics.Shared.SubObjectBase

#Region "Member Variables"

		' Default values.
		'
        Private Const minimumDefault As Int32 = 0
        Private Const maximumDefault As Int32 = 100
        Private Const scrollValueDefault As Int32 = 0
        Private Const smallChangeDefault As Int32 = 1
        Private Const largeChangeDefault As Int32 = 10
        ''' <summary>
        ''' Smallest thumb length in pixels along the track.
        ''' </summary>
        Public Const MinimumThumbSize As Int32 = 8
        Private Const rightToLeftDefault As RightToLeft = System.Windows.Forms.RightToLeft.No
        Private Const showFocusDefault As Boolean = False
        Private Const autoDisableDefault As Boolean = False

        Private Const AutoRepeatDelayDefault As Int32 = 50
        Private Const PriorityScrollingDefault As Boolean = False

        Private _enableChangedHandler As EventHandler
        Private _subObjectDisposedHandler As Infragistics.Shared.SubObjectDisposedEventHandler
        Private _rightToLeftChangedHandler As EventHandler
        Private _orientation As Orientation
        Private _minimum As Int32
        Private _maximum As Int32
        Private scrollValue As Int32

        ' The scrollbar might need to act differently while dragging although
        ' that should not effect the value...
        '
        Private thumbDragScrollValue As Int32
        Private _smallChange As Int32
        Private _largeChange As Int32
        Private scrollThumbSize As Size
        ''' <summary>
        ''' The thumb size is recalculated only when these two versions differ.
        ''' </summary>
        Private scrollThumbSizeVersion As Integer
        Private lastScrollThumbSizeVersion As Integer

        ' Variable used to cache user preference.
        '
        Private userPreferenceChangedHandler As UserPreferenceChangedEventHandler
        ''' <summary>
        ''' Value when the current drag began, restored when the mouse leaves the drag tolerance
        ''' area.
        ''' </summary>
        Private valueAtStartDrag As Int32
        ''' <summary>
        ''' Grab offset along the drag axis, set at drag start and cleared by EndScroll.
        ''' </summary>
        Private offsetAtStartDrag As Int32

        Private _scrollBarLook As ScrollBarLook
        Private _rightToLeft As RightToLeft
        Private _buttonStyle As UIElementButtonStyle
        Private _owningControl As Control

        Private draggingThumb As Boolean
        Private _showsFocus As Boolean

        Private appearances As AppearancesCollection

        Private scrollButtonSize As Size

        ' cache the visible and enabled flags because i don't want
        ' the ui to have to set up a hook to the control
        Private _visible As Boolean
        Private _enabled As Boolean
        Private _autoDisable As Boolean

        ' We need a way to track if we've been canceled or not
        ' as well as a flag we can continually check for while
        ' tracking
        Private scrollCancelled As Boolean

        ''' <summary>
        ''' While set, OnScroll neither raises Scroll nor changes Value. StartThumbDrag and the
        ''' EndScroll step clear it.
        ''' </summary>
        Private preventScrollNotifications As Boolean
        ''' <summary>
        ''' Set by any scroll step and cleared by EndScroll.
        ''' </summary>
        Private scrollInProgress As Boolean

        Private _autoRepeatDelay As Integer
        Private _priorityScrolling As Boolean

        Private _forceMouseOverBorders As Boolean

        Private userPreferenceEventSink As UserPrefChangedEventSink

        ' We need to be able to get back from the object to the scrollbar
        ' element if we are owned by the element.
        Private _scrollBarElement As WeakReference
        ' Cache the last thumb rect.
        Private lastThumbRect As Rectangle

        Private _accessibleDescription As String
		Private _accessibleName As String
		Private autoFocus As Boolean

#End Region 'Member Variables

#Region "Properties"

#Region "Public"

		Public ReadOnly Property OwningControl() As Control
			Get
				Return _owningControl
			End Get
		End Property

		''' <summary>
		''' Gets or sets the orientation of the object.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ScrollBarInfo_P_Orientation")> _
		Public Property Orientation() As Orientation
			Get
				Return _orientation
			End Get
			Set(ByVal value As Orientation)
				If value = _orientation Then Return

				If [Enum].IsDefined(GetType(Orientation), value) = False Then
					Throw New InvalidEnumArgumentException("value", CInt(value), GetType(Orientation))
				Else
					' Orientation selects which track dimension the thumb uses, so the cached size
					' must be recalculated.
					_orientation = value

					' Since the orientation changed, we need to increment the version
					' so the thumb calculations are retriggered
					Me.ScrollThumbVersionChanged()

					' notify listeners that the orientation has changed
					'
					Me.NotifyPropChange(ScrollBarPropertyIds.Orientation)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if the <see cref="Orientation"/> should be serialized.
		''' </summary>
		''' <seealso cref="Orientation"/>
		''' <seealso cref="ResetOrientation"/>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeOrientation() As Boolean
			Return Me._orientation <> ScrollBarInfo.orientationDefault
		End Function

		''' <summary>
		''' Resets the <see cref="Orientation"/> to the default value.
		''' </summary>
		''' <seealso cref="Orientation"/>
		''' <seealso cref="ShouldSerializeOrientation"/>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetOrientation()
			Me.Orientation = ScrollBarInfo.orientationDefault
		End Sub

		''' <summary>
		''' Gets or sets the current minimum value of the object's range of values.
		''' </summary>
		''' <returns>The current minimum value of the object's range.</returns>
		''' <remarks>
		''' <para>Setting this value to be greater than the current maximum, will simply set the maximum to the value being passed into this property. </para>
		''' </remarks>
		<LocalizedDescription("LD_ScrollBarInfo_P_Minimum"), _
		RefreshProperties(RefreshProperties.All), _
		LocalizedCategory("LC_Behavior")> _
		Public Property Minimum() As Integer
			Get
				Return Me._minimum
			End Get
			Set(ByVal value As Integer)
				If Me._minimum = value Then Return

				' Min can't be auto max'ed to max but the other way is ok.
				' 
				If value > Me._maximum Then
					' Raising Maximum first keeps Minimum ≤ Maximum at every step. With 0..100 and
					' Value 50, setting Minimum to 150 raises Maximum to 150, then Value is lifted
					' to 150.
					Me.Maximum = value
				End If

				Me._minimum = value

				' Value is moved through its setter, so ValueChanged fires before the Minimum
				' notification.
				If Me.Value < Me._minimum Then
					Me.Value = Me._minimum
				End If

				' notify listeners that the value changed
				Me.ScrollThumbVersionChanged()
				Me.NotifyPropChange(ScrollBarPropertyIds.Minimum)

			End Set
		End Property

		''' <summary>
		''' Returns/sets a value indicating whether the <see cref="Minimum"/> property should be persisted.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeMinimum() As Boolean
			Return Me.Minimum <> 0
		End Function

		''' <summary>
		''' Resets the <see cref="Minimum"/> to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinimum()
			' Minimum can't exceed maximum so use Math.Min otherwise an exception gets 
			' thrown if maximum happens to be less than the default minimum value.
			' 
			Me.Minimum = Math.Min(ScrollBarInfo.minimumDefault, Me.Maximum)
		End Sub

		''' <summary>
		''' Gets or sets the current maximum value of the object's range of values.
		''' </summary>
		''' <returns>The current maximum value of the object's range.</returns>
		''' <remarks>
		''' <para>Setting this value to be less than the current minimum, will simply set the minimum to the value being passed into this property. </para>
		''' </remarks>
		<LocalizedDescription("LD_ScrollBarInfo_P_Maximum"), _
		RefreshProperties(RefreshProperties.All), _
		LocalizedCategory("LC_Behavior")> _
		Public Property Maximum() As Integer
			Get
				Return Me._maximum
			End Get
			Set(ByVal value As Integer)
                If Me._maximum = value Then Return

				If value < Me._minimum Then
					' Lowering Minimum first keeps Minimum ≤ Maximum. That call cannot move Value,
					' because Value already lies above the new bound.
					Me.Minimum = value
				End If

				Me._maximum = value

				' Value is moved through its setter, so ValueChanged fires before the Maximum
				' notification.
				If Me.Value > Me._maximum Then
					Me.Value = Me._maximum
				End If

				' notify listeners that the value changed
				Me.ScrollThumbVersionChanged()
				Me.NotifyPropChange(ScrollBarPropertyIds.Maximum)

			End Set
		End Property

		''' <summary>
		''' Returns/sets a value indicating whether the <see cref="Maximum"/> property should be persisted.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeMaximum() As Boolean
			Return Me.Maximum <> ScrollBarInfo.maximumDefault
		End Function

		''' <summary>
		''' Resets the <see cref="Maximum"/> to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaximum()
			Me.Maximum = ScrollBarInfo.maximumDefault
		End Sub

		''' <summary>
		''' Gets or sets the scrollbar value
		''' </summary>
		<Bindable(True)> _
		<LocalizedDescription("LD_ScrollBarInfo_P_Value")> _
		<LocalizedCategory("LC_Behavior")> _
	Public Property Value() As Integer
        Get
            Return MyClass.scrollValue
        End Get
        Set(ByVal Value As Integer)
            If MyClass.scrollValue = Value Then Return

            ' Out-of-range values throw rather than being clamped. Value may lie anywhere in
            ' Minimum..Maximum, including above MaximumDragValue.
            If Value > Me.Maximum OrElse Value < Me.Minimum Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_106"), SR.GetString("LE_ArgumentOutOfRangeException_107"))
            End If

            ' The field is updated before listeners are told, so both the property notification
            ' and ValueChanged see the new value.
            MyClass.scrollValue = Value

            ' notify listeners that the value changed
            ' 
            Me.NotifyPropChange(ScrollBarPropertyIds.Value)

            ' notify the public event
            '
            Me.OnValueChanged(EventArgs.Empty)
        End Set
	End Property

    ''' <summary>
    ''' Returns true if the <see cref="Value"/> should be serialized.
    ''' </summary>
    ''' <seealso cref="Value"/>
    ''' <seealso cref="ResetValue"/>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function ShouldSerializeValue() As Boolean
        Return Me.scrollValue <> ScrollBarInfo.scrollValueDefault
    End Function

    ''' <summary>
    ''' Resets the <see cref="Value"/> to its default value.
    ''' </summary>
    ''' <seealso cref="Value"/>
    ''' <seealso cref="ShouldSerializeValue"/>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetValue()
        Me.Value = Me.Minimum
    End Sub

		''' <summary>
		''' Gets or sets a value to be added to or subtracted from the Value property when the up or down scroll-arrow is clicked.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_ScrollBarInfo_P_SmallChange")> _
		Public Property SmallChange() As Integer
			Get
				' The effective small step never exceeds the effective page. The stored value is
				' kept, so SmallChange 20 with LargeChange 10 reads back as 10, and reads 20 again
				' once LargeChange grows.
				Return Math.Min(Me._smallChange, Me.LargeChange)
			End Get
			Set(ByVal value As Integer)
				' Compared against the stored value, not the clamped one the getter returns.
				If Me._smallChange = value Then Return

				If value < 0 Then
					Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_110"), SR.GetString("LE_ArgumentOutOfRangeException_111"))
				Else
					' The small step does not affect the thumb size, so no version bump is needed
					' here.
					Me._smallChange = value

					' notify listeners that the value changed
					Me.NotifyPropChange(ScrollBarPropertyIds.SmallChange)
				End If

			End Set
		End Property

		''' <summary>
		''' Returns true if the <see cref="SmallChange"/> should be serialized.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeSmallChange() As Boolean
			Return Me.SmallChange <> smallChangeDefault
		End Function

		''' <summary>
		''' Resets the <see cref="SmallChange"/> to the default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSmallChange()
			Me.SmallChange = smallChangeDefault
		End Sub

		''' <summary>
		''' Gets or sets a value to be added to or subtracted from the Value property when the user clicks either side of the ScrollBar.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_ScrollBarInfo_P_LargeChange"), RefreshProperties(RefreshProperties.All)> _
		Public Property LargeChange() As Integer
			Get
				' A page never exceeds the number of values. With Minimum 0 and Maximum 4, a
				' stored LargeChange of 10 reads back as 5.
				Return Math.Min(Me._largeChange, Me.Maximum - Me.Minimum + 1)
			End Get
			Set(ByVal value As Integer)
				If Me._largeChange = value Then Return

				If value < 0 Then
					Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_112"), SR.GetString("LE_ArgumentOutOfRangeException_111"))
				Else
					' The page size drives the thumb length, so the cached thumb size must be
					' invalidated.
					Me._largeChange = value

					' notify listeners that the value changed
					Me.ScrollThumbVersionChanged()
					Me.NotifyPropChange(ScrollBarPropertyIds.LargeChange)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if the <see cref="LargeChange"/> should be serialized.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		 Public Function ShouldSerializeLargeChange() As Boolean
			   Return Me.LargeChange <> ScrollBarInfo.largeChangeDefault
		 End Function

		''' <summary>
		''' Resets the <see cref="LargeChange"/> to the default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
			 Public Sub ResetLargeChange()
			   Me.LargeChange = ScrollBarInfo.largeChangeDefault
		End Sub

		Private ReadOnly Property SubObjectDisposedHandler() As Infragistics.Shared.SubObjectDisposedEventHandler
			Get
				If Me._subObjectDisposedHandler Is Nothing Then
					' Cached so the same delegate serves every AddHandler and RemoveHandler pair.
					Me._subObjectDisposedHandler = AddressOf OnSubObjectDisposed
				End If

				Return Me._subObjectDisposedHandler
			End Get
		End Property

		''' <summary>
		''' Returns/sets the <see cref="Infragistics.Win.UltraWinScrollBar.ScrollBarLook"/> settings.
		''' </summary>
		''' <value>Instance of the the <see cref="Infragistics.Win.UltraWinScrollBar.ScrollBarLook"/> object.</value>
		Public Property ScrollBarLook() As ScrollBarLook
			Get
                ' A disposed look is replaced on read. Its handlers are removed first so it no
                ' longer reaches this object.
                If Me._scrollBarLook Is Nothing OrElse Me._scrollBarLook.Disposed Then
                    If Me._scrollBarLook IsNot Nothing Then
                        RemoveHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                        RemoveHandler Me._scrollBarLook.SubObjectDisposed, Me.SubObjectDisposedHandler
                    End If

                    ' Created lazily and shares this object's appearances collection.
                    Me._scrollBarLook = New ScrollBarLook(Me.appearances)

                    AddHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me._scrollBarLook.SubObjectDisposed, Me.SubObjectDisposedHandler
                End If

                Return Me._scrollBarLook
			End Get
			Set(ByVal value As ScrollBarLook)
				' Nothing may be assigned; the getter then creates a default look on the next
				' read.
				If value Is Me._scrollBarLook Then Return

				If Me._scrollBarLook IsNot Nothing Then
					RemoveHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					RemoveHandler Me._scrollBarLook.SubObjectDisposed, Me.SubObjectDisposedHandler
				End If

				Me._scrollBarLook = value

				If Me._scrollBarLook IsNot Nothing Then
					AddHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me._scrollBarLook.SubObjectDisposed, Me.SubObjectDisposedHandler

					If Me.appearances IsNot Nothing Then
						Me._scrollBarLook.InitializeAppearances(Me.appearances)
					End If
				End If

				' notify listener of primary appearance change
				'	
				Me.NotifyPropChange(ScrollBarPropertyIds.ScrollBarLook)
			End Set
		End Property

        ''' <summary>
        ''' Returns true if the <see cref="ScrollBarLook"/> should be serialized.
        ''' </summary>
        ''' <seealso cref="ScrollBarLook"/>
        ''' <seealso cref="ResetScrollBarLook"/>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeScrollBarLook() As Boolean
            ' The field is tested because reading ScrollBarLook would create a look just to
            ' answer.
            Return Me._scrollBarLook IsNot Nothing AndAlso Me._scrollBarLook.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the <see cref="ScrollBarLook"/> to the default value.
        ''' </summary>
        ''' <seealso cref="ScrollBarLook"/>
        ''' <seealso cref="ShouldSerializeScrollBarLook"/>
        Public Sub ResetScrollBarLook()
            ' Uses the field so that resetting does not create a look.
            If Not Me._scrollBarLook Is Nothing Then
                Me._scrollBarLook.Reset()
            End If
        End Sub

		' This is not public since the owner's RightToLeft should be used.
		Private ReadOnly Property RightToLeft() As RightToLeft
			Get
				Return _rightToLeft
			End Get
		End Property

		''' <summary>
		''' Returns/sets a value that determines if the buttons will be displayed in a flat style or 3-D style.
		''' </summary>
		<LocalizedDescription("LD_ScrollBarInfo_P_ButtonStyle"), LocalizedCategory("LC_Appearance")> _
		Public Property ButtonStyle() As UIElementButtonStyle
			Get
				Return Me._buttonStyle
			End Get
			Set(ByVal value As UIElementButtonStyle)
				If Me._buttonStyle = value Then Return

				If [Enum].IsDefined(GetType(UIElementButtonStyle), value) = False Then
					Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(UIElementButtonStyle))
				Else
					Me._buttonStyle = value

					' Notify the scroll bar UIElement that the property has changed.
					Me.NotifyPropChange(ScrollBarPropertyIds.ButtonStyle)
				End If
			End Set
		End Property

        ''' <summary>
        ''' Returns true if the <see cref="ButtonStyle"/> should be serialized.
        ''' </summary>
        ''' <seealso cref="ButtonStyle"/>
        ''' <seealso cref="ResetButtonStyle"/>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeButtonStyle() As Boolean
            Return Me._buttonStyle <> UIElementButtonStyle.Default
        End Function

        ''' <summary>
        ''' Resets the <see cref="ButtonStyle"/> to the default value.
        ''' </summary>
        ''' <seealso cref="ButtonStyle"/>
        ''' <seealso cref="ShouldSerializeButtonStyle"/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonStyle()
            Me.ButtonStyle = UIElementButtonStyle.Default
        End Sub

        ''' <summary>
        ''' Gets the ButtonStyle property value that will be used.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' The ButtonStyleResolved is the value used to paint the element. If the buttonstyle
        ''' of the business object is default then this value is UIElementButtonStyle.Button3D. 
        ''' The ButtonStyleResolved property will not be affected by changes in the operating system settings.
        ''' </para>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
         Public ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                If ButtonStyle = UIElementButtonStyle.Default Then
                    Return UIElementButtonStyle.Button3D
                End If
                Return ButtonStyle
            End Get
        End Property

		Private ReadOnly Property RightToLeftChangedHandler() As EventHandler
			Get
				If Me._rightToLeftChangedHandler Is Nothing Then
					Me._rightToLeftChangedHandler = AddressOf Me.OnRightToLeftChanged
				End If

				Return Me._rightToLeftChangedHandler
			End Get
		End Property

		Private ReadOnly Property EnableChangedHandler() As EventHandler
			Get
				If Me._enableChangedHandler Is Nothing Then
					Me._enableChangedHandler = AddressOf Me.OnEnabledChanged
				End If

				Return Me._enableChangedHandler
			End Get
		End Property

        Public ReadOnly Property IsThumbInDrag() As Boolean
            Get
                Return Me.draggingThumb
            End Get
        End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property ShowsFocus() As Boolean
			Get
				Return Me._showsFocus
			End Get
			Set(ByVal value As Boolean)
				If Me._showsFocus = value Then Return

				Me._showsFocus = value

                Me.NotifyPropChange(ScrollBarPropertyIds.ShowsFocus)
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public Property Visible() As Boolean
			Get
				Return Me._visible
			End Get
			Set(ByVal value As Boolean)
				If Me._visible = value Then Return

				Me._visible = value

				Me.NotifyPropChange(ScrollBarPropertyIds.Visible)
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property MaximumDragValue() As Integer
			Get
				' The highest value a thumb drag can reach, which is the start of the last full
				' page. With 0..100 and LargeChange 10 this is 91; with LargeChange 0 it clamps to
				' Maximum.
				Dim dragValue As Integer = Me.Maximum - Me.LargeChange + 1
				Return Math.Max(Me.Minimum, Math.Min(dragValue, Me.Maximum))
			End Get
		End Property

        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal Value As Boolean)
                If Me._enabled = Value Then Return

                Me._enabled = Value

                Me.NotifyPropChange(ScrollBarPropertyIds.Enabled)
            End Set
        End Property

        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property EnabledResolved() As Boolean
            Get
                If Me._enabled = False Then
                    Return False
                End If

                ' With AutoDisable set, the bar reports disabled once the whole range fits in one
                ' page. LargeChange is capped at Maximum − Minimum + 1, so for 0..9 any
                ' LargeChange of 10 or more disables it.
                If Me._autoDisable = False Then
                    Return True
                End If

                ' Only auto-disable if all of the items are appearing in the
                ' visible area
                '
                Return If((Me.Maximum - Me.Minimum + 1) > Me.LargeChange, True, False)
            End Get
        End Property

        <LocalizedDescription("LD_ScrollBarInfo_P_AutoDisable"), LocalizedCategory("LC_Behavior")> _
         Public Property AutoDisable() As Boolean
            Get
                Return Me._autoDisable
            End Get
            Set(ByVal Value As Boolean)
                If Me._autoDisable = Value Then Return

                Me._autoDisable = Value

                Me.NotifyPropChange(ScrollBarPropertyIds.AutoDisable)
            End Set
        End Property

        ''' <summary>
        ''' Resets the <see cref="AutoDisable"/> to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
         Public Sub ResetAutoDisable()
            Me.AutoDisable = ScrollBarInfo.autoDisableDefault
        End Sub

        ''' <summary>
        ''' Returns true if the scroll has been cancelled.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property IsScrollCancelled() As Boolean
            Get
                Return Me.scrollCancelled
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsScrollInProgress() As Boolean
            Get
                Return Me.scrollInProgress
            End Get
        End Property

        <DefaultValue(AutoRepeatDelayDefault)> _
        <LocalizedDescription("LD_ScrollBarInfo_P_AutoRepeatDelay"), LocalizedCategory("LC_Behavior")> _
        Public Property AutoRepeatDelay() As Integer
            Get
                Return Me._autoRepeatDelay
            End Get
            Set(ByVal Value As Integer)
                If Me._autoRepeatDelay = Value Then Return

                If Value < 0 Then
                    ' Negative delays throw NotSupportedException; zero is accepted.
                    Throw New NotSupportedException( SR.GetString("LE_NotSupportedException_113") )
                End If

                Me._autoRepeatDelay = Value

                Me.NotifyPropChange(ScrollBarPropertyIds.AutoRepeatDelay)
            End Set
        End Property

        <DefaultValue(PriorityScrollingDefault)> _
        <LocalizedDescription("LD_ScrollBarInfo_P_PriorityScrolling"), LocalizedCategory("LC_Behavior")> _
        Public Property PriorityScrolling() As Boolean
            Get
                Return Me._priorityScrolling
            End Get
            Set(ByVal Value As Boolean)
                If Me._priorityScrolling = Value Then Return

                Me._priorityScrolling = Value

                Me.NotifyPropChange(ScrollBarPropertyIds.PriorityScrolling)
            End Set
        End Property

        Friend Property ForceMouseOverBorders() As Boolean
            Get
                Return Me._forceMouseOverBorders
            End Get
            Set(ByVal Value As Boolean)
                Me._forceMouseOverBorders = Value
            End Set
        End Property

        Friend ReadOnly Property ThumbRect() As Rectangle
            Get
                Return Me.lastThumbRect
            End Get
        End Property

        <DefaultValue(CType(Nothing, String))> _
        Public Property AccessibleName() As String
            Get
                Return Me._accessibleName
            End Get
            Set(ByVal Value As String)
                Me._accessibleName = Value
            End Set
        End Property
        <DefaultValue(CType(Nothing, String))> _
        Public Property AccessibleDescription() As String
            Get
                Return Me._accessibleDescription
            End Get
            Set(ByVal Value As String)
                Me._accessibleDescription = Value
            End Set
        End Property

        <Browsable(False)> _
        Public Property SetFocusOnClick() As Boolean
            Get
                Return Me.autoFocus
            End Get
            Set(ByVal Value As Boolean)
                Me.autoFocus = Value
            End Set
        End Property

#End Region 'Public

#Region "Private/Internal"

        Friend Property ScrollBarElement() As UIElement
            Get
                ' The element is held weakly, so this object never keeps it alive. Once it is
                ' collected, or if it was never set, this returns Nothing. Assigning Nothing
                ' stores a dead reference.
                If Me._scrollBarElement Is Nothing OrElse Not Me._scrollBarElement.IsAlive Then
                    Return Nothing
                End If

                Return TryCast(Me._scrollBarElement.Target, UIElement)
            End Get
            Set(ByVal Value As UIElement)
                Me._scrollBarElement = New WeakReference(Value)
            End Set
        End Property

#End Region 'Private/Internal

#End Region 'Properties

#Region "Methods"

#Region "Public Methods"

		Public Sub Activate(ByVal owningControl As Control)
            ' An instance binds to one control for its life. A second call throws and Nothing is
            ' ignored.
            If Me._owningControl IsNot Nothing Then
                Throw New NotSupportedException( SR.GetString("LE_NotSupportedException_114") )
            ElseIf owningControl Is Nothing Then
                Return
            End If

            Me._owningControl = owningControl
            ' Cached here and refreshed only through RightToLeftChanged.
            Me._rightToLeft = Me._owningControl.RightToLeft

            AddHandler Me._owningControl.RightToLeftChanged, Me.RightToLeftChangedHandler
            AddHandler Me._owningControl.EnabledChanged, Me.EnableChangedHandler
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Look changes are forwarded under the ScrollBarLook id with the original change
            ' attached, so the element can tell which setting changed.
            If TypeOf propChangeInfo.PropId Is ScrollBarPropertyIds Then
                Dim propId As ScrollBarPropertyIds = CType(propChangeInfo.PropId, ScrollBarPropertyIds)

                Select Case propId
                    ' Showing min/max buttons or moving the arrows changes the track length, so
                    ' the cached thumb size is invalidated.
                    Case ScrollBarPropertyIds.MinMaxButtonsVisible, ScrollBarPropertyIds.ScrollBarArrowStyle
                        Me.ScrollThumbVersionChanged()
                End Select

                ' Pass the prop change of the sub object along so the ui element
                ' can check the source of the prop change.
                '
                Me.NotifyPropChange(ScrollBarPropertyIds.ScrollBarLook, propChangeInfo)

            End If

            MyBase.OnSubObjectPropChanged(propChangeInfo)
        End Sub

		Private Sub OnSubObjectDisposed(ByVal subObject As Infragistics.Shared.SubObjectBase)
			' Only the current look is detached. The next read of ScrollBarLook creates a new one.
			If subObject Is Me._scrollBarLook Then
				RemoveHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				RemoveHandler Me._scrollBarLook.SubObjectDisposed, Me.SubObjectDisposedHandler
				Me._scrollBarLook = Nothing

				If Not Me.Disposed Then
					Me.NotifyPropChange(ScrollBarPropertyIds.ScrollBarLook)
				End If
			End If
		End Sub

		' Event handler for change in RightToLeft property.
		'
		Private Sub OnRightToLeftChanged(ByVal sender As Object, ByVal e As EventArgs)
			' Senders other than the owning control are ignored.
			If sender Is Me._owningControl Then
				Me._rightToLeft = OwningControl.RightToLeft

				Me.NotifyPropChange(ScrollBarPropertyIds.RightToLeft)
			End If
		End Sub

		Private Sub OnEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
			' If the owning control is availble then rely on that.
			'
			If sender Is Me._owningControl Then
				' The cached _enabled flag is not changed by the owner; only listeners are told.
				Me.NotifyPropChange(ScrollBarPropertyIds.Enabled)
			End If
		End Sub

		' Notifies the scroll bar UIElement that the size has changed.
		'
		Friend Sub ScrollBarResized()
			Me.ScrollThumbVersionChanged()
		End Sub

		Private Function DoesScrollThumbNeedRecalculation() As Boolean
            Return Not (Me.scrollThumbSizeVersion = Me.lastScrollThumbSizeVersion)
        End Function

		''' <summary>
		''' Bumps the version that keys the cached thumb size. Anything that changes the page size,
		''' the range or the track length must call this, or GetScrollThumbRect keeps the old size.
		''' </summary>
		Private Sub ScrollThumbVersionChanged()
			' Visual Basic checks integer overflow, so adding one at Integer.MaxValue would throw.
			' Wrapping is enough because the cache only compares versions for equality.
			If Me.scrollThumbSizeVersion = Integer.MaxValue Then
				Me.scrollThumbSizeVersion = Integer.MinValue
			Else
				Me.scrollThumbSizeVersion += 1
			End If
		End Sub

		' The thumb size is only recalculated when the thumb version has changed;
		' otherwise the cached size is used.
		'
		Friend Function GetScrollThumbRect(ByVal scrollTrackRect As Rectangle) As Rectangle
            ' If the mouse is in the drag, use the the thumbDragScrollValue.
			'
			Dim iValue As Integer = If(Me.IsThumbInDrag, Me.thumbDragScrollValue, Value)

			' The thumb covers the positions Minimum..Maximum+1-LargeChange, the same bound as
			' MaximumDragValue. With Minimum 0, Maximum 100 and LargeChange 10, range is 91.
			Dim maximum As Integer = Me.Maximum + 1 - Me.LargeChange
			Dim minimum As Integer = Me.Minimum
			Dim range As Integer = maximum - minimum

			Dim length As Integer = If(Me._orientation = Windows.Forms.Orientation.Vertical, scrollTrackRect.Height, scrollTrackRect.Width)

			Dim thumbSize As Size
			Dim thumbLength As Integer
			Dim thumbPercent As Single
			' The cached size ignores scrollTrackRect. A new track size is picked up only after
			' ScrollBarResized or another version bump.
			If Me.DoesScrollThumbNeedRecalculation() Then
				' With LargeChange 0 the thumb length is the system scroll bar thickness, and this
				' branch does not clamp it to the track length.
				If Me.LargeChange = 0 Then
					thumbLength = If(Me._orientation = Windows.Forms.Orientation.Vertical, SystemInformation.HorizontalScrollBarHeight, SystemInformation.VerticalScrollBarWidth)
				ElseIf Me.Minimum = Me.Maximum Then
					' A single-value range fills the whole track.
					thumbLength = length
				Else
					' The thumb's share of the track is one page over the whole range. With range
					' 91 and LargeChange 10 on a 200 pixel track: 10 / 101 × 200 = 19.8, rounded
					' to 20.
					thumbPercent = CSng(Me.LargeChange) / CSng(range + Me.LargeChange)

					' Adding 0.5 before Fix rounds halves up for non-negative values; CInt alone
					' would round halves to even.
					thumbLength = CInt(Fix(length * thumbPercent + 0.5))
					' Never shorter than MinimumThumbSize, so very large ranges keep a thumb that
					' can be grabbed, and never longer than the track.
					thumbLength = Math.Min(Math.Max(MinimumThumbSize, thumbLength), length)
				End If

				If Me._orientation = Windows.Forms.Orientation.Vertical Then
					thumbSize = New Size(scrollTrackRect.Width, thumbLength)
				Else
					thumbSize = New Size(thumbLength, scrollTrackRect.Height)
				End If

				' Records the version this size belongs to, so later calls reuse it until the next
				' bump.
				Me.lastScrollThumbSizeVersion = Me.scrollThumbSizeVersion

				Me.scrollThumbSize = thumbSize
			Else
				thumbSize = Me.scrollThumbSize
				thumbLength = If(Me._orientation = Windows.Forms.Orientation.Vertical, thumbSize.Height, thumbSize.Width)
			End If

			Dim percentage As Double = 0
			' Values past the last page position are clamped to the end of the track, and a zero
			' range leaves the thumb at the start. Continuing the example, Value 45 gives 45 / 91
			' = 0.4945, and 0.4945 × (200 − 20) + 0.5 truncates to an offset of 89.
			If range <> 0 Then
				' Subtract the minimum from value as we want the percentage for the
				' value which is relative to the minimum.
				'
				percentage = Math.Min(iValue - minimum, range) / CDbl(range)
			End If

            Dim thumbOffset As Integer = CInt(Fix(percentage * (length - thumbLength) + 0.5))

            Dim loc As Point
            If RightToLeft = Windows.Forms.RightToLeft.No Then
                If _orientation = Windows.Forms.Orientation.Vertical Then
                    loc = New Point(scrollTrackRect.X, scrollTrackRect.Y + thumbOffset)
                Else
                    loc = New Point(scrollTrackRect.X + thumbOffset, scrollTrackRect.Y)
                End If
            Else
                If _orientation = Windows.Forms.Orientation.Vertical Then
                    loc = New Point(scrollTrackRect.X, scrollTrackRect.Y + thumbOffset)
                Else
                    ' Right-to-left mirrors only horizontal bars, measuring the offset back from
                    ' the right edge. In the example the thumb spans Right − 109 to Right − 89.
                    loc = New Point(scrollTrackRect.Right - (thumbOffset + thumbLength), scrollTrackRect.Y)
                End If
            End If

            Dim thumbRect As New Rectangle(loc, thumbSize)

            ' Set the last thumb rect.
            Dim oldBounds As Rectangle = lastThumbRect
            lastThumbRect = thumbRect
            ' If the thumb rect changed and we display focus, notify so that the
            ' accessibility info on the track gets updated.
            If thumbRect <> oldBounds AndAlso ShowsFocus Then
                ' Raised only when ShowsFocus is set, so accessibility clients follow the thumb
                ' bounds only for bars that show focus.
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbRect)
            End If

            Return Me.lastThumbRect

        End Function

        ''' <summary>
        ''' Initializes the ScrollBarInfo object.
        ''' </summary>
        ''' <param name="minimum">Minimum value of the range of the set of values that the scrollbar represents.</param>
        ''' <param name="maximumDragValue">Maximum drag value.</param>
        ''' <param name="smallChange">The smallChange value.</param>
        ''' <param name="largeChange">The largeChange value.</param>
        ''' <remarks>
        ''' <para class="body">
        ''' This method initializes the ScrollBarInfo object and sets the <see cref="Minimum"/>, 
        ''' the <see cref="Maximum"/> drag value, the <see cref="SmallChange"/> and the <see cref="LargeChange"/> properties all at once. For large ranges 
        ''' of values setting the properties individually triggers a dirty metrics in the element and adds 
        ''' to painting overhead. Use this method to eliminate the overhead of the
        ''' multiple recalculations for the different property sets.
        ''' </para>
        ''' </remarks>
        Public Sub Initialize(ByVal minimum As Integer, ByVal maximumDragValue As Integer, ByVal smallChange As Integer, ByVal largeChange As Integer)
            If smallChange < 0 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_110"), smallChange, SR.GetString("LE_ArgumentOutOfRangeException_115"))
            End If

            If largeChange < 0 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_112"), largeChange, SR.GetString("LE_ArgumentOutOfRangeException_116"))
            End If

            If maximumDragValue < minimum Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_117"), maximumDragValue, SR.GetString("LE_ArgumentOutOfRangeException_118"))
            End If


            ' The caller passes the last drag position, and Maximum is derived by adding one page
            ' less one. With minimum 0, maximumDragValue 91 and largeChange 10, Maximum becomes
            ' 100, the inverse of MaximumDragValue.
            Dim actualMaximum As Integer
            If largeChange = 0 Then
                actualMaximum = maximumDragValue
            Else
                actualMaximum = (maximumDragValue - 1 + largeChange)
            End If

            If actualMaximum < minimum Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_185", actualMaximum))
            End If

            Dim minChanged As Boolean = Me._minimum <> minimum
            Dim maxChanged As Boolean = Me._maximum <> actualMaximum

            Dim smallChangeChanged As Boolean = Me._smallChange <> smallChange
            Dim largeChangeChanged As Boolean = Me._largeChange <> largeChange

            ' The fields are assigned directly, so the setters' cross-clamping and per-setter
            ' notifications do not run in between. Notifications follow afterwards, only for
            ' values that changed.
            Me._minimum = minimum
            Me._maximum = actualMaximum
            Me._smallChange = smallChange
            Me._largeChange = largeChange

            Me.ScrollThumbVersionChanged()


            ' Raise the property change notifications for the values that changed.
            '
            If minChanged Then
                Me.NotifyPropChange(ScrollBarPropertyIds.Minimum)
            End If
            If maxChanged Then
                Me.NotifyPropChange(ScrollBarPropertyIds.Maximum)
            End If
            If largeChangeChanged Then
                Me.NotifyPropChange(ScrollBarPropertyIds.LargeChange)
            End If
            If smallChangeChanged Then
                Me.NotifyPropChange(ScrollBarPropertyIds.SmallChange)
            End If

            ' Value is clamped to the drag range, not to Maximum. Only a property notification is
            ' raised here; ValueChanged does not fire.
            If Me.scrollValue > maximumDragValue Then
                Me.scrollValue = maximumDragValue
                Me.NotifyPropChange(ScrollBarPropertyIds.Value)
            ElseIf Me.scrollValue < minimum Then
                Me.scrollValue = minimum
                Me.NotifyPropChange(ScrollBarPropertyIds.Value)
            End If

        End Sub


        ''' <summary>
        ''' Gets the maximum drag value of the ScrollBar, given a minimum, maximum and largeChange value.
        ''' </summary>
        ''' <param name="minimum">The minimum value.</param>
        ''' <param name="maximum">The maximum value.</param>
        ''' <param name="largeChange">The largeChange value.</param>
        ''' <returns>The maximum drag value.</returns>
        Public Function GetMaximumDragValue(ByVal minimum As Integer, ByVal maximum As Integer, ByVal largeChange As Integer) As Integer
            Dim aMaximum As Integer

            If largeChange < 0 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_112"), largeChange, SR.GetString("LE_ArgumentOutOfRangeException_111"))
            End If

            ' Empty or inverted ranges return maximum, and largeChange 0 returns maximum.
            ' Otherwise the page is capped to the range size. For 0..100, largeChange 10 gives 91,
            ' and largeChange 500 is capped at 101, giving 0.
            If minimum >= maximum Then
                aMaximum = maximum
            ElseIf largeChange = 0 Then
                aMaximum = maximum
            Else
                Dim aLargeChange As Integer = Math.Min(largeChange, maximum - minimum + 1)
                aMaximum = maximum - aLargeChange + 1
            End If

            Return aMaximum
        End Function

		Friend Sub MinMaxButtonPressed(ByVal direction As ScrollButton)
			' All the events and value changes are happening when the mouse is down.
			'
			Dim aValue As Integer = Value
			' Right-to-left is resolved before the direction test, so on a mirrored bar the left
			' button moves toward Maximum.
			direction = Me.ToggleDirectionForRightToLeft(direction)
            Dim aScrollEvent As ScrollEventType

            Select Case direction
                Case ScrollButton.Down, ScrollButton.Right
                    ' The last page position, not Maximum, matching MaximumDragValue. The clamp
                    ' below keeps it in range when LargeChange is 0.
                    aValue = Maximum + 1 - LargeChange
                    aScrollEvent = ScrollEventType.Last

                Case Else
                    aValue = Minimum
                    aScrollEvent = ScrollEventType.First
            End Select

			aValue = Math.Min( Math.Max( aValue, Minimum ), Maximum )

			' Only the Scroll path is used; OnScroll commits the value.
			Me.OnScroll(New ScrollEventArgs(aScrollEvent, aValue))

		End Sub

        Friend Sub SmallIncrement(ByVal direction As ScrollButton)
            ' All the events and value changes are happening when the mouse is down.
            '
            Dim aValue As Integer = Value
            direction = Me.ToggleDirectionForRightToLeft(direction)
            Dim aScrollEvent As ScrollEventType

            Select Case direction
                Case ScrollButton.Down, ScrollButton.Right
                    If aValue <= Maximum Then aValue = aValue + SmallChange
                    aScrollEvent = ScrollEventType.SmallIncrement

                Case Else
                    If aValue >= Minimum Then aValue = aValue - SmallChange
                    aScrollEvent = ScrollEventType.SmallDecrement
            End Select

            ' Handle the case when the largeChange is 0. In that case there is no
            ' visible area, therefore the value used to paint the thumb should be
            ' max (minimum value).
            '
            If aValue > Maximum - LargeChange Then
                ' Anything past the start of the last page lands on that start, the same bound a
                ' thumb drag can reach.
                aValue = Maximum - LargeChange + 1
            End If

            ' Also handle the case when when value is less than minimum
            ' while scrolling.
            '
            If aValue < Minimum Then
                aValue = Minimum
            End If

            aValue = Math.Min(Math.Max(aValue, Minimum), Maximum)

            ' Unlike LargeIncrement, a Scroll event is raised even when the value is already at an
            ' end.
            Me.OnScroll(New ScrollEventArgs(aScrollEvent, aValue))
        End Sub

        Friend Sub LargeIncrement(ByVal direction As ScrollButton)
            ' All the events and value changes are happening when the mouse is down.
            '
            Dim aValue As Integer = Value
            direction = Me.ToggleDirectionForRightToLeft(direction)

            Dim aScrollEvent As ScrollEventType

            Select Case direction
                Case ScrollButton.Down, ScrollButton.Right
                    If aValue <= Maximum Then aValue = aValue + LargeChange
                    aScrollEvent = ScrollEventType.LargeIncrement

                Case Else
                    If aValue >= Minimum Then aValue = aValue - LargeChange
                    aScrollEvent = ScrollEventType.LargeDecrement
            End Select

            ' Handle the case when the largeChange is 0. In that case there is no
            ' visible area, therefore the value used to paint the thumb should be
            ' max (minimum value).
            '
            If aValue > Maximum - LargeChange Then
                aValue = Maximum - LargeChange + 1
            End If

            ' Also handle the case when when value is less than minimum
            ' while scrolling.
            '
            If aValue < Minimum Then
                aValue = Minimum
            End If

            aValue = Math.Min(Math.Max(aValue, Minimum), Maximum)
            ' Don't fire the scroll event if the value won't change
            If Me.Value = aValue Then
                Return
            End If

            Me.OnScroll(New ScrollEventArgs(aScrollEvent, aValue))
        End Sub

        Friend Sub EndScroll()
            ' The EndScroll step is what clears IsScrollInProgress and the cancel flags in
            ' OnScroll, so every scroll sequence must finish here.
            Me.OnScroll(New ScrollEventArgs(ScrollEventType.EndScroll, Me.Value))
            ' Cleared so a later drag never reuses an old grab offset.
            Me.offsetAtStartDrag = 0
        End Sub


        Friend Sub StartThumbDrag(ByVal offsetX As Integer, ByVal offsetY As Integer)

            ' Cleared so a cancel issued during an earlier scroll does not silence this drag.
            Me.preventScrollNotifications = False

            Me.valueAtStartDrag = Me.Value

            ' While dragging, the thumb is painted from thumbDragScrollValue, so it starts at the
            ' current value.
            Me.thumbDragScrollValue = Me.Value

            Me.draggingThumb = True

            If Me._orientation = Windows.Forms.Orientation.Vertical Then
                ' The grab offset along the drag axis. ThumbDragMove subtracts it from each mouse
                ' position.
                Me.offsetAtStartDrag = offsetY
            Else
                Me.offsetAtStartDrag = offsetX
            End If

            ' This first ThumbTrack step sets IsScrollInProgress.
            Me.OnScroll(New ScrollEventArgs(ScrollEventType.ThumbTrack, Me.Value))
        End Sub

        Friend Sub ThumbDragMove(ByVal trackElement As ScrollTrackUIElement, ByVal x As Integer, ByVal y As Integer)
            ' If the mouse is too far away from the scroll bar, then we will put
            ' the value back to the position that existed when the drag started.
            '
            If trackElement Is Nothing Then
                Return
            End If

            Dim barElement As ScrollBarUIElement = TryCast(trackElement.GetAncestor(GetType(ScrollBarUIElement)), ScrollBarUIElement)

            If barElement Is Nothing Then
                Return
            End If

            Dim rectAllowed As Rectangle = barElement.Rect

            Dim ptCurrentMouse As New Point(x, y)

            ' The drag tolerance is eight bar thicknesses across the bar and two system scroll bar
            ' sizes along it. Leaving it puts the value back to where the drag started.
            If Me._orientation = Windows.Forms.Orientation.Vertical Then
                ' We multiply with the width of the scroll bar element.
                '
                rectAllowed.Inflate(8 * barElement.Rect.Width, 2 * SystemInformation.HorizontalScrollBarHeight)
            Else
                ' We multiply with the height of the scroll bar element.
                '
                rectAllowed.Inflate(2 * SystemInformation.VerticalScrollBarWidth, 8 * barElement.Rect.Height)
            End If

            Dim position As Integer


            ' If the mouse moves outside this allowed rect, then reset the position
            ' to what it was at the start of the drag.
            '
            If Not rectAllowed.Contains(ptCurrentMouse) Then
                position = Me.valueAtStartDrag

                ' Otherwise calculate a new position based on the current mouse
                ' position inside the boundaries of the trackElement.
                '
            Else
                Dim rectWork As Rectangle = trackElement.RectInsideBorders
                Dim maxSpaceInThumb As Integer ' used by the length calculations
                Dim spaceInThumb As Integer ' used by the length calculations

                If Me._orientation = Windows.Forms.Orientation.Vertical Then
                    ptCurrentMouse.Y = ptCurrentMouse.Y - Me.offsetAtStartDrag

                    maxSpaceInThumb = rectWork.Height - Me.scrollThumbSize.Height
                    spaceInThumb = ptCurrentMouse.Y - rectWork.Top
                Else
                    ptCurrentMouse.X = ptCurrentMouse.X - Me.offsetAtStartDrag

                    If Me.RightToLeft = Windows.Forms.RightToLeft.No Then
                        spaceInThumb = ptCurrentMouse.X - rectWork.Left
                    Else
                        ' Mirrored horizontal bars measure from the right edge less the thumb
                        ' width, so moving left increases the value.
                        spaceInThumb = rectWork.Right - ptCurrentMouse.X - Me.scrollThumbSize.Width
                    End If

                    maxSpaceInThumb = rectWork.Width - Me.scrollThumbSize.Width
                End If

                ' Use a percentage calculation and the max length available
                ' to derive the new scroll position.
                '
                spaceInThumb = Math.Max(Math.Min(maxSpaceInThumb, spaceInThumb), 0)
                Dim maximum As Integer = Me.Maximum + 1 - Me.LargeChange
                Dim minimum As Integer = Me.Minimum
                Dim iRange As Integer = maximum - minimum
                ' Maps the thumb offset linearly onto the drag range, rounding halves up. With a
                ' 200 pixel track and a 20 pixel thumb (180 free), an offset of 90 and a range of
                ' 91 give 91 × 90 / 180 + 0.5 = 46, plus Minimum.
                position = CInt(Fix(CSng(iRange) * CSng(spaceInThumb) / maxSpaceInThumb + 0.5F)) + Me.Minimum

                ' Make sure that position is at least equal to the min and the maximum
                ' value allowed to be drawn.
                '
                position = Math.Min(Math.Max(position, Me.Minimum), Me.Maximum)
            End If


            ' Only update the position if it's different than the current position.
            '
            If position = Me.Value Then
                Return
            End If


            ' Don't change the Value property. The element recalculates the
            ' thumb rect based on the thumbDragScrollValue.
            '
            Me.thumbDragScrollValue = position

            ' Lets the element reposition the thumb from thumbDragScrollValue.
            Me.NotifyPropChange(ScrollBarPropertyIds.ThumbReposition)

            ' Fire the OnScroll with ThumbTrack event type.
            ' 
            Me.OnScroll(New ScrollEventArgs(ScrollEventType.ThumbTrack, position))

            ' Also pass in the control to the Update method so the owning control
            ' gets updated.
            '
            If Nothing IsNot Me.OwningControl Then
                UltraControlBase.UpdateHelper(Me.OwningControl)
            End If
        End Sub

        Friend Sub EndThumbDrag()
            ' set the flag so user script knows the drag has completed
            Me.draggingThumb = False
            ' The drag flag is cleared first, so thumb drawing goes back to Value. ThumbPosition
            ' then reports the final value, followed by EndScroll.
            Me.OnScroll(New ScrollEventArgs(ScrollEventType.ThumbPosition, Me.Value))
            Me.EndScroll()
        End Sub

        Private Function ToggleDirectionForRightToLeft(ByVal direction As ScrollButton) As ScrollButton
            ' The drawing code reverses the direction for right to left, and the
            ' user expects the value to make sense based on what they can see.
            '
            If RightToLeft = Windows.Forms.RightToLeft.Yes Then
                ' Only horizontal directions are swapped; vertical bars are not mirrored.
                Select Case direction
                    Case ScrollButton.Right
                        Return ScrollButton.Left

                    Case ScrollButton.Left
                        Return ScrollButton.Right
                End Select
            End If

            Return direction
        End Function

#Region "ShouldSerialize/Reset Generated"

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeLargeChange() OrElse _
				Me.ShouldSerializeMaximum() OrElse _
				Me.ShouldSerializeMinimum() OrElse _
				Me.ShouldSerializeOrientation() OrElse _
				Me.ShouldSerializeSmallChange() OrElse _
				Me.ShouldSerializeScrollBarLook() OrElse _
				Me.ShouldSerializeButtonStyle() OrElse _
				Me.ShouldSerializeValue() OrElse _
				Me.ShouldSerializeAutoDisable() OrElse _
				Me._accessibleDescription IsNot Nothing OrElse _
				Me._accessibleName IsNot Nothing OrElse _
				Me.AutoRepeatDelay <> AutoRepeatDelayDefault
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub Reset()
            Me.ResetOrientation()
            Me.ResetButtonStyle()

            ' Widening the range first means ResetMinimum and ResetMaximum never push the other
            ' bound and never hit their equality early-return. Both defaults are restored and both
            ' notifications raised, whatever the current range is.
            Me._minimum = Integer.MinValue
            Me._maximum = Integer.MaxValue

			Me.AutoRepeatDelay = AutoRepeatDelayDefault

            Me.ResetMinimum()
            Me.ResetMaximum()
            ' Runs after the range is restored, so Value ends at the restored Minimum.
            Me.ResetValue()
            Me.ResetLargeChange()
            Me.ResetSmallChange()
            Me.ResetAutoDisable()

            Me._accessibleDescription = Nothing
            Me._accessibleName = Nothing
        End Sub 

#End Region 'ShouldSerialize/Reset Generated

#End Region 'Public Methods

#Region "Base class overrides"

        Protected Overrides Sub OnDispose()
            ' Handlers are removed before the references are dropped, so the owner control and the
            ' look no longer call into a disposed object.
            If Me._owningControl IsNot Nothing Then
                RemoveHandler Me._owningControl.EnabledChanged, Me.EnableChangedHandler
                RemoveHandler Me._owningControl.RightToLeftChanged, Me.RightToLeftChangedHandler
                Me._owningControl = Nothing
            End If

            If Me._scrollBarLook IsNot Nothing Then
                RemoveHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                RemoveHandler Me._scrollBarLook.SubObjectDisposed, Me.SubObjectDisposedHandler
                Me._scrollBarLook = Nothing
            End If

            ' The assert gives the release UI window permission. Any failure is swallowed so the
            ' base disposal still runs.
            Try
                Dim perm As New Security.Permissions.UIPermission( _
                    Security.Permissions.UIPermissionWindow.AllWindows)
                perm.Assert()

                ' Release user preference event sink.
                '
                Me.DisposeUserPrefChanged()
            Catch
            End Try

            MyBase.OnDispose()
        End Sub

#End Region 'Base class overrides

#Region "Operations"

#Region "Displaying"

        Private Sub DisposeUserPrefChanged()
            ' Releasing the sink unhooks the static SystemEvents subscription. Both references are
            ' cleared, so a second call does nothing.
            If Me.userPreferenceChangedHandler IsNot Nothing Then
                If Me.userPreferenceEventSink IsNot Nothing Then
                    Me.userPreferenceEventSink.Release()
                    Me.userPreferenceEventSink = Nothing
                End If

                Me.userPreferenceChangedHandler = Nothing
            End If
        End Sub

        Public Sub Show()
            Me.Visible = True
        End Sub

        Public Sub Hide()
            Me.Visible = False
        End Sub

        ''' <summary>
        ''' The handler is kept in a field because the sink holds it only weakly. Without this field
        ''' it could be collected, and preference changes would stop arriving.
        ''' </summary>
        Private Sub InitUserPreferenceChanged()
            Me.userPreferenceChangedHandler = AddressOf Me.OnUserPreferenceChanged
            Me.userPreferenceEventSink = New UserPrefChangedEventSink(Me.userPreferenceChangedHandler)
        End Sub

        ''' <summary>
        ''' Stops the scroll operation.
        ''' <seealso cref="P:Infragistics.Win.UltraWinScrollBar.ScrollBarInfo.IsScrollInProgress" />
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' <seealso cref="P:Infragistics.Win.UltraWinScrollBar.ScrollBarInfo.IsScrollInProgress" /> property indicates if the scroll is in progress. Note that if 
        ''' the scroll has been canceled, <seealso cref="P:Infragistics.Win.UltraWinScrollBar.ScrollBarInfo.IsScrollCancelled" /> property 
        ''' remains set till the current scroll gets completely canceled. This gives the application the ability to know that a cancel
        ''' was attempted while the scroll was being performed.
        ''' </para>
        ''' </remarks>
        Public Sub CancelScroll()
            Me.CancelScroll(True)
        End Sub

        ''' <summary>
        ''' Stops the scroll operation.
        ''' </summary>
        ''' <param name="preventScrollNotifications">If false then the grid fires events when canceling the scroll. Therefore it's possible
        ''' for the operation to get sucessfully canceled in the Scroll events handlers.</param>
        ''' <seealso cref="P:Infragistics.Win.UltraWinScrollBar.ScrollBarInfo.IsScrollInProgress" />
        ''' <remarks>
        ''' <para class="body">
        ''' <seealso cref="P:Infragistics.Win.UltraWinScrollBar.ScrollBarInfo.IsScrollInProgress" /> property indicates if the scroll is in progress. Note that if 
        ''' the scroll has been canceled, <seealso cref="P:Infragistics.Win.UltraWinScrollBar.ScrollBarInfo.IsScrollCancelled" /> property 
        ''' remains set till the current scroll gets completely canceled. This gives the application the ability to know that a cancel
        ''' was attempted while the scroll was being performed.
        ''' </para>
        ''' </remarks>
        Public Sub CancelScroll(ByVal preventScrollNotifications As Boolean)
            ' A cancel outside a scroll has no effect. Otherwise IsScrollCancelled stays set until
            ' the EndScroll that closes this scroll.
            If Not Me.IsScrollInProgress Then
                Return
            End If

            ' Set the preventScrollNotifications flag.
            Me.preventScrollNotifications = preventScrollNotifications

            ' Set the scrollCanceled flag so that object can stop acting on user input.
            Me.scrollCancelled = True

            ' Stops painting the thumb from thumbDragScrollValue at once.
            Me.draggingThumb = False

            ' Notify the property change so scroll bar element stops acting on user input.
            Me.NotifyPropChange(ScrollBarPropertyIds.CancelScroll)
        End Sub

        Public Overridable Function CreateAccessibilityInstance(ByVal parent As System.Windows.Forms.AccessibleObject, ByVal scrollBarElement As UIElement) As System.Windows.Forms.AccessibleObject
            Return (New ScrollBarInfo.ScrollBarAccessibleObject(Me, parent, scrollBarElement)).AccessibleObject
        End Function

        Public Overridable Function CreateAccessibilityInstance(ByVal parent As System.Windows.Forms.AccessibleObject) As System.Windows.Forms.AccessibleObject
            Return Me.CreateAccessibilityInstance(parent, Nothing)
        End Function

        ''' <summary>
        ''' Creates instance of ScrollBarAccessibleObject.
        ''' </summary>
        ''' <returns>ScrollBarAccessibleObject</returns>
        Public Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return CreateAccessibilityInstance(Nothing)
        End Function

        Public Function PerformAction(ByVal actionCode As ScrollBarAction) As Boolean
            Return Me.PerformAction(actionCode, True)
        End Function

        Friend Function PerformAction(ByVal actionCode As ScrollBarAction, ByVal fireEndScroll As Boolean) As Boolean

            Dim orientation As System.Windows.Forms.Orientation = Me.Orientation
            ' smallIncrementButton is the button toward Minimum (Up or Left) and
            ' largeIncrementButton the one toward Maximum. Each action below pairs one of them
            ' with a step size.
            Dim smallIncrementButton As ScrollButton = If(orientation = Windows.Forms.Orientation.Vertical, ScrollButton.Up, ScrollButton.Left)
            Dim largeIncrementButton As ScrollButton = If(orientation = Windows.Forms.Orientation.Vertical, ScrollButton.Down, ScrollButton.Right)

            ' Every handled action returns True, even when the value did not move.
            Select Case actionCode
                Case ScrollBarAction.First
                    MinMaxButtonPressed(smallIncrementButton)
                    If fireEndScroll Then
                        EndScroll()
                    End If
                    Return True

                Case ScrollBarAction.Last
                    MinMaxButtonPressed(largeIncrementButton)
                    If fireEndScroll Then
                        EndScroll()
                    End If
                    Return True

                Case ScrollBarAction.LargeDecrement
                    LargeIncrement(smallIncrementButton)
                    If fireEndScroll Then
                        EndScroll()
                    End If
                    Return True

                Case ScrollBarAction.LargeIncrement
                    LargeIncrement(largeIncrementButton)
                    If fireEndScroll Then
                        EndScroll()
                    End If
                    Return True

                Case ScrollBarAction.SmallDecrement
                    SmallIncrement(smallIncrementButton)
                    If fireEndScroll Then
                        EndScroll()
                    End If
                    Return True

                Case ScrollBarAction.SmallIncrement
                    SmallIncrement(largeIncrementButton)
                    If fireEndScroll Then
                        EndScroll()
                    End If
                    Return True

                Case Else
                    Return False
            End Select

        End Function

#End Region 'Displaying

#Region "Events"

		''' <summary>
		''' Fires after the scrollbar is moved when a ScrollEventArgs message is sent to the ScrollBarInfo.Scroll event handler.
		''' </summary>
		<LocalizedDescription("LD_ScrollBarInfo_E_Scroll")> _
		Public Event Scroll As ScrollEventHandler

		''' <summary>
		''' Fires after the ScrollBarInfo.Value property changes.
		''' </summary>
		<LocalizedDescription("LD_ScrollBarInfo_E_ValueChanged")> _
		Public Event ValueChanged As EventHandler

#End Region 'Events

#End Region 'Operations

#Region "Event Firing Methods"

		''' <summary>
		''' Every scroll step goes through here. It tracks the in-progress and cancel flags, raises
		''' Scroll unless suppressed, and commits e.NewValue to Value. Only an EndScroll step ends
		''' the scroll state.
		''' </summary>
		Protected Overridable Sub OnScroll(ByVal e As ScrollEventArgs)
            ' storing the old value. we'll use this along with 
            ' new value to decide as whether to clear the version or not
            Dim oldValue As Integer = e.NewValue
            ' The flag is read before the EndScroll branch clears it. The EndScroll that closes a
            ' suppressed scroll is therefore still suppressed, while the next scroll can notify
            ' again.
            Dim preventScrollNotif As Boolean = Me.preventScrollNotifications

            ' Scroll counts as handled only when someone is subscribed and notifications are not
            ' suppressed. Otherwise the requested value is applied directly below.
            Dim hasScrollEvtHandlers As Boolean = Nothing IsNot Me.ScrollEvent AndAlso Not preventScrollNotif

            If e.Type = ScrollEventType.EndScroll Then
                Me.scrollInProgress = False
                If Not hasScrollEvtHandlers Then
                    Me.scrollCancelled = False
                End If
                Me.preventScrollNotifications = False
            Else
                Me.scrollInProgress = True
            End If

			' A suppressed scroll changes no value and raises nothing. Only the in-progress and
			' cancel state is updated.
			If preventScrollNotif Then
				Return
            End If

            ' Without handlers the requested value is committed at once. A NewValue outside
            ' Minimum..Maximum makes the Value setter throw.
            If Not hasScrollEvtHandlers Then
                Me.Value = e.NewValue
                Return
            End If

            ' Raise the event directly and re-throw any exception.
            '
            Try
                RaiseEvent Scroll(Me, e)
            Catch
                Throw
            Finally
                ' This runs after the handlers. During an EndScroll event, handlers still see
                ' IsScrollCancelled and IsScrollInProgress as they were, and the reset happens
                ' even if a handler throws.
                If e.Type = ScrollEventType.EndScroll Then
                    Me.scrollInProgress = False
                    Me.scrollCancelled = False
                    Me.preventScrollNotifications = False
                End If

                ' Handlers may change e.NewValue, and the adjusted value is the one committed. It
                ' is committed even when a handler throws.
                Me.Value = e.NewValue

                If e.Type <> ScrollEventType.ThumbTrack AndAlso _
                e.NewValue <> oldValue Then
                    Me.ScrollThumbVersionChanged()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Exceptions from ValueChanged handlers reach whoever set Value, after the value is
        ''' already committed.
        ''' </summary>
        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)

            ' Raise the event directly and re-throw any exception.
			'
			Try
				RaiseEvent ValueChanged(Me, e)
			Catch
				Throw
			End Try
		End Sub

#End Region 'Event Firing Methods

#Region "Inner class UserPrefChangedEventSink"

		' Holds the user preference handler through a weak reference so that
		' the sink can be released when the owner gets disposed.
		'
		Friend Class UserPrefChangedEventSink
            ''' <summary>
            ''' Held weakly because SystemEvents is static. A strong reference would keep the
            ''' ScrollBarInfo alive for the life of the process.
            ''' </summary>
            Private handlerRef As WeakReference

            Friend Sub New(ByVal handler As UserPreferenceChangedEventHandler)
                Me.handlerRef = New WeakReference(handler)
                ' The sink itself stays subscribed until Release.
                AddHandler SystemEvents.UserPreferenceChanged, New UserPreferenceChangedEventHandler(AddressOf Me.OnUserPreferenceChanged)
            End Sub

			Private Sub OnUserPreferenceChanged(ByVal sender As Object, ByVal e As UserPreferenceChangedEventArgs)
				If Me.handlerRef Is Nothing Then
					Return
				ElseIf Not Me.handlerRef.IsAlive Then
					' Once the target is gone, the sink unsubscribes on the next notification.
					Me.Release()
				Else
                    Dim handler As UserPreferenceChangedEventHandler = TryCast(Me.handlerRef.Target, UserPreferenceChangedEventHandler)

                    If handler IsNot Nothing Then
                        handler(sender, e)
                    End If
                End If
            End Sub

			Private Sub UnhookUserPreferenceChanged()
				' A new delegate works for removal because delegates compare equal by target and
				' method.
				RemoveHandler SystemEvents.UserPreferenceChanged, New UserPreferenceChangedEventHandler(AddressOf Me.OnUserPreferenceChanged)
			End Sub

			Friend Sub Release()
				' Cleared first, so a notification arriving during release is ignored.
				Me.handlerRef = Nothing

                Try
                    Dim perm As New Security.Permissions.UIPermission( _
                        Security.Permissions.UIPermissionWindow.AllWindows)
                    perm.Assert()

                    Me.UnhookUserPreferenceChanged()
                Catch
                End Try
            End Sub
        End Class

#End Region  'Inner class UserPrefChangedEventSink

#Region "ScrollBarAccessibleObject"
        ''' <summary>
        ''' Used to expose the ScrollBar object model via the MSAA interface to OLE active servers
        ''' </summary>
        Public Class ScrollBarAccessibleObject
            Inherits AccessibleObjectWrapper
            Private scrollInfo As ScrollBarInfo
            Private _parent As AccessibleObject
            Private items() As ScrollBarItemAccessibleObject
            Private itemTypes() As ItemType
            Private hasMinMax As Boolean
            Private arrowStyle As ScrollBarArrowStyle
            ' Element passed in when the accessible object is created; it takes
            ' precedence over the scroll bar info's element.
            Private _scrollBarElement As UIElement

            ''' <summary>
            ''' Without an element, the weakly held element of the scroll bar info is used.
            ''' </summary>
            Public Sub New(ByVal scrollInfo As ScrollBarInfo, ByVal parent As AccessibleObject)
                Me.New(scrollInfo, parent, Nothing)
            End Sub

            Public Sub New(ByVal scrollInfo As ScrollBarInfo, ByVal parent As AccessibleObject, ByVal scrollBarElement As UIElement)
                Me.scrollInfo = scrollInfo
                Me._parent = parent

                Me._scrollBarElement = scrollBarElement
            End Sub

            ' Use this property instead of the scrollInfo.ScrollBarElement, as that
            ' can point to a disposed element in which case the accessibility object
            ' would return stale and incorrect data. This is why the scroll bar
            ' element is cached in the accessibility object.
            '
            Private ReadOnly Property ScrollBarElement() As UIElement
                Get
                    If Not Me._scrollBarElement Is Nothing Then
                        Return Me._scrollBarElement
                    End If

                    Return Me.scrollInfo.ScrollBarElement
                End Get
            End Property

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    Dim scrollBarElement As UIElement = Me.ScrollBarElement

                    If scrollBarElement Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Dim control As Control = scrollBarElement.Control

                    If control Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    ' Reported in screen coordinates. Empty when there is no element or control.
                    Return control.RectangleToScreen(scrollBarElement.Rect)
                End Get
            End Property

            Protected Overrides Function GetMarshallingControl() As Control
                Dim scrollBarElement As UIElement = Me.ScrollBarElement

                ' A disposed element's control is not used; the owning control is the fallback.
                If scrollBarElement IsNot Nothing AndAlso Not scrollBarElement.Disposed Then
                    Return scrollBarElement.Control
                End If

                Return Me.scrollInfo.OwningControl
            End Function

            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name

                    ' A non-empty base name wins, then AccessibleName, then a localized default
                    ' chosen by orientation.
                    If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
                        Return baseName
                    End If

                    If Me.scrollInfo.AccessibleName IsNot Nothing Then
                        Return Me.scrollInfo.AccessibleName
                    ElseIf Me.scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical Then
                        Return SR.GetString("AccessibleNameScrollbar_Vert")
                    Else
                        Return SR.GetString("AccessibleNameScrollbar_Horz")
                    End If
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = value
                End Set
            End Property


            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                Dim scrollBarElement As UIElement = Me.ScrollBarElement

                If scrollBarElement IsNot Nothing AndAlso Not scrollBarElement.Disposed Then
                    Return scrollBarElement.Navigate(navdir)
                Else
                    Return MyBase.Navigate(navdir)
                End If
            End Function

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    ' Return the parent cached in the instance.
                    ' 
                    If Not Me._parent Is Nothing Then
                        Return Me._parent
                    End If

                    Dim scrollBarElement As UIElement = Me.ScrollBarElement

                    Dim parentElement As UIElement = If(scrollBarElement IsNot Nothing, scrollBarElement.Parent, Nothing)

                    Return If(parentElement IsNot Nothing, parentElement.AccessibilityInstanceResolved, Nothing)
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.ScrollBar
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.None

                    ' Use the clip rect instead of rect since clip rect takes into
                    ' account if there's enough space to show the scroll bar.
                    ' 
                    Dim scrollBarElement As UIElement = Me.ScrollBarElement
                    ' A missing element, or one clipped to zero size, is reported as invisible.
                    If scrollBarElement Is Nothing OrElse scrollBarElement.ClipRect.Size.IsEmpty Then
                        ' If the element is completely clipped then indicate that to the accessibility
                        ' client.
                        '
                        states = states Or AccessibleStates.Invisible
                    End If

                    ' Also honor the scroll bar element's Enabled status.
                    '
                    If Not Me.scrollInfo.EnabledResolved OrElse _
                        (Nothing IsNot scrollBarElement AndAlso Not scrollBarElement.Enabled) Then
                        states = states Or AccessibleStates.Unavailable
                    End If

                    ' Focus states are reported only for bars that show focus.
                    If Me.scrollInfo.ShowsFocus Then
                        states = states Or AccessibleStates.Focusable

                        If Nothing IsNot scrollBarElement AndAlso scrollBarElement.Control.Focused Then
                            states = states Or AccessibleStates.Focused
                        End If
                    End If

                    Return states
                End Get
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    If Me.scrollInfo.AccessibleDescription IsNot Nothing Then
                        Return Me.scrollInfo.AccessibleDescription
                    ElseIf scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical Then
                        Return SR.GetString("AccessibleDescScrollbar_Vert")
                    Else
                        Return SR.GetString("AccessibleDescScrollbar_Horz")
                    End If
                End Get
            End Property


            Public Overrides Property Value() As String
                Get
                    Return Me.scrollInfo.Value.ToString()
                End Get
                Set(ByVal Value As String)
                    ' Parsed with the current culture. Invalid text throws, Nothing converts to 0,
                    ' and numbers outside the range throw from the Value setter.
                    Dim newValue As Integer = Convert.ToInt32(value, System.Globalization.CultureInfo.CurrentCulture)
                    Me.scrollInfo.Value = newValue
                End Set
            End Property

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                If (Me.items Is Nothing) Then
                    ' Eleven slots cover the largest layout: three track parts plus four buttons
                    ' at each end.
                    Me.items = New ScrollBarItemAccessibleObject(10) {}
                End If

                If (index >= 0 AndAlso index < Me.GetChildCount()) Then
                    If (Me.items(index) Is Nothing) Then
                        Me.items(index) = New ScrollBarItemAccessibleObject(Me, index)
                    End If

                    Return Me.items(index).AccessibleObject
                End If

                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' The track always adds three children: previous page, thumb and next page. Each
                ' end that shows arrows adds two buttons, or four with min/max buttons.
                ' BothAtEachEnd with min/max gives 3 + 8 = 11.
                Dim childCount As Integer = 3
                Dim look As ScrollBarLook = Me.scrollInfo.ScrollBarLook

                If (look IsNot Nothing) Then
                    Dim buttonCount As Integer = (If((look.MinMaxButtonsVisible), 4, 2))

                    Select Case (look.ScrollBarArrowStyle)
                        Case ScrollBarArrowStyle.None
                            Exit Select
                        Case ScrollBarArrowStyle.BothAtEachEnd
                            childCount = childCount + (buttonCount * 2)
                            Exit Select
                        Case ScrollBarArrowStyle.OneAtEachEnd, ScrollBarArrowStyle.BothAtLeftTop, ScrollBarArrowStyle.BothAtRightBottom
                            childCount = childCount + buttonCount
                            Exit Select
                    End Select
                End If

                Return childCount
            End Function

            Private Sub VerifyItemTypeCache()
                Dim arrowStyle As ScrollBarArrowStyle = Me.scrollInfo.ScrollBarLook.ScrollBarArrowStyle
                Dim hasMinMax As Boolean = Me.scrollInfo.ScrollBarLook.MinMaxButtonsVisible

                ' Rebuilt only when the arrow style or min/max visibility changed since the last
                ' build.
                If (Me.itemTypes IsNot Nothing AndAlso Me.hasMinMax = hasMinMax AndAlso Me.arrowStyle = arrowStyle) Then
                    Return
                End If

                Dim previous As Boolean = True
                Dim [next] As Boolean = True
                Dim hasOppositeSideButtons As Boolean = False

                Select Case (Me.scrollInfo.ScrollBarLook.ScrollBarArrowStyle)
                    Case ScrollBarArrowStyle.None
                        previous = False
                        [next] = False
                        Exit Select

                    Case ScrollBarArrowStyle.BothAtEachEnd
                        hasOppositeSideButtons = True
                        Exit Select

                    Case ScrollBarArrowStyle.BothAtLeftTop
                        previous = True
                        [next] = False
                        hasOppositeSideButtons = True
                        Exit Select

                    Case ScrollBarArrowStyle.BothAtRightBottom
                        hasOppositeSideButtons = True
                        previous = False
                        [next] = True
                        Exit Select

                    Case ScrollBarArrowStyle.OneAtEachEnd
                        Exit Select
                End Select

                ' Types are listed in visual order, leading end first, and the count must match
                ' GetChildCount for each layout. OneAtEachEnd with min/max gives Min, Previous,
                ' PreviousPage, Thumb, NextPage, Next, Max. BothAtLeftTop without them gives
                ' Previous, Next, PreviousPage, Thumb, NextPage.
                Dim types As New ArrayList(6)

                If previous Then
                    If hasMinMax Then
                        types.Add(ItemType.Min)
                    End If

                    types.Add(ItemType.Previous)

                    If hasOppositeSideButtons Then
                        types.Add(ItemType.[Next])

                        If hasMinMax Then
                            types.Add(ItemType.Max)
                        End If
                    End If
                End If

                types.Add(ItemType.PreviousPage)
                types.Add(ItemType.Thumb)
                types.Add(ItemType.NextPage)

                If [next] Then
                    If hasOppositeSideButtons Then
                        If hasMinMax Then
                            types.Add(ItemType.Min)
                        End If

                        types.Add(ItemType.Previous)
                    End If

                    types.Add(ItemType.[Next])

                    If hasMinMax Then
                        types.Add(ItemType.Max)
                    End If
                End If

                Me.itemTypes = CType(types.ToArray(GetType(ItemType)), ItemType())
                Me.arrowStyle = arrowStyle
                Me.hasMinMax = hasMinMax
            End Sub

            Private Function GetItemType(ByVal index As Integer) As ItemType
                ' Indexes at or past the child count map to -1, which matches no item type.
                If index >= Me.GetChildCount() Then
                    Return CType(-1, ItemType)
                End If

                Me.VerifyItemTypeCache()
                Return Me.itemTypes(index)
            End Function

            Private Function GetBounds(ByVal childIndex As Integer) As Rectangle
                Dim item As UIElement = Me.GetItemElement(childIndex)
                Dim control As Control = If(item IsNot Nothing, item.Control, Nothing)

                If control IsNot Nothing AndAlso control.IsHandleCreated Then
                    Return control.RectangleToScreen(item.Rect)
                Else
                    Return Rectangle.Empty
                End If
            End Function

            Private Function GetName(ByVal childIndex As Integer) As String
                Dim vert As Boolean = Me.scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical

                Select Case Me.GetItemType(childIndex)
                    Case ItemType.Min
                        Return If(vert, SR.GetString("AccessibleNameScrollbarMin_Vert"), SR.GetString("AccessibleNameScrollbarMin_Horz"))

                    Case ItemType.Previous
                        Return If(vert, SR.GetString("AccessibleNameScrollbarPrev_Vert"), SR.GetString("AccessibleNameScrollbarPrev_Horz"))

                    Case ItemType.PreviousPage
                        Return If(vert, SR.GetString("AccessibleNameScrollbarPrevPage_Vert"), SR.GetString("AccessibleNameScrollbarPrevPage_Horz"))

                    Case ItemType.Thumb
                        Return If(vert, SR.GetString("AccessibleNameScrollbarThumb_Vert"), SR.GetString("AccessibleNameScrollbarThumb_Horz"))

                    Case ItemType.NextPage
                        Return If(vert, SR.GetString("AccessibleNameScrollbarNextPage_Vert"), SR.GetString("AccessibleNameScrollbarNextPage_Horz"))

                    Case ItemType.[Next]
                        Return If(vert, SR.GetString("AccessibleNameScrollbarNext_Vert"), SR.GetString("AccessibleNameScrollbarNext_Horz"))

                    Case ItemType.Max
                        Return If(Not vert, SR.GetString("AccessibleNameScrollbarMax_Horz"), SR.GetString("AccessibleNameScrollbarMax_Vert"))
                End Select

                Return Nothing
            End Function

            Private Function GetRole(ByVal childIndex As Integer) As AccessibleRole
                ' The thumb is reported as an indicator, every other item as a push button.
                Return If(Me.GetItemType(childIndex) = ItemType.Thumb, AccessibleRole.Indicator, AccessibleRole.PushButton)
            End Function

            Private Sub DoDefaultAction(ByVal childIndex As Integer)
                Dim type As ItemType = Me.GetItemType(childIndex)
                Dim vert As Boolean = Me.scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical
                Dim btn As ScrollButton

                Select Case type

                    ' Each action is followed by EndScroll, so one accessible action is one
                    ' complete scroll.
                    Case ItemType.Min, ItemType.Max
                        btn = If(type = ItemType.Min, (If(vert, ScrollButton.Up, ScrollButton.Left)), (If(vert, ScrollButton.Down, ScrollButton.Right)))

                        Me.scrollInfo.MinMaxButtonPressed(btn)
                        Me.scrollInfo.EndScroll()

                    Case ItemType.Previous, ItemType.[Next]
                        btn = If(type = ItemType.Previous, (If(vert, ScrollButton.Up, ScrollButton.Left)), (If(vert, ScrollButton.Down, ScrollButton.Right)))

                        Me.scrollInfo.SmallIncrement(btn)
                        Me.scrollInfo.EndScroll()

                    Case ItemType.PreviousPage, ItemType.NextPage
                        btn = If(type = ItemType.PreviousPage, (If(vert, ScrollButton.Up, ScrollButton.Left)), (If(vert, ScrollButton.Down, ScrollButton.Right)))

                        Me.scrollInfo.LargeIncrement(btn)
                        Me.scrollInfo.EndScroll()

                    Case Else

                        Return
                End Select
            End Sub

            Private Overloads Function Navigate(ByVal direction As AccessibleNavigation, ByVal childIndex As Integer) As AccessibleObject
                Dim increment As Integer
                Select Case direction
                    Case AccessibleNavigation.Previous, AccessibleNavigation.Up, AccessibleNavigation.Left
                        increment = -1

                    Case AccessibleNavigation.[Next], AccessibleNavigation.Down, AccessibleNavigation.Right
                        increment = 1

                    Case Else
                        Return Nothing
                End Select

                Dim vert As Boolean = Me.scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical

                If vert Then
                    ' Only navigation along the bar's own axis moves between items; cross-axis
                    ' directions return Nothing.
                    If direction = AccessibleNavigation.Left OrElse direction = AccessibleNavigation.Right Then
                        Return Nothing
                    End If
                Else
                    If direction = AccessibleNavigation.Up OrElse direction = AccessibleNavigation.Down Then
                        Return Nothing
                    End If
                End If

                Dim index As Integer = childIndex + increment
                If index >= 0 AndAlso index < Me.GetChildCount() Then
                    Return Me.GetChild(index)
                End If

                Return Nothing
            End Function

            Private Function GetDescription(ByVal childIndex As Integer) As String
                Dim vert As Boolean = Me.scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical

                Select Case Me.GetItemType(childIndex)
                    Case ItemType.Min
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarMin_Horz"), SR.GetString("AccessibleDescScrollbarMin_Vert"))

                    Case ItemType.Previous
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarPrev_Horz"), SR.GetString("AccessibleDescScrollbarPrev_Vert"))

                    Case ItemType.PreviousPage
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarPrevPage_Horz"), SR.GetString("AccessibleDescScrollbarPrevPage_Vert"))

                    Case ItemType.Thumb
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarThumb_Horz"), SR.GetString("AccessibleDescScrollbarThumb_Vert"))

                    Case ItemType.NextPage
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarNextPage_Horz"), SR.GetString("AccessibleDescScrollbarNextPage_Vert"))

                    Case ItemType.[Next]
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarNext_Horz"), SR.GetString("AccessibleDescScrollbarNext_Vert"))

                    Case ItemType.Max
                        Return If(Not vert, SR.GetString("AccessibleDescScrollbarMax_Horz"), SR.GetString("AccessibleDescScrollbarMax_Vert"))
                End Select

                Return Nothing
            End Function

            Private Function GetDefaultAction(ByVal childIndex As Integer) As String
                ' The thumb has no default action.
                Return If(Me.GetItemType(childIndex) <> ItemType.Thumb, SR.GetString("AccessibleActionPush"), Nothing)

            End Function

            Private Function GetItemElement(ByVal childIndex As Integer) As UIElement
                Dim scrollBarElement As UIElement = Me.ScrollBarElement

                If scrollBarElement Is Nothing Then
                    Return Nothing
                End If

                Dim type As ItemType = Me.GetItemType(childIndex)

                If type = ItemType.Thumb Then
                    Return scrollBarElement.GetDescendant(GetType(ScrollThumbUIElement))
                End If

                Dim vert As Boolean = Me.scrollInfo.Orientation = System.Windows.Forms.Orientation.Vertical
                ' Next, NextPage and Max point toward Maximum; the other items point toward
                ' Minimum.
                Dim btn As ScrollButton = If(type = ItemType.NextPage OrElse type = ItemType.[Next] OrElse type = ItemType.Max, (If(vert, ScrollButton.Down, ScrollButton.Right)), (If(vert, ScrollButton.Up, ScrollButton.Left)))
                Dim pageElement As ScrollTrackUIElement

                If type = ItemType.PreviousPage OrElse type = ItemType.NextPage Then
                    ' if this is a page button find the track element and the area element
                    pageElement = TryCast(scrollBarElement.GetDescendant(GetType(ScrollTrackUIElement)), ScrollTrackUIElement)
                    If pageElement Is Nothing Then
                        Return Nothing
                    End If

                    For Each child As UIElement In pageElement.ChildElements
                        Dim area As ScrollTrackSubAreaUIElement = TryCast(child, ScrollTrackSubAreaUIElement)
                        If area IsNot Nothing AndAlso area.Direction = btn Then
                            Return area
                        End If
                    Next

                    Return Nothing
                End If

                ' With arrows at both ends, items after index 3 belong to the trailing end, so the
                ' first matching button is skipped in favour of the second. This assumes
                ' ChildElements lists the leading end first.
                Dim skipEnd As Boolean = childIndex > 3 AndAlso Me.arrowStyle = ScrollBarArrowStyle.BothAtEachEnd

                ' otherwise get the button
                Dim skipScrollButtons As Boolean = type = ItemType.Min OrElse type = ItemType.Max
                For Each child As UIElement In scrollBarElement.ChildElements

                    If TypeOf child Is ButtonUIElementBase Then
                        If skipScrollButtons AndAlso TypeOf child Is MinMaxButtonUIElement Then
                            Dim minMaxElement As MinMaxButtonUIElement = TryCast(child, MinMaxButtonUIElement)

                            If minMaxElement.Direction <> btn Then
                                Continue For
                            End If

                            If skipEnd Then
                                skipEnd = False
                                Continue For
                            End If

                            Return minMaxElement
                        ElseIf Not skipScrollButtons AndAlso TypeOf child Is ScrollArrowUIElement Then
                            Dim scrollElement As ScrollArrowUIElement = TryCast(child, ScrollArrowUIElement)
                            If scrollElement.Direction = btn Then
                                If skipEnd Then
                                    skipEnd = False
                                Else
                                    Return scrollElement
                                End If
                            End If
                        End If
                    End If
                Next

                Return Nothing
            End Function

            Private Function GetState(ByVal childIndex As Integer) As AccessibleStates
                Dim state As AccessibleStates = AccessibleStates.None
                Dim stateScroll As AccessibleStates = Me.State

                ' A disabled bar makes every item unavailable.
                If ((stateScroll And AccessibleStates.Unavailable) <> 0) Then
                    state = state Or AccessibleStates.Unavailable
                End If

                Dim item As UIElement = Me.GetItemElement(childIndex)
                If item Is Nothing OrElse item.ClipRect.Size.IsEmpty Then
                    state = state Or AccessibleStates.Invisible
                ElseIf item IsNot Nothing AndAlso Not item.Enabled Then
                    state = state Or AccessibleStates.Unavailable
                End If

                ' Focus, pressed and hot-tracked states are reported only for available items.
                If (state And AccessibleStates.Unavailable) = 0 Then
                    Dim type As ItemType = Me.GetItemType(childIndex)

                    ' The thumb is reported focused whenever the bar shows focus, without checking
                    ' whether the control has focus.
                    If type = ItemType.Thumb AndAlso Me.scrollInfo.ShowsFocus Then
                        state = state Or AccessibleStates.Focused
                    End If

                    Dim buttonElem As ButtonUIElementBase = TryCast(item, ButtonUIElementBase)

                    If buttonElem IsNot Nothing Then
                        If buttonElem.IsMouseDownAndOver Then
                            state = state Or AccessibleStates.Pressed
                        ElseIf buttonElem.IsMouseOver Then
                            state = state Or AccessibleStates.HotTracked
                        End If
                    End If
                End If

                Return state
            End Function

            ''' <summary>
            ''' Item wrapper; every member hands its index to the parent accessible object.
            ''' </summary>
            Friend Class ScrollBarItemAccessibleObject
                Inherits AccessibleObjectWrapper
                Private _parent As ScrollBarAccessibleObject
                Private index As Integer
                Friend Sub New(ByVal parent As ScrollBarAccessibleObject, ByVal index As Integer)
                    Me.index = index
                    Me._parent = parent
                End Sub

                Public Overrides ReadOnly Property Bounds() As Rectangle
                    Get
                        Return Me._parent.GetBounds(Me.index)
                    End Get
                End Property

                Protected Overrides Function GetMarshallingControl() As Control
                    Return Me._parent.GetMarshallingControl()
                End Function

                Public Overrides Property Name() As String
                    Get
                        Dim itemName As String = MyBase.Name

                        ' Only Nothing falls back to the localized name, so an empty name set on
                        ' the item is kept.
                        If itemName Is Nothing Then
                            itemName = Me._parent.GetName(Me.index)
                        End If

                        Return itemName
                    End Get
                    Set(ByVal Value As String)
                        MyBase.Name = Value
                    End Set
                End Property

                Public Overrides ReadOnly Property Parent() As AccessibleObject
                    Get
                        Return Me._parent.AccessibleObject
                    End Get
                End Property

                Public Overrides ReadOnly Property Role() As AccessibleRole
                    Get
                        Return Me._parent.GetRole(Me.index)
                    End Get
                End Property

                Public Overrides Sub DoDefaultAction()
                    Me._parent.DoDefaultAction(Me.index)
                End Sub

                Public Overrides Function GetChildCount() As Integer
                    Return 0
                End Function

                Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                    Return Me._parent.Navigate(navdir, Me.index)
                End Function

                Public Overrides ReadOnly Property DefaultAction() As String
                    Get
                        Return Me._parent.GetDefaultAction(Me.index)
                    End Get
                End Property

                Public Overrides ReadOnly Property Description() As String
                    Get
                        Return Me._parent.GetDescription(Me.index)
                    End Get
                End Property

                Public Overrides ReadOnly Property State() As AccessibleStates
                    Get
                        Return Me._parent.GetState(Me.index)
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Numbered in visual order, starting at the Minimum end.
            ''' </summary>
            Private Enum ItemType
                Min = 0
                Previous = 1
                PreviousPage = 2
                Thumb = 3
                NextPage = 4
                [Next] = 5
                Max = 6
            End Enum
        End Class

#End Region 'ScrollBarAccessibleObject

#End Region

    End Class
End Namespace
