#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports CM = System.Windows.Forms.AccessibleEvents

Imports Microsoft.Win32

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region 'Imports

Namespace Infragistics.Win.UltraWinScrollBar

	#Region "UltraScrollBar"

	''' <summary>
	''' A control to display a scroll bar.
	''' </summary>
	<ToolboxBitmap(GetType(Infragistics.Win.UltraWinScrollBar.UltraScrollBar)), _
	Designer(GetType(Infragistics.Win.UltraWinScrollBar.UltraScrollBarDesigner), GetType(IDesigner)), _
	DefaultEvent("Scroll"), _
	DefaultProperty("Value")> _
	Partial Public Class UltraScrollBar
		Inherits UltraControlBase
		Implements IUltraLicensedComponent

		''' <summary>
		''' The built-in default caret interval that is used in conjunction with the scrollbar thumb 
		''' when it has focus (Value = 500).
		''' </summary>
		Friend Const DEFAULT_CARET_INTERVAL As Integer = 500

		''' <summary>
		''' (WM_CONTEXTMENU = &H7B)
		''' </summary>
		Private Const WM_CONTEXTMENU As Integer = &H7B

		' Default values for non-Browsable properties
		''' <summary>
		''' The default value for the AutoSize property (False).
		''' </summary>
		Private Const autoSizeDefault As Boolean = False

		''' <summary>
		''' The default value for the UseDefaultContextMenu property (False).
		''' </summary>
		Private Const useDefaultContextMenuDefault As Boolean = False

		' The license validation
		Private license As UltraLicense

		' The control UIElement
		Private _controlUIElement As UltraScrollBarControlUIElement

		' The appearances collection
		Private _appearances As AppearancesCollection

		''' <summary>
		''' the <see cref="Shared.SubObjectPropChangeEventHandler"/>
		''' </summary>
		Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler
		Private _autoSize As Boolean
		Private _nonAutoSize As Size
		' For consistent infrastructure dealing with user preference change.
		'
		' --------------------------------------------------------------------
		Private userPreferenceChangedHandler As UserPreferenceChangedEventHandler
		' --------------------------------------------------------------------

		' Support for UseDefaultContextMenu and ScrollContextMenu
		Private _scrollContextMenu As ScrollContextMenu
		Private _useDefaultContextMenu As Boolean

		Private _owner As UltraControlBase
		Private _ownerDisposedHandler As EventHandler
		Private _ownerPropertyChangedHandler As PropertyChangedEventHandler

		Private _eventManager As UltraScrollBarEventManager

		Private _scrollBarInfo As ScrollBarInfo

		' actions mappings
		Private _keyActionMappings As ScrollBarKeyActionMappings

		' events subscribed to
		Private _scrollEventHandler As ScrollEventHandler

		' Allows reacting to the user preference changed event even when 
		' visual styles are enabled.
		'
		Private userPreferenceEventSink As ScrollBarInfo.UserPrefChangedEventSink

		' Caret shown on the thumb while the control has focus.
		' 
		Private _caretManager As CaretManager

		' Initializing a scrollbar
		Public Sub New()
			Me.license = Infragistics.Win.Misc.Utilities.ValidateLicense(GetType(UltraScrollBar), Me)
			Me.InitUserPreferenceChanged()
		End Sub

		Public Sub New(ByVal owner As UltraControlBase, ByVal orientation As Orientation)
			Me.New()

			' Set while _owner is still Nothing. The value goes through ScrollBarInfo, which is
			' created on this first access if needed.
			Me.Orientation = orientation

			' Assigned to the field directly, not through Owner, so there is no old owner to
			' unhook. HookOwner then subscribes and copies the settings.
			Me._owner = owner

			' Hooking onto the owner
			Me.HookOwner()

		End Sub

		' Displays the about dialog at design time
		<DesignOnly(True) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, LocalizedDescriptionAttribute("LD_UltraScrollBar_P_About") _
		, LocalizedCategoryAttribute("LC_Design") _
		, EditorBrowsable(EditorBrowsableState.Never) _
		, ParenthesizePropertyName(True) _
		, Editor(GetType(AboutDialogEditor), GetType(UITypeEditor)) _
		> _
		Public ReadOnly Property About() As Object
			Get
				' Always Nothing; only the designer editor attached to this property uses it.
				Return Nothing
			End Get
		End Property

		' The license to use this component
		Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

		' Determines what is the UIElement of the control
		Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
			Get
				' A disposed element is replaced, so callers always get a live element.
				If Me._controlUIElement Is Nothing OrElse Me._controlUIElement.Disposed Then
					Me._controlUIElement = New UltraScrollBarControlUIElement(Me)
				End If

				Return Me._controlUIElement
			End Get
		End Property

		Protected Overrides Function IsPointDesignTimeActive(ByVal pt As Point) As Boolean
			Return False
		End Function

		#Region "ScrollBarInfo"

		''' <summary>
		''' The object used to store configuration information 
		''' about the scrollbar
		''' </summary>
		<Browsable(False) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Content) _
		, EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public ReadOnly Property ScrollBarInfo() As ScrollBarInfo
			Get
				If (Me._scrollBarInfo Is Nothing) Then
					' Created on first use, horizontal by default. Appearances is read while
					' _scrollBarInfo is still Nothing, so the collection reaches ScrollBarInfo
					' through this constructor rather than through InitializeAppearances.
					Me._scrollBarInfo = New ScrollBarInfo(Me, System.Windows.Forms.Orientation.Horizontal, Me.Appearances)

					' Cached delegates are attached so Dispose can remove the same instances.
					AddHandler Me._scrollBarInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					AddHandler Me._scrollBarInfo.Scroll, Me.ScrollEventHandler
				End If

				Return Me._scrollBarInfo
			End Get
		End Property

		' Determines whether the ScrollBarInfo object needs to be serialized
		Protected Function ShouldSerializeScrollBarInfo() As Boolean
			Return ((Not Me._scrollBarInfo Is Nothing) AndAlso Me._scrollBarInfo.ShouldSerialize())
		End Function

		#End Region 'ScrollBarInfo

		#Region "PassThrough ScrollBarLook"

		''' <summary>
		''' Indicates whether the min and/or max buttons are visible.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_MinMaxButtonsVisible") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property MinMaxButtonsVisible() As Boolean
			Get
				Return Me.ScrollBarInfo.ScrollBarLook.MinMaxButtonsVisible
			End Get
			Set(ByVal value As Boolean)
				Me.ScrollBarInfo.ScrollBarLook.MinMaxButtonsVisible = value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeMinMaxButtonsVisible() As Boolean
			Return Me.ScrollBarInfo.ScrollBarLook.ShouldSerializeMinMaxButtonsVisible()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetMinMaxButtonsVisible()
			Me.ScrollBarInfo.ScrollBarLook.ResetMinMaxButtonsVisible()
		End Sub

		''' <summary>
		''' Orientation of the scroll bar.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_Orientation") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property Orientation() As Orientation
			Get
				Return Me.ScrollBarInfo.Orientation
			End Get
			Set(ByVal value As Orientation)
				Me.ScrollBarInfo.Orientation = value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeOrientation() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeOrientation()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetOrientation()
			Me.ScrollBarInfo.ResetOrientation()
		End Sub

		''' <summary>
		''' The style of scroll bar arrows used to scroll thumb.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_ScrollBarArrowStyle") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property ScrollBarArrowStyle() As ScrollBarArrowStyle
			Get
				Return Me.ScrollBarInfo.ScrollBarLook.ScrollBarArrowStyle
			End Get
			Set(ByVal value As ScrollBarArrowStyle)
				Me.ScrollBarInfo.ScrollBarLook.ScrollBarArrowStyle = value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeScrollBarArrowStyle() As Boolean
			Return Me.ScrollBarInfo.ScrollBarLook.ShouldSerializeScrollBarArrowStyle()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetScrollBarArrowStyle()
			Me.ScrollBarInfo.ScrollBarLook.ResetScrollBarArrowStyle()
		End Sub

		#End Region 'PassThrough ScrollBarLook

		#Region "PassThrough ScrollBarInfo"

		''' <summary>
		''' Minimum value of the scroll bar
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_Minimum") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		, RefreshProperties(RefreshProperties.All) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property Minimum() As Integer
			Get
				Return Me.ScrollBarInfo.Minimum
			End Get
			Set(ByVal Value As Integer)
				Me.ScrollBarInfo.Minimum = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeMinimum() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeMinimum()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetMinimum()
			Me.ScrollBarInfo.ResetMinimum()
		End Sub

		''' <summary>
		''' Maximum value of the scroll bar
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_Maximum") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		, RefreshProperties(RefreshProperties.All) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property Maximum() As Integer
			Get
				Return Me.ScrollBarInfo.Maximum
			End Get
			Set(ByVal Value As Integer)
				Me.ScrollBarInfo.Maximum = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeMaximum() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeMaximum()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetMaximum()
			Me.ScrollBarInfo.ResetMaximum()
		End Sub

		''' <summary>
		''' Value of the scroll bar
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_Value") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Bindable(True) _
		> _
		Public Property Value() As Integer
			Get
				Return Me.ScrollBarInfo.Value
			End Get
			Set(ByVal Value As Integer)
				Me.ScrollBarInfo.Value = Value
			End Set
		End Property


		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeValue() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeValue()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetValue()
			Me.ScrollBarInfo.ResetValue()
		End Sub

		''' <summary>
		''' The amount by which the thumb will be scrolled when an arrow is 
		''' clicked.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_SmallChange") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property SmallChange() As Integer
			Get
				Return Me.ScrollBarInfo.SmallChange
			End Get
			Set(ByVal Value As Integer)
				Me.ScrollBarInfo.SmallChange = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeSmallChange() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeSmallChange()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetSmallChange()
			Me.ScrollBarInfo.ResetSmallChange()
		End Sub

		''' <summary>
		''' The amount by which the thumb will be scrolled when the track is 
		''' clicked above or below the thumb.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_LargeChange") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, RefreshProperties(RefreshProperties.All) _
		> _
		 Public Property LargeChange() As Integer
			Get
				Return Me.ScrollBarInfo.LargeChange
			End Get
			Set(ByVal Value As Integer)
				Me.ScrollBarInfo.LargeChange = Value
			End Set
		End Property


		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeLargeChange() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeLargeChange()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetLargeChange()
			Me.ScrollBarInfo.ResetLargeChange()
		End Sub

		''' <summary>
		''' Determines if the scroll bar should automatically disable the scroll arrows
		''' if the value is set to the minimum or maximum.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_AutoDisable") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		> _
		Public Property AutoDisable() As Boolean
			Get
				Return Me.ScrollBarInfo.AutoDisable
			End Get
			Set(ByVal Value As Boolean)
				Me.ScrollBarInfo.AutoDisable = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeAutoDisable() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeAutoDisable()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		Public Sub ResetAutoDisable()
			Me.ScrollBarInfo.ResetAutoDisable()
		End Sub

		#End Region 'PassThrough ScrollBarInfo

		''' <summary>
		''' Handles the object property change notification
		''' </summary>
		Private ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
			Get
				' Cached so the same delegate instance is added and later removed.
				If _subObjectPropChangeHandler Is Nothing Then
					_subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChange)
				End If

				Return _subObjectPropChangeHandler
			End Get
		End Property

		#Region "PassThrough Appearances"

		''' <summary>
		''' Appearance object used to control how the background of the 
		''' control is drawn.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_Appearance") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property Appearance() As AppearanceBase
			Get
				Return Me.ScrollBarInfo.ScrollBarLook.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.ScrollBarInfo.ScrollBarLook.Appearance = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.ScrollBarInfo.ScrollBarLook.ShouldSerializeAppearance()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetAppearance()
			Me.ScrollBarInfo.ScrollBarLook.ResetAppearance()
		End Sub

		''' <summary>
		''' Appearance object used to control how the scroll bar buttons of the 
		''' control is drawn.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_ButtonAppearance") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property ButtonAppearance() As AppearanceBase
			Get
				Return Me.ScrollBarInfo.ScrollBarLook.ButtonAppearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.ScrollBarInfo.ScrollBarLook.ButtonAppearance = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeButtonAppearance() As Boolean
			Return Me.ScrollBarInfo.ScrollBarLook.ShouldSerializeButtonAppearance()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetButtonAppearance()
			Me.ScrollBarInfo.ScrollBarLook.ResetButtonAppearance()
		End Sub

		''' <summary>
		''' Appearance object used to control how the scroll bar thumb of the 
		''' control is drawn.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_ThumbAppearance") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property ThumbAppearance() As AppearanceBase
			Get
				Return Me.ScrollBarInfo.ScrollBarLook.ThumbAppearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.ScrollBarInfo.ScrollBarLook.ThumbAppearance = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeThumbAppearance() As Boolean
			Return Me.ScrollBarInfo.ScrollBarLook.ShouldSerializeThumbAppearance()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetThumbAppearance()
			Me.ScrollBarInfo.ScrollBarLook.ResetThumbAppearance()
		End Sub

		''' <summary>
		''' Appearance object used to control how the scroll bar track of the 
		''' control is drawn.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_TrackAppearance") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property TrackAppearance() As AppearanceBase
			Get
				Return Me.ScrollBarInfo.ScrollBarLook.TrackAppearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.ScrollBarInfo.ScrollBarLook.TrackAppearance = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeTrackAppearance() As Boolean
			Return Me.ScrollBarInfo.ScrollBarLook.ShouldSerializeTrackAppearance()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetTrackAppearance()
			Me.ScrollBarInfo.ScrollBarLook.ResetTrackAppearance()
		End Sub

		#End Region 'PassThrough Appearances

		#Region "Appearances"

		''' <summary>
		''' Collection that stores appearance objects
		''' used by the scroll bar.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_Appearances") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Content) _
		> _
		Public ReadOnly Property Appearances() As AppearancesCollection
			Get
				If Me._appearances Is Nothing Then
					Me._appearances = New AppearancesCollection(Nothing)
					AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler

					' Runs only when ScrollBarInfo already exists. During ScrollBarInfo's own
					' creation, the collection is passed to its constructor instead.
					If Not Me._scrollBarInfo Is Nothing Then
						Me.ScrollBarInfo.ScrollBarLook.InitializeAppearances(Me._appearances)
					End If
				End If

				Return Me._appearances
			End Get
		End Property

		''' <summary>
		''' Returns true if you have added items to the appearances collection.
		''' </summary>
		''' <returns></returns>
		<EditorBrowsable(EditorBrowsableState.Never) _
		> _
		Protected Function ShouldSerializeAppearances() As Boolean
			' A collection that was never created, or that is empty, is not persisted.
			Return Not Me._appearances Is Nothing AndAlso _
				Me._appearances.Count > 0
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Overridable Sub ResetAppearances()
			' When the collection was never created nothing happens, not even a notification. An
			' existing but already empty collection still notifies.
			If Not Me._appearances Is Nothing Then
				Me._appearances.Clear()
				Me.NotifyPropChange(ScrollBarPropertyIds.Appearances)
			End If
		End Sub

		#End Region 'Appearances

		''' <summary>
		''' Resizes itself to the default size.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_AutoSize") _
			, LocalizedCategoryAttribute("LC_Behavior") _
			> _
		Public Property AutoSize() As Boolean

			Get
				Return Me._autoSize
			End Get


			Set(ByVal Value As Boolean)
				' Only a real change does work, so a repeated assignment neither overwrites the
				' saved size nor raises a notification.
				If Value <> Me._autoSize Then
					Me._autoSize = Value

					If (Value) Then
						If Me.Orientation = System.Windows.Forms.Orientation.Horizontal Then
							Me.SetStyle(ControlStyles.FixedHeight, True)
							' Only the thickness across the bar is saved: Height when horizontal,
							' Width when vertical. It is saved before the system metric replaces
							' it.
							Me._nonAutoSize.Height = Me.Height
							Me.Height = SystemInformation.HorizontalScrollBarHeight
						Else
							Me.SetStyle(ControlStyles.FixedWidth, True)
							Me._nonAutoSize.Width = Me.Width
							Me.Width = SystemInformation.VerticalScrollBarWidth
						End If
					Else
						' Both fixed styles are cleared whatever the orientation, so a bar whose
						' orientation changed while auto-sized is left with no fixed dimension.
						Me.SetStyle(ControlStyles.FixedHeight, False)
						Me.SetStyle(ControlStyles.FixedWidth, False)

						If Me.Orientation = System.Windows.Forms.Orientation.Horizontal Then
							' Reads NonAutoSize rather than the field, so a negative saved
							' component is first replaced by the current size and the assignment
							' becomes a no-op.
							Me.Height = Me.NonAutoSize.Height
						Else
							Me.Width = Me.NonAutoSize.Width
						End If
					End If

					' We also need to raise PropertyChanged event.
					'
					Me.NotifyPropChange(ScrollBarPropertyIds.AutoSize)
				End If
			End Set

		End Property

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
			> _
		Public Sub ResetAutoSize()
			Me.AutoSize = False
		End Sub

		''' <summary>
		''' The size of the control when it is not automatically sized.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_NonAutoSize") _
			, Browsable(False) _
			> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Property NonAutoSize() As Size
			Get
				' A negative component is replaced by the current size and stored, so reading this
				' property can change the field.
				If Me._nonAutoSize.Width < 0 Then
					Me._nonAutoSize.Width = Me.Width
				End If

				If Me._nonAutoSize.Height < 0 Then
					Me._nonAutoSize.Height = Me.Height
				End If

				Return Me._nonAutoSize
			End Get

			Set(ByVal Value As Size)
				' One negative component rejects the whole value; nothing is stored or notified in
				' that case.
				If Value.Width < 0 OrElse Value.Height < 0 Then
					Throw New ArgumentOutOfRangeException()
				End If

				Me._nonAutoSize = Value

				' We also need to raise PropertyChanged event.
				'
				Me.NotifyPropChange(ScrollBarPropertyIds.NonAutoSize)
			End Set
		End Property

		Protected Function ShouldSerializeAutoSize() As Boolean
			Return Me._autoSize <> autoSizeDefault
		End Function

		Protected Function ShouldSerializeUseDefaultContextMenu() As Boolean
			Return Me._useDefaultContextMenu <> useDefaultContextMenuDefault
		End Function

		''' <summary>
		''' Determines if this property should be serialized.
		''' </summary>
		''' <remarks>Used at design time by 
		''' System.ComponentModel.TypeDescriptor to determine if this 
		''' property's value should be persisted. This method is 
		''' invoked when generating code, and persists the value if true.</remarks>
		<EditorBrowsableAttribute(EditorBrowsableState.Never) _
		> _
		Public Function ShouldSerializeNonAutoSize() As Boolean
			' Always True, so NonAutoSize is persisted even when it matches the current size. This
			' is also what makes ShouldSerialize always return True.
			Return True
		End Function

		#Region "UIElement"

		''' <summary>
		''' The main UIElement of the control.
		''' </summary>
		<Browsable(False) _
		, LocalizedDescriptionAttribute("LD_UltraScrollBar_P_UIElement") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public ReadOnly Property UIElement() As UltraScrollBarControlUIElement
			Get
				' Goes through ControlUIElement, so reading this property can create the element.
				Return CType(Me.ControlUIElement, UltraScrollBarControlUIElement)
			End Get
		End Property

		#End Region 'UIElement

		#Region "ButtonStyle"

		''' <summary>
		''' This determines what kind of border the scroll bar buttons will draw
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_P_ButtonStyle") _
		, LocalizedCategoryAttribute("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		> _
		Public Property ButtonStyle() As UIElementButtonStyle
			Get
				Return Me.ScrollBarInfo.ButtonStyle
			End Get

			Set(ByVal Value As UIElementButtonStyle)
				Me.ScrollBarInfo.ButtonStyle = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if you have changed this property.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeButtonStyle() As Boolean
			Return Me.ScrollBarInfo.ShouldSerializeButtonStyle()
		End Function

		''' <summary>
		''' Resets this property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetButtonStyle()
			Me.ScrollBarInfo.ResetButtonStyle()
		End Sub

		''' <summary>
		''' Returns a ButtonStyle after it has been adjusted
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False) _
		> _
		Public ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
			Get
				Dim resolvedStyle As UIElementButtonStyle = Me.ScrollBarInfo.ButtonStyleResolved
				' The style resolved by ScrollBarInfo is then adjusted against this control's
				' element before it is returned.
				Return DrawUtility.AdjustedButtonStyle(resolvedStyle, Me.ControlUIElement)
			End Get
		End Property

		#End Region ' ButtonStyle

		#Region "UseDefaultContextMenu Property"

		''' <summary>
		''' Determines whether to display the Default context menu. Default is <b>False</b>.
		''' </summary>
		''' <remarks>
		''' <para class="body">When this property is set to <b>True</b>, the Infragistics context menu will 
		''' appear when the user right clicks on the scroll bar.</para>
		''' </remarks>
		<RefreshProperties(RefreshProperties.All) _
		, LocalizedDescriptionAttribute("LD_UltraScrollBar_P_UseDefaultContextMenu") _
		, LocalizedCategoryAttribute("LC_Behavior") _
		> _
		Public Property UseDefaultContextMenu() As Boolean
			Get
				Return Me._useDefaultContextMenu
			End Get

			Set(ByVal value As Boolean)
				' Notifies only on a real change.
				If Me._useDefaultContextMenu <> value Then
					Me._useDefaultContextMenu = value

					Me.NotifyPropChange(ScrollBarPropertyIds.UseDefaultContextMenu)
				End If
			End Set
		End Property

		''' <summary>
		''' Resets the UseDefaultContextMenu property to its default value of (<b>False</b>).
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub ResetUseDefaultContextMenu()
			Me.UseDefaultContextMenu = False
		End Sub

		#End Region

		#Region "ScrollContextMenu Property"

		''' <summary>
		''' Provides access to the built-in Default ContextMenu.
		''' </summary>
        <Browsable(False) _
            , DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
            , EditorBrowsable(EditorBrowsableState.Advanced) _
            > _
        Public ReadOnly Property ScrollContextMenu() As ScrollContextMenu
			Get
				' A disposed menu is replaced, so this property never returns a disposed instance.
				If Me._scrollContextMenu Is Nothing OrElse Me._scrollContextMenu.IsDisposed Then
					Me._scrollContextMenu = New ScrollContextMenu(Me)

				End If

				Return Me._scrollContextMenu
			End Get
		End Property

		#End Region ' ScrollContextMenu Property

		#Region "Owner"

		' Gets/sets the owner of this scrollbar
		<Browsable(False) _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Property Owner() As UltraControlBase
			Get
				Return Me._owner
			End Get
			Set(ByVal Value As UltraControlBase)
				' Assigning the current owner again returns early, so its events are not
				' subscribed twice.
				If Me._owner Is Value Then
					Exit Property
				End If

				' Unhook from the old owner
				Me.UnHookOwner()

				Me._owner = Value

				' Hook onto the new owner
				Me.HookOwner()
			End Set
		End Property

		' Handles the property notifications from the owner
		Private ReadOnly Property OwnerPropertyChangedHandler() As PropertyChangedEventHandler
			Get
				' Cached for the same reason: UnHookOwner must remove the instance HookOwner
				' added.
				If Me._ownerPropertyChangedHandler Is Nothing Then
					Me._ownerPropertyChangedHandler = New PropertyChangedEventHandler(AddressOf Me.OnOwnerPropertyChanged)
				End If

				Return Me._ownerPropertyChangedHandler
			End Get
		End Property

		' Handles the owner's disposed event
		Private ReadOnly Property OwnerDisposedHandler() As EventHandler
			Get
				If Me._ownerDisposedHandler Is Nothing Then
					Me._ownerDisposedHandler = New EventHandler(AddressOf Me.OnOwnerDisposed)
				End If

				Return Me._ownerDisposedHandler
			End Get
		End Property

		' Handles the Scroll event of the ScrollBarInfo
		' ------------------------------------------------------------------------------------
		Private ReadOnly Property ScrollEventHandler() As ScrollEventHandler
			Get
				If Me._scrollEventHandler Is Nothing Then
					Me._scrollEventHandler = New ScrollEventHandler(AddressOf Me.OnScrollBarInfoScroll)
				End If

				Return Me._scrollEventHandler
			End Get
		End Property
		' ------------------------------------------------------------------------------------

		#End Region

		#Region "State Information"

		' The object used to control scroll bar's event firing
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False) _
		> _
		Public ReadOnly Property EventManager() As UltraScrollBarEventManager
			Get
				If (Me._eventManager Is Nothing) Then
					Me._eventManager = New UltraScrollBarEventManager(Me)
				End If

				Return Me._eventManager
			End Get
		End Property

		' Gets the current state of the scroll bar
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False) _
		> _
		Public ReadOnly Property CurrentState() As ScrollBarState
			Get
				' Built as flags: exactly one of Vertical or Horizontal, plus ThumbDrag while the
				' thumb is being dragged. A vertical bar in a drag gives Vertical Or ThumbDrag.
				Dim state As ScrollBarState = 0

				If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
					state = state Or ScrollBarState.Vertical
				Else
					state = state Or ScrollBarState.Horizontal
				End If

				If Me.ScrollBarInfo.IsThumbInDrag Then
					state = state Or ScrollBarState.ThumbDrag
				End If

				Return state
			End Get
		End Property

		#End Region

		#Region "Keyboard Support"

		' Gets the KeyActionMapping collection
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False) _
		> _
		Public ReadOnly Property KeyActionMappings() As ScrollBarKeyActionMappings
			Get
				If (Me._keyActionMappings Is Nothing) Then
					Me._keyActionMappings = New ScrollBarKeyActionMappings()
				End If

				Return Me._keyActionMappings
			End Get
		End Property

		#End Region

		#Region "Ultra ScrollBar properties"

		' The maximum value to which the thumb can be dragged
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False) _
		> _
		Public ReadOnly Property MaximumDragValue() As Integer
			Get
				Return Me.ScrollBarInfo.MaximumDragValue
			End Get
		End Property

		#End Region

		#Region "Hook / UnHook Owner"

		' Unhooks from the owner
		Private Sub UnHookOwner()
			' Returns when there is no owner. A second call, for example from Dispose after
			' OnOwnerDisposed has already run, does nothing.
			If (Me._owner Is Nothing) Then
				Exit Sub
			End If

			' The handler properties return the same cached delegate each time, so RemoveHandler
			' matches the instance that HookOwner added.
			RemoveHandler Me._owner.PropertyChanged, Me.OwnerPropertyChangedHandler
			RemoveHandler Me._owner.Disposed, Me.OwnerDisposedHandler

			Me._owner = Nothing

			' The filters and DrawString copied from the owner are cleared. AlphaBlendMode and
			' FlatMode keep the owner's last values.
			Me.DrawFilter = Nothing
			Me.CreationFilter = Nothing
			Me.CursorFilter = Nothing

			Me.DrawString = Nothing
		End Sub

		' hooks onto the owner
		Private Sub HookOwner()
			If (Me._owner Is Nothing) Then
				Exit Sub
			End If

			AddHandler Me._owner.PropertyChanged, Me.OwnerPropertyChangedHandler
			AddHandler Me._owner.Disposed, Me.OwnerDisposedHandler

			' The owner's current rendering settings are copied once here. Later changes arrive
			' through OnOwnerPropertyChanged, which mirrors the same six settings.
			Me.AlphaBlendMode = _owner.AlphaBlendMode

			Me.FlatMode = Me._owner.FlatMode
			Me.DrawFilter = Me._owner.DrawFilter

			Me.DrawString = Me._owner.DrawString
			Me.CreationFilter = Me._owner.CreationFilter

			Me.CursorFilter = Me._owner.CursorFilter
		End Sub

		' Handles the owner's property changed notification
		Private Sub OnOwnerPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
			' Changes whose id is of another type are ignored entirely, including the Invalidate
			' at the end.
			If Not TypeOf e.ChangeInfo.PropId Is UltraControlPropIds Then
				Exit Sub
			End If

			Select Case DirectCast(e.ChangeInfo.PropId, UltraControlPropIds)
				Case UltraControlPropIds.AlphaBlendMode
					Me.AlphaBlendMode = Me._owner.AlphaBlendMode

				Case UltraControlPropIds.CreationFilter
					Me.CreationFilter = Me._owner.CreationFilter

				Case UltraControlPropIds.CursorFilter
					Me.CursorFilter = Me._owner.CursorFilter

				Case UltraControlPropIds.DrawFilter
					Me.DrawFilter = Me._owner.DrawFilter

				Case UltraControlPropIds.FlatMode
					Me.FlatMode = Me._owner.FlatMode
					' FlatMode dirties the child elements instead of only invalidating, and
					' returns without the Invalidate below.
					Me.ControlUIElement.DirtyChildElements()
					Exit Sub
			End Select

			' Reached for the other listed properties and for any UltraControlPropIds value not
			' listed above.
			Me.ControlUIElement.Invalidate()
		End Sub

		' Handles the owner ultra's disposed event
		Private Sub OnOwnerDisposed(ByVal sender As Object, ByVal e As EventArgs)
			' Let go of the owner
			Me.UnHookOwner()
		End Sub

		#End Region

		' Handles the subobject's property notifications
		Private Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)
			' Check to see if the Value property was set. If it has, manually raise the PropChanged
			' event, because this property is bindable.
			'
			If propChangeInfo.FindPropId(ScrollBarPropertyIds.Value) IsNot Nothing Then
				' Raised under the control's own Value id rather than as the nested trigger that
				' the forwarding at the end of this method would produce.
				Me.NotifyPropChange(ScrollBarPropertyIds.Value)

				' ValueChanged event is fired directly from within the OnSubObjectPropChange.
				'
				Me.OnValueChanged(EventArgs.Empty)

				' Returning here means a Value change is never also forwarded through the trigger
				' search below. The Orientation check is skipped for the same notification.
				Exit Sub
			End If

			' Check to see if orientation needs to be changed
			'
			If propChangeInfo.FindPropId(ScrollBarPropertyIds.Orientation) IsNot Nothing Then
				' Width and height are swapped so the bar keeps its length along the new axis. For
				' example, an 80x17 horizontal bar becomes a 17x80 vertical one. The change is then
				' raised under the control's own Orientation id, as Value is above.
				Me.Size = New Size(Me.Height, Me.Width)
				Me.NotifyPropChange(ScrollBarPropertyIds.Orientation)

				Exit Sub
			End If

			' Find the change that originated on the ScrollBarLook
			Dim scrollPropChange As PropChangeInfo = propChangeInfo.FindTrigger(Me.ScrollBarInfo.ScrollBarLook)

			' Otherwise find the change that originated on the ScrollBarInfo
			If scrollPropChange Is Nothing Then
				scrollPropChange = propChangeInfo.FindTrigger(Me.ScrollBarInfo)
			End If

			' When neither ScrollBarLook nor ScrollBarInfo is found as a trigger, the change is
			' dropped and no PropertyChanged is raised.
			If Not scrollPropChange Is Nothing Then
				Me.NotifyPropChange(scrollPropChange.PropId, scrollPropChange.Trigger)
			End If
		
		End Sub

		' Passthrough methods
		' ===================
		''' <summary>
		''' Returns the final resolved appearance for the scroll bar buttons
		''' </summary>
		''' <remarks>
		''' <p class="body">This method is used to obtain the value for the appearance properties 
		''' at run-time based on the current state of the scroll bar. Only
		''' property categories not included in requestedProps will be resolved.
		''' </p> 
		''' </remarks>
		''' <param name="appearance">The structure to be updated with the current appearance values</param>
		''' <param name="requestedProps">Identifies one or more categories of appearance properties which should not be resolved</param>
		Public Sub ResolveButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.ScrollBarInfo.ScrollBarLook.ResolveButtonAppearance(appearance, requestedProps, Me.Orientation)
		End Sub

		''' <summary>
		''' Returns the final resolved appearance for the scroll bar thumb
		''' </summary>
		''' <remarks>
		''' <p class="body">This method is used to obtain the value for the appearance properties 
		''' at run-time based on the current state of the scroll bar. Only
		''' property categories not included in requestedProps will be resolved.
		''' </p> 
		''' </remarks>
		''' <param name="appearance">The structure to be updated with the current appearance values</param>
		''' <param name="requestedProps">Identifies one or more categories of appearance properties which should not be resolved</param>
		Public Sub ResolveScrollThumbAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.ScrollBarInfo.ScrollBarLook.ResolveScrollThumbAppearance(appearance, requestedProps, Me.ScrollBarInfo.Orientation)
		End Sub

		''' <summary>
		''' Returns the final resolved appearance for the scroll bar track
		''' </summary>
		''' <remarks>
		''' <p class="body">This method is used to obtain the value for the appearance properties 
		''' at run-time based on the current state of the scroll bar. Only
		''' property categories not included in requestedProps will be resolved.
		''' </p> 
		''' </remarks>
		''' <param name="appearance">The structure to be updated with the current appearance values</param>
		''' <param name="requestedProps">Identifies one or more categories of appearance properties which should not be resolved</param>
		Public Sub ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.ScrollBarInfo.ScrollBarLook.ResolveScrollTrackAppearance(appearance, requestedProps, Me.Orientation)
		End Sub

		''' <summary>
		''' Returns the final resolved appearance for the whole control
		''' </summary>
		Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.ScrollBarInfo.ScrollBarLook.ResolveAppearance(appearance, requestedProps, Me.Orientation)
		End Sub

		' For consistent infrastructure dealing with user preference change.
		'
		Private Sub OnUserPreferenceChanged(ByVal sender As Object, ByVal e As UserPreferenceChangedEventArgs)
			' --------------------------------------------------------------------------------
			If e.Category <> UserPreferenceCategory.Window Then
				' Other preference categories are ignored, with no resize and no redraw.
				Exit Sub
			End If
			' --------------------------------------------------------------------------------

			' When the user preference changes and if the AutoSize is set to true than
			' we should automatically resize since the system scroll bar height/width 
			' could have changed.
			'
			If Me.AutoSize Then
				' Reapplies the system thickness, which may have changed with the preference.
				If Me.Orientation = System.Windows.Forms.Orientation.Horizontal Then
					Me.Height = SystemInformation.HorizontalScrollBarHeight
				Else
					Me.Width = SystemInformation.VerticalScrollBarWidth
				End If
			End If
			' --------------------------------------------------------------------------------

			' We need to get the control redrawn to handle the system color
			' changes etc...
			'
			Me.ControlUIElement.DirtyChildElements()
		End Sub

		''' <summary>
		''' Returns true if at least one property has been changed and is 
		''' not equal to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Protected Function ShouldSerialize() As Boolean

			' ShouldSerializeNonAutoSize always returns True, so this whole expression is always
			' True. Because OrElse stops at the first True, the UseDefaultContextMenu and
			' ScrollBarInfo checks are never evaluated.
			Return Me.ShouldSerializeAppearances() OrElse _
				Me.ShouldSerializeAutoSize() OrElse Me.ShouldSerializeNonAutoSize() OrElse Me.ShouldSerializeUseDefaultContextMenu() OrElse Me.ScrollBarInfo.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets appearance related properties
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced) _
		> _
		Public Sub Reset()
			' ResetAutoSize runs before ScrollBarInfo.Reset, so the saved thickness is restored
			' along the orientation in effect at that moment.
			Me.ResetAppearances()
			Me.ResetAutoSize()
			Me.ResetText()

			' Reset UseDefaultContextMenu
			Me.ResetUseDefaultContextMenu()

			' Reset the ScrollBarInfo object
			Me.ScrollBarInfo.Reset()
			' The look is reset separately; resetting ScrollBarInfo alone does not reset it here.
			Me.ScrollBarInfo.ScrollBarLook.Reset()
		End Sub

		''' <summary>
		''' Scrolls the scroll bar to the specified point
		''' </summary>
		''' <remarks>This method is called internally when the track is 
		''' clicked on.</remarks>
		''' <param name="pt">The point in the track that was clicked</param>
		Friend Sub ScrollHere(ByVal pt As Point)
			' Get the scroll track UIElement
			'
			Dim scrollTrack As ScrollTrackUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(ScrollTrackUIElement)), ScrollTrackUIElement)

			' Without a track element in the element tree there is no track to map the point onto,
			' so the call fails instead of scrolling.
			If scrollTrack Is Nothing Then
				Throw New System.InvalidOperationException(SR.GetString("LE_InvalidOperationException_109"))
			End If

			' The click is replayed as a thumb drag, started at 0,0, moved once to pt within the
			' track, then ended. The value changes through the same drag methods used for a user
			' drag.
			Me.ScrollBarInfo.StartThumbDrag(0, 0)
			Me.ScrollBarInfo.ThumbDragMove(scrollTrack, pt.X, pt.Y)
			Me.ScrollBarInfo.EndThumbDrag()
		End Sub

		''' <summary>
		''' Performs an arbitrary scrollbar action
		''' </summary>
		''' <remarks />
		''' <param name="actionCode">The actioncode that triggers the scrollbar action</param>
		''' <returns>The return value specifies whether the state of the element has been altered</returns>
		Public Overridable Function PerformAction(ByVal actionCode As ScrollBarAction) As Boolean
			' Public callers always get EndScroll fired; only internal callers can pass False.
			Return Me.InternalPerformKeyAction(actionCode, False, False, True)
		End Function

		''' <summary>
		''' Performs an arbitrary scrollbar action.
		''' </summary>
		''' <remarks>The shift/control state should match the state of the Shift/Control key 
		''' when the action is triggered.</remarks>
		''' <param name="actionCode">The actioncode that triggers the scrollbar action</param>
		''' <param name="shift">Shift key pressed</param>
		''' <param name="control">Control key pressed</param>
		''' <returns>The return value specifies whether the state of the element has been altered</returns>
		Public Overridable Function PerformAction(ByVal actionCode As ScrollBarAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
			Return Me.InternalPerformKeyAction(actionCode, shift, control, True)
		End Function

		' Performs an arbitrary scrollbar action
		' Fires the EndScroll event only when requested
		Friend Function InternalPerformKeyAction(ByVal actionCode As ScrollBarAction, ByVal shift As Boolean, ByVal control As Boolean, ByVal fireEndScroll As Boolean) As Boolean
			' CurrentState is passed as flags, so a mapping can be limited to an orientation or to
			' thumb dragging. A disallowed action returns False and leaves ScrollBarInfo
			' untouched.
			If Not Me.KeyActionMappings.IsActionAllowed(actionCode, CInt(Me.CurrentState)) Then
				Return False
			End If

			' Pass the action to the Scroll bar info object
			Return Me.ScrollBarInfo.PerformAction(actionCode, fireEndScroll)
		End Function

		' Occurs when the ultra scroll bar scrolls
		Private Sub OnScrollBarInfoScroll(ByVal sender As System.Object, ByVal e As ScrollEventArgs)
			' Only scrolls from this control's own ScrollBarInfo are raised as this control's
			' Scroll event.
			If sender Is Me.ScrollBarInfo Then
				Me.OnScroll(e)
			End If
		End Sub

		''' <summary>
		''' Initializes parameters for the scroll bar
		''' </summary>
		''' <param name="minimum">The minimum value</param>
		''' <param name="maximumDragValue">The maximum DragValue</param>
		''' <param name="smallChange">The smallChange value</param>
		''' <param name="largeChange">The largeChange value</param>
		Public Sub Initialize(ByVal minimum As Integer, ByVal maximumDragValue As Integer, ByVal smallChange As Integer, ByVal largeChange As Integer)
			Me.ScrollBarInfo.Initialize(minimum, maximumDragValue, smallChange, largeChange)
		End Sub

		''' <summary>
		''' Returns the maximum value to which the thumb can be dragged
		''' </summary>
		''' <param name="minimum">The minimum bounds of the scroll range</param>
		''' <param name="maximum">The maximum bounds of the scroll range</param>
		''' <param name="largeChange">The largeChange of the scroll bar</param>
		Public Function GetMaximumDragValue(ByVal minimum As Integer, ByVal maximum As Integer, ByVal largeChange As Integer) As Integer
			Return Me.ScrollBarInfo.GetMaximumDragValue(minimum, maximum, largeChange)
		End Function

		' For consistent infrastructure dealing with user preference change.
		'
		' --------------------------------------------------------------------------------
		Private Sub InitUserPreferenceChanged()
			' Kept in a field so DisposeUserPrefChanged can tell whether a sink was set up and
			' must be released.
			Me.userPreferenceChangedHandler = New UserPreferenceChangedEventHandler(AddressOf Me.OnUserPreferenceChanged)

			' Allows reacting to the user preference changed event even when 
			' visual styles are enabled.
			'
			Me.userPreferenceEventSink = New ScrollBarInfo.UserPrefChangedEventSink(Me.userPreferenceChangedHandler)


		End Sub
		' --------------------------------------------------------------------------------

		' Public methods
		' ==============
		''' <summary>
		''' Creates accessibility instance for scroll bar ui element that reports role information as SCROLLBAR
		''' </summary>
		''' <returns></returns>
		Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject

			' ------------------------------------------------------------------------------------------
			Return New UltraScrollBarAccessibleObject(Me)

		End Function

		' Fire the accessibility notifications from the OnPropertyChanged.
		'
		Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
			' Without a handle, the accessibility and caret updates are skipped and every change
			' goes straight to the base.
			If Me.IsHandleCreated Then
				Dim propChange As Infragistics.Shared.PropChangeInfo = e.ChangeInfo.FindTrigger(Nothing)
				If Not propChange Is Nothing AndAlso TypeOf propChange.PropId Is ScrollBarPropertyIds Then
					Select Case DirectCast(propChange.PropId, ScrollBarPropertyIds)
						Case ScrollBarPropertyIds.MinMaxButtonsVisible, ScrollBarPropertyIds.Orientation, ScrollBarPropertyIds.ScrollBarArrowStyle, ScrollBarPropertyIds.AutoDisable

							' These properties alter which parts of the bar exist or how they are
							' laid out, so clients are told to re-read the children.
							Me.AccessibilityNotifyClients(CM.Reorder, -1)

						Case ScrollBarPropertyIds.ThumbRect
							' Keep the caret on the thumb.
							' 
							If Not Me._caretManager Is Nothing Then
								Me._caretManager.CaretRect = Me.ScrollBarInfo.ThumbRect
							End If

							If Me.IsHandleCreated AndAlso Me.Focused Then
								' Focus is announced again for child 1 each time the thumb
								' rectangle changes while the control is focused.
								Me.AccessibilityNotifyClients(CM.Focus, 1)
							End If

							' Returns without calling the base, so while a handle exists a thumb
							' rectangle change never raises the control's PropertyChanged.
							Return
					End Select
				End If
			End If

			MyBase.OnPropertyChanged(e)
		End Sub

		#Region "Events"

		''' <summary>
		''' Event that occurs when the scroll bar scrolls
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_E_Scroll")> _
			Public Shadows Event Scroll As ScrollEventHandler

		''' <summary>
		''' Event that occurs when the ultra scroll bar <b>Value</b> changed
		''' </summary>
		<LocalizedDescriptionAttribute("LD_UltraScrollBar_E_ValueChanged")> _
		Public Shadows Event ValueChanged As EventHandler

		' Raises the Scroll event
		Protected Overridable Sub OnScroll(ByVal e As ScrollEventArgs)
			' ScrollEvent is the backing delegate of Scroll. Nothing means no handlers, and the
			' event manager is not consulted at all.
			If ScrollEvent Is Nothing Then
				Exit Sub
			End If

			' If this event has been already fired previously and currently in progress 
			' don't fire it again.
			'
			If EventManager.InProgress(UltraScrollBarEventIds.Scroll) Then
				Exit Sub
			End If

			If Not Me.EventManager.CanFireEvent(UltraScrollBarEventIds.Scroll) Then
				Exit Sub
			End If

			' Set InProgress flag to true before firing events.
			'
			Me.EventManager.IncrementInProgress(UltraScrollBarEventIds.Scroll)

			Try
				RaiseEvent Scroll(Me, e)
			Catch
				' Since we can't catch general exceptions (Exception, SystemException, ApplicationException), we should
				' have a general catch that re-throws the exception.
				Throw
			Finally
				' Decremented in Finally so the in-progress count stays balanced when a handler
				' throws. Otherwise the InProgress check above would keep blocking Scroll.
				Me.EventManager.DecrementInProgress(UltraScrollBarEventIds.Scroll)
			End Try
		End Sub

		' Raises the ValueChanged event
		Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
			If Me.IsHandleCreated Then
				' Clients are notified before the subscriber and event manager checks. While a
				' handle exists, they hear of every value change even when ValueChanged itself is
				' suppressed.
				Me.AccessibilityNotifyClients(AccessibleEvents.ValueChange, -1)
			End If

			If ValueChangedEvent Is Nothing Then
				Exit Sub
			End If

			' Don't fire the event if the event manager doesn't allow it.
			'
			Dim canFireEvent As Boolean = EventManager.CanFireEvent(UltraScrollBarEventIds.ValueChanged)

			If Not canFireEvent Then
				Exit Sub
			End If

			' Set InProgress flag to true before firing events.
			'
			Me.EventManager.IncrementInProgress(UltraScrollBarEventIds.ValueChanged)

			Try
				RaiseEvent ValueChanged(Me, e)
			Catch
				' Since we can't catch general exceptions (Exception, SystemException, ApplicationException), we should
				' have a general catch that re-throws the exception.
				Throw
			Finally
				' Finally keeps the ValueChanged count balanced when a handler throws.
				Me.EventManager.DecrementInProgress(UltraScrollBarEventIds.ValueChanged)
			End Try
		End Sub

		#Region "MouseEnter / MouseLeave"

		' Occurs when the mouse enters the UI element
		Protected Overrides Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
			' If the consumer cancels the MouseEnter, do nothing
			If Not EventManager.CanFireEvent(UltraScrollBarEventIds.MouseEnterElement) Then
				Return
			End If

			EventManager.IncrementInProgress(UltraScrollBarEventIds.MouseEnterElement)

			Try
				MyBase.OnMouseEnterElement(e)
			Catch
				' Decremented here on the throw path and again after the Try on the normal path,
				' so each path decrements exactly once.
				EventManager.DecrementInProgress(UltraScrollBarEventIds.MouseEnterElement)
				' Since we can't catch general exceptions (Exception, SystemException, ApplicationException), we should
				' have a general catch that re-throws the exception.
				Throw
			End Try

			EventManager.DecrementInProgress(UltraScrollBarEventIds.MouseEnterElement)
		End Sub

		' Occurs when the mouse leaves the UI element
		Protected Overrides Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
			' If the consumer cancels the MouseLeave, do nothing
			'
			If Not EventManager.CanFireEvent(UltraScrollBarEventIds.MouseLeaveElement) Then
				Return
			End If

			EventManager.IncrementInProgress(UltraScrollBarEventIds.MouseLeaveElement)

			Try
				MyBase.OnMouseLeaveElement(e)
			Catch
				' Same balancing as in OnMouseEnterElement: one decrement on the throw path and
				' one on the normal path.
				EventManager.DecrementInProgress(UltraScrollBarEventIds.MouseLeaveElement)
				' Since we can't catch general exceptions (Exception, SystemException, ApplicationException), we should
				' have a general catch that re-throws the exception.
				Throw
			End Try

			EventManager.DecrementInProgress(UltraScrollBarEventIds.MouseLeaveElement)
		End Sub

		#End Region

		#End Region

		' Input key handling. The problem with overriding OnKeyDown is
		' that the container form will not be able to handle the arrow
		' keys. Due to this reasons it is necessary to override IsInputKey. 
		Protected Overrides Overloads Function IsInputKey(ByVal keyData As Keys) As Boolean
			' Arrow keys, also with modifier bits set, are claimed as input keys. They reach the
			' control's own key handling instead of being used by the container for focus
			' navigation.
			If ((keyData And Keys.Right) = Keys.Right OrElse _
				(keyData And Keys.Left) = Keys.Left OrElse _
				(keyData And Keys.Up) = Keys.Up OrElse _
				(keyData And Keys.Down) = Keys.Down) Then
				Return True
			End If
			Return MyBase.IsInputKey(keyData)
		End Function

		#Region "Hidden Properties"

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property BackColor() As System.Drawing.Color
			Get
				Return MyBase.BackColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				MyBase.BackColor = value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property BackgroundImage() As System.Drawing.Image
			Get
				Return MyBase.BackgroundImage
			End Get
			Set(ByVal value As System.Drawing.Image)
				MyBase.BackgroundImage = value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property Font() As System.Drawing.Font
			Get
				Return MyBase.Font
			End Get
			Set(ByVal Value As System.Drawing.Font)
				MyBase.Font = Value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property ForeColor() As System.Drawing.Color
			Get
				Return MyBase.ForeColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				MyBase.ForeColor = Value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property Cursor() As Cursor
			Get
				Return MyBase.Cursor
			End Get
			Set(ByVal Value As Cursor)
				MyBase.Cursor = Value
			End Set
		End Property

		Protected Overrides Sub OnCreateControl()
			' SetBoundsCore forces the thickness only after the control is created. An AutoSize
			' set during initialization is therefore applied here, overriding any size set after
			' it and before creation.
			If AutoSize Then
				If (Me.NonAutoSize.Width < 0) Then
					Me._nonAutoSize.Width = Me.Width
				End If

				If (Me.NonAutoSize.Height < 0) Then
					Me._nonAutoSize.Height = Me.Height
				End If

				' Only the thickness is replaced; the length along the bar keeps its current
				' value.
				If (Me.Orientation = System.Windows.Forms.Orientation.Vertical) Then
					' Resize the scrollBar to it's default size because the AutoSize 
					' property is set anytime before this property is initialized.
					Me.Width = SystemInformation.VerticalScrollBarWidth
				Else
					' Resize the scrollBar to it's default size because the AutoSize 
					' property is set anytime before this property is initialized.
					Me.Height = SystemInformation.HorizontalScrollBarHeight
				End If
			End If
			MyBase.OnCreateControl()
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
			' The thickness is forced only on a created, auto-sized control, and only when both
			' Width and Height are specified, as with SetBounds or Size. For example, a vertical
			' bar given 40x200 keeps 200 but gets VerticalScrollBarWidth as its width. A call that
			' specifies Width alone passes through unchanged.
			If ((Me.Created) AndAlso (Me._autoSize) AndAlso ((specified And (BoundsSpecified.Width Or BoundsSpecified.Height)) = (BoundsSpecified.Width Or BoundsSpecified.Height))) Then
				If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
					width = SystemInformation.VerticalScrollBarWidth
				Else
					height = SystemInformation.HorizontalScrollBarHeight
				End If
			End If
			MyBase.SetBoundsCore(x, y, width, height, specified)
		End Sub

		#End Region

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then

				' The field is tested rather than the property, so disposing never creates a
				' ScrollBarInfo just to dispose it.
				If Not Me._scrollBarInfo Is Nothing Then
					RemoveHandler Me.ScrollBarInfo.Scroll, Me.ScrollEventHandler
					RemoveHandler Me.ScrollBarInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me.ScrollBarInfo.Dispose()
					Me._scrollBarInfo = Nothing
				End If

				If Not Me._caretManager Is Nothing Then
					Me._caretManager.Dispose()
					Me._caretManager = Nothing
				End If

				' Any failure in the assert or the release is swallowed, so the owner, element and
				' license cleanup below still runs.
				Try
					' Release the user preference changed event sink.
					'
					Dim uip As New UIPermission(UIPermissionWindow.AllWindows)
					' The assert covers the release call that follows in the same method.
					uip.Assert()

					Me.DisposeUserPrefChanged()
				Catch
				End Try

				' Unhook from the owner
				Me.UnHookOwner()

				If Not Me._controlUIElement Is Nothing Then
					Me._controlUIElement.Dispose()
					Me._controlUIElement = Nothing
				End If

				If Not Me.license Is Nothing Then
					Me.license.Dispose()
					Me.license = Nothing
				End If
			End If

			' The base runs whether or not disposing is True.
			MyBase.Dispose(disposing)
		End Sub

		' Releases the user preference changed event sink.
		'
		Private Sub DisposeUserPrefChanged()
			' Can be called more than once: the sink and handler references are cleared after the
			' release.
			If Not Me.userPreferenceChangedHandler Is Nothing Then
				If Not Me.userPreferenceEventSink Is Nothing Then
					Me.userPreferenceEventSink.Release()
					Me.userPreferenceEventSink = Nothing
				End If

				Me.userPreferenceChangedHandler = Nothing
			End If
		End Sub

		' Call the base class's OnResize method.
		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			' Child elements are dirtied before the base runs, so they are already marked stale
			' when Resize handlers run.
			Me.ControlUIElement.DirtyChildElements()
			MyBase.OnResize(e)
		End Sub

		Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
			Get
				If (Me.Orientation = System.Windows.Forms.Orientation.Vertical) Then
					' The length along the bar defaults to 80, and the thickness follows the
					' system metric. For example, a vertical bar defaults to
					' VerticalScrollBarWidth x 80.
					Return New Size(SystemInformation.VerticalScrollBarWidth, 80)
				End If

				Return New Size(80, SystemInformation.HorizontalScrollBarHeight)
			End Get
		End Property

		Protected Overrides Sub OnTabStopChanged(ByVal e As System.EventArgs)
			' The Selectable style follows TabStop, so a bar with TabStop False is not selectable.
			Me.SetStyle(ControlStyles.Selectable, Me.TabStop)
			MyBase.OnTabStopChanged(e)
		End Sub

		''' <summary>
		''' DefaultValue False, so the designer persists TabStop only when it is True.
		''' </summary>
		<DefaultValue(False)> _
		Public Shadows Property TabStop() As Boolean
			Get
				Return MyBase.TabStop
			End Get
			Set(ByVal Value As Boolean)
				MyBase.TabStop = Value
			End Set
		End Property

		Protected Overrides ReadOnly Property DefaultImeMode() As System.Windows.Forms.ImeMode
			Get
				' IME input is disabled by default.
				Return System.Windows.Forms.ImeMode.Disable
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overloads Property ImeMode() As System.Windows.Forms.ImeMode
			Get
				Return MyBase.ImeMode
			End Get
			Set(ByVal value As System.Windows.Forms.ImeMode)
				MyBase.ImeMode = value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal Value As String)
				MyBase.Text = Value
			End Set
		End Property

		#Region "HIDDEN EVENTS"
		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Shadows Custom Event DoubleClick As System.EventHandler
			AddHandler(ByVal value As System.EventHandler)
				' Hidden from the designer and editor, but subscriptions still reach the base
				' DoubleClick. The RaiseEvent block is empty, so raising this declaration does
				' nothing.
				AddHandler MyBase.DoubleClick, value
			End AddHandler
			RemoveHandler(ByVal value As System.EventHandler)
				RemoveHandler MyBase.DoubleClick, value
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
			End RaiseEvent
		End Event

		#End Region ' HIDDEN EVENTS

		Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
			Dim modifiers As SpecialKeys = 0

			If e.Shift Then
				modifiers = modifiers Or SpecialKeys.Shift
			End If

			If e.Control Then
				modifiers = modifiers Or SpecialKeys.Ctrl
			End If

			If e.Alt Then
				modifiers = modifiers Or SpecialKeys.Alt
			End If

			' Modifiers are built from Shift, Control and Alt. Only the first mapping returned for
			' this key, state and modifier set is consulted.
			Dim mappings As KeyActionMappingBase() = Me.KeyActionMappings.GetActionMappings(e.KeyCode, CInt(Me.CurrentState), modifiers)

			If Not mappings Is Nothing AndAlso mappings.Length > 0 Then
				Select Case CType(mappings(0).ActionCode, ScrollBarAction)
					Case ScrollBarAction.First, _
						ScrollBarAction.Last, _
						ScrollBarAction.SmallIncrement, _
						ScrollBarAction.SmallDecrement, _
						ScrollBarAction.LargeIncrement, _
						ScrollBarAction.LargeDecrement

						' For these actions the end of the scroll is signalled when the key is
						' released. Other actions get no EndScroll call here.
						Me.ScrollBarInfo.EndScroll()
				End Select
			End If

			MyBase.OnKeyUp(e)
		End Sub

		' ==============================================================================
		Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)

			' The base runs first; the caret and focus state follow.
			MyBase.OnGotFocus(e)

			' Show the caret on the thumb.
			' 
			If Me._caretManager Is Nothing Then
				' Created on the first focus and reused afterwards; only Dispose releases it.
				Me._caretManager = New CaretManager()
			End If

			Me._caretManager.Activate(Me)

			' Change notification should be sent on the control.
			'
			If Me.IsHandleCreated Then
				Me.AccessibilityNotifyClients(CM.Focus, 1)
			End If

			Me.ScrollBarInfo.ShowsFocus = True
		End Sub

		Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
			MyBase.OnLostFocus(e)

			' Hide the caret.
			' 
			If Not Me._caretManager Is Nothing Then
				' Only deactivated, so the same instance is reused on the next focus.
				Me._caretManager.Deactivate()
			End If

			Me.ScrollBarInfo.ShowsFocus = False
		End Sub

		Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
			If (e.Button And MouseButtons.Right) = MouseButtons.Right Then
				' The built-in menu appears only when enabled and no ContextMenu is assigned. It
				' opens at the release point in client coordinates.
				If Me._useDefaultContextMenu AndAlso Me.ContextMenu Is Nothing Then
					Me.ScrollContextMenu.Show(Me, New Point(e.X, e.Y))
				End If
			End If

			' The base runs in every case, whether or not the menu was shown.
			MyBase.OnMouseUp(e)
		End Sub

		#Region "UltraScrollBarAccessibleObject Class"

		''' <summary>
		''' Provides the accessible object implementation 
		''' </summary>
		Protected Class UltraScrollBarAccessibleObject
			Inherits System.Windows.Forms.Control.ControlAccessibleObject

			Private scrollBarChild As AccessibleObject = Nothing

#Region "UltraScrollBarAccessibleObject Constructor"

			''' <summary>
			''' Creates a new UltraScrollBarAccessibleObject instance
			''' </summary>
			''' <param name="ownerControl">A UltraScrollBar control assoicated with this accessible object
			''' </param>
			Public Sub New(ByVal ownerControl As UltraScrollBar)
				MyBase.New(ownerControl)
			End Sub

#End Region 'UltraScrollBarAccessibleObject Constructor

#Region "Private Properties"

			''' <summary>
			''' ScrollBar associated with this accessible object
			''' </summary>
			Private ReadOnly Property ScrollBar() As UltraScrollBar
				Get
					' Nothing if the owner is not an UltraScrollBar, in which case GetChild(0)
					' fails.
					Return TryCast(Me.Owner, UltraScrollBar)
				End Get
			End Property

#End Region 'Private Properties

#Region "Base Class Overrides"

			''' <summary>
			''' Gets the role of the accessible object.
			''' </summary>
			Public Overrides ReadOnly Property Role() As AccessibleRole
				Get
					Return AccessibleRole.ScrollBar
				End Get
			End Property

			''' <summary>
			''' Retrieves the specified child object.
			''' </summary>
			''' <param name="index">The child object to retrieve. A value of 0 returns the accessible object of the scroll bar.</param>
			''' <returns>The child accessible object at the specified index.</returns>
			Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
				If index = 0 Then
					If Me.scrollBarChild Is Nothing Then
						' Created once from ScrollBarInfo and reused on later calls.
						Me.scrollBarChild = Me.ScrollBar.ScrollBarInfo.CreateAccessibilityInstance(Me)
					End If

					Return scrollBarChild
				Else
					Return MyBase.GetChild(index)
				End If
			End Function

			''' <summary>
			''' Retrieves the number of children belonging to an accessible object.
			''' </summary>
			''' <returns>The number of child accessible objects.</returns>
			Public Overrides Function GetChildCount() As Integer
				' Two children while focused, otherwise one. Index 0 is always the ScrollBarInfo
				' child, and any other index comes from the base.
				If MyBase.Owner.Focused Then Return 2 Else Return 1
			End Function

			''' <summary>
			''' Gets the currently focused child, if any.
			''' </summary>
			''' <returns>An AccessibleObject that represents the currently focused child, or a null reference if no object has the focus.</returns>
			Public Overrides Function GetFocused() As AccessibleObject
				' Get the focused child
				Return Me.GetChild(0).GetFocused()
			End Function

#End Region 'Base Class Overrides

		End Class

#End Region 'UltraScrollBarAccessibleObject Class

	End Class

	#End Region 'UltraScrollBar
End Namespace
