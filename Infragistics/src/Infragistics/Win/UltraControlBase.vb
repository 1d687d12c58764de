' Provides the common Windows Forms base for controls whose painting, key handling, cursor lookup
' and design-time hit testing go through a root UI element that each subclass supplies via
' ControlUIElement. OnPaint hands drawing to that element unless a BeginUpdate/EndUpdate batch is
' open. During a batch, the shadowed Invalidate and Update calls are swallowed, and EndUpdate
' later repaints and dirties the element tree. Property setters share one pattern: skip when
' unchanged, invalidate or dirty if a handle exists, then call NotifyPropChange, which notifies
' the designer (or defers it) and raises PropertyChanged. Double-buffer and opacity styles are
' recomputed on creation, theme change and back color change, and a nested accessible object
' exposes visible child controls.
#Region "Imports"

Imports System.Text
Imports System.Security
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win

	''' <summary>
	''' A base class for all UltraWin user controls
	''' </summary>
	Public MustInherit Class UltraControlBase
		Inherits System.Windows.Forms.Control
		Implements IUltraControl, IUltraControlElement

		''' <summary>
		''' Both constants hold the same style value. The Friend one is what this class toggles in
		''' InitializeBackColorStyles and VerifyDoubleBufferState, and the Protected one exposes the
		''' same value to subclasses.
		''' </summary>
		Friend Const InternalDoubleBufferControlStyle As ControlStyles = CType(&H10000, ControlStyles)
		Protected Const DoubleBufferControlStyle As ControlStyles = CType(&H10000, ControlStyles)

		''' <summary>
		''' Most callers here check this for Nothing first, so a subclass may return Nothing before
		''' its element exists. The FlatMode setter (once a handle exists) and
		''' IsPointDesignTimeActive use it directly, so it must be non-Nothing by the time those
		''' run.
		''' </summary>
		Protected MustOverride ReadOnly Property ControlUIElement() As ControlUIElementBase

#Region "Member Variables"

		''' <summary>
		''' Pluggable hooks that the element tree reads through the explicit IUltraControl
		''' implementations further down; Nothing means no hook is installed.
		''' </summary>
		Private _drawFilter As IUIElementDrawFilter = Nothing
		Private _cursorFilter As IUIElementCursorFilter = Nothing
		Private _creationFilter As IUIElementCreationFilter = Nothing
		Private _drawString As IDrawString = Nothing
		Private _flatMode As Boolean = False
		Private _supportThemes As Boolean = True
		''' <summary>
		''' True between BeginUpdate and EndUpdate. While it is set, the shadowed Invalidate and
		''' Update overloads return early and OnPaint skips drawing the element.
		''' </summary>
		Private updating As Boolean = False
		Private _alphaBlendEnabled As Boolean = True
		''' <summary>
		''' When True, Refresh does nothing; it is only changed through the Friend IgnoreRefresh
		''' property.
		''' </summary>
		Private _ignoreRefresh As Boolean = False
		''' <summary>
		''' Set while a translucent background is being painted, so that a nested OnPaintBackground
		''' call returns at once.
		''' </summary>
		Private paintingBackground As Boolean = False

#End Region ' Member Variables

#Region "Constructor"

		''' <summary>
		''' The control paints everything itself inside WM_PAINT and declares itself opaque, so the
		''' system does not erase the background first. OnBackColorChanged later clears Opaque if
		''' transparency is enabled and a translucent back color is set.
		''' </summary>
		Protected Sub New()

			' Set control styles accordingly.
			Me.SetStyle(ControlStyles.UserPaint, True)
			Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
			Me.SetStyle(ControlStyles.Opaque, True)

			' Make sure we are not painting transparent background by default.
			'
			Me.SetStyle(ControlStyles.SupportsTransparentBackColor, False)

			' XPThemes.ThemeChanged is a shared event, so it holds a reference to this instance
			' until Dispose(True) removes the handler.
			AddHandler XPThemes.ThemeChanged, AddressOf OnThemeChanged
		End Sub

#End Region ' Constructor

#Region "Base class overrides"

		' Created a ScrollControl method that invalidates when the native ScrollControl
		' method fails -- this can happen if the control is detached, like during DragDrop
		'
		Protected Function ScrollControl(ByVal xAmount As Integer, ByVal yAmount As Integer, ByVal scrollRect As Rectangle, ByVal clipRect As Rectangle, ByRef updateRect As Rectangle, ByVal eraseBackground As Boolean, ByVal invalidate As Boolean, ByVal scrollChildren As Boolean, ByVal smoothScrollAmount As Short) As Integer
			' The unmanaged-code assert means callers further up the stack need not hold that
			' permission for the native scroll; any exception from the assert or the scroll lands
			' in the Catch.
			Try
				Dim permission As SecurityPermission = _
				  New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
				permission.Assert()

				Return DrawUtility.ScrollControl(Me, xAmount, yAmount, scrollRect, clipRect, updateRect, eraseBackground, invalidate, scrollChildren, smoothScrollAmount)
			Catch
				' something went wrong, so just invalidate the update rect
				scrollRect.Inflate(Math.Abs(xAmount), Math.Abs(yAmount))

				' Growing the scroll rectangle by the scroll distance on each side covers both the
				' old and new positions of the content. For example, a rect (0,0,100,50) with
				' xAmount -10 becomes (-10,0,120,50). This Invalidate is the shadowed one, so it
				' is skipped during an update batch.
				Me.Invalidate(scrollRect, eraseBackground)

				' the base class normally returns 2...
				Return 2
			End Try
		End Function

#End Region ' Base class overrides

#Region "Functions that Mimic Windows Controls"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsUpdating() As Boolean
			Get
				Return Me.updating
			End Get
		End Property

		''' <summary>
		''' Update batches do not nest: the state is one Boolean, so a single EndUpdate clears it
		''' however many BeginUpdate calls came before.
		''' </summary>
		Public Overridable Sub BeginUpdate()
			Me.updating = True
		End Sub

		''' <summary>
		''' Ends the batch and always asks for a repaint.
		''' </summary>
		Public Sub EndUpdate()
			Me.EndUpdate(True)
		End Sub

		''' <summary>
		''' The flag is cleared before Invalidate because the shadowed Invalidate would return early
		''' while IsUpdating is still True. With invalidate False, or with no handle yet, nothing is
		''' repainted or dirtied, and the caller must repaint later.
		''' </summary>
		Public Overridable Sub EndUpdate(ByVal invalidate As Boolean)
			Me.updating = False
			If invalidate AndAlso Me.IsHandleCreated = True Then
				Me.Invalidate()

				Dim ce As ControlUIElementBase = Me.ControlUIElement
				If Not ce Is Nothing Then
					ce.DirtyChildElements(False)
				End If
			End If
		End Sub

		''' <summary>
		''' These overloads use Shadows, not Overrides. The IsUpdating check therefore applies only
		''' to calls made through an UltraControlBase-typed reference; a call through a plain
		''' Control reference goes straight to the base method.
		''' </summary>
		Public Shadows Sub Invalidate()
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Invalidate()
		End Sub

		''' <summary>
		''' Same suppression as the parameterless overload, for a single rectangle.
		''' </summary>
		Public Shadows Sub Invalidate(ByVal rc As Rectangle)
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Invalidate(rc)
		End Sub

		''' <summary>
		''' Same suppression, passing the child-invalidation choice through.
		''' </summary>
		Public Shadows Sub Invalidate(ByVal rc As Rectangle, ByVal invalidateChildren As Boolean)
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Invalidate(rc, invalidateChildren)
		End Sub

		''' <summary>
		''' Same suppression, for the whole client area with the child choice.
		''' </summary>
		Public Shadows Sub Invalidate(ByVal invalidateChildren As Boolean)
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Invalidate(invalidateChildren)
		End Sub

		''' <summary>
		''' Same suppression for an arbitrary region.
		''' </summary>
		Public Shadows Sub Invalidate(ByVal region As Region, ByVal invalidateChildren As Boolean)
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Invalidate(region, invalidateChildren)
		End Sub

		''' <summary>
		''' Same suppression for a region, without children.
		''' </summary>
		Public Shadows Sub Invalidate(ByVal region As Region)
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Invalidate(region)
		End Sub

		''' <summary>
		''' Update forces pending paints to run synchronously. During a batch it is skipped, so
		''' invalid areas stay queued until the batch ends.
		''' </summary>
		Public Shadows Sub Update()
			If Me.IsUpdating Then
				Return
			End If

			MyBase.Update()
		End Sub

		''' <summary>
		''' The cast matters: calling Update through a plain Control reference would reach the base
		''' method and bypass the batch check. UltraControlBase instances are updated only outside a
		''' batch, other controls always, and Nothing is ignored.
		''' </summary>
		Friend Shared Sub UpdateHelper(ByVal control As System.Windows.Forms.Control)
			If control Is Nothing Then
				Return
			End If

			Dim ultraControl As UltraControlBase = TryCast(control, UltraControlBase)

			If Not ultraControl Is Nothing Then
				If Not ultraControl.IsUpdating Then
					ultraControl.Update()
				End If
			Else
				control.Update()
			End If
		End Sub

		''' <summary>
		''' Returns False for Nothing and for any control that is not an UltraControlBase, because
		''' TypeOf on Nothing is False.
		''' </summary>
		Friend Shared Function IsUpdatingHelper(ByVal control As System.Windows.Forms.Control) As Boolean
			If (TypeOf control Is UltraControlBase) = False Then
				Return False
			End If

			Return (CType(control, UltraControlBase)).IsUpdating
		End Function

#End Region

#Region "FlatMode Support"

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraControlBase_P_FlatMode"), DefaultValue(False)> _
		 Public Property FlatMode() As Boolean
			Get
				Return _flatMode
			End Get
			Set(ByVal Value As Boolean)
				' FlatMode changes how elements look, so the element tree is dirtied rather than
				' only invalidated. Before a handle exists there is nothing to redraw, but the
				' change notification is still raised.
				If Value <> _flatMode Then
					_flatMode = Value

					If Me.IsHandleCreated Then
						Me.ControlUIElement.DirtyChildElements()
					End If
					Me.NotifyPropChange(UltraControlPropIds.FlatMode)
				End If
			End Set
		End Property

#End Region ' FlatMode Support

#Region "SupportThemes Support"

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraControlBase_P_SupportThemes"), DefaultValue(True)> _
		Public Property SupportThemes() As Boolean
			Get
				Return Me._supportThemes
			End Get

			Set(ByVal value As Boolean)
				' Same pattern as FlatMode, but it only repaints and leaves the element tree
				' undirtied.
				If Me._supportThemes = value Then
					Return
				End If

				Me._supportThemes = value

				If Me.IsHandleCreated Then
					Me.Invalidate()
				End If

				Me.NotifyPropChange(UltraControlPropIds.SupportThemes)
			End Set
		End Property

#End Region ' SupportThemes Support

#Region "DrawFilter Support"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property DrawFilter() As IUIElementDrawFilter
			Get
				Return Me._drawFilter
			End Get
			Set(ByVal Value As IUIElementDrawFilter)
				' The comparison is by reference: assigning the same filter object again does
				' nothing, while any different object, including Nothing, repaints and notifies.
				If Value IsNot Me._drawFilter Then
					Me._drawFilter = Value

					If Me.IsHandleCreated Then
						Me.Invalidate()
					End If
					Me.NotifyPropChange(UltraControlPropIds.DrawFilter)
				End If
			End Set
		End Property

#End Region ' DrawFilter Support

#Region "DrawString Support"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property DrawString() As IDrawString
			Get
				Return Me._drawString
			End Get
			Set(ByVal Value As IDrawString)
				' Same reference check and repaint as DrawFilter.
				If Value IsNot Me._drawString Then
					Me._drawString = Value

					If Me.IsHandleCreated Then
						Me.Invalidate()
					End If

					Me.NotifyPropChange(UltraControlPropIds.DrawString)
				End If
			End Set
		End Property

#End Region ' DrawString Support

#Region "CreationFilter Support"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property CreationFilter() As IUIElementCreationFilter
			Get
				Return Me._creationFilter
			End Get
			Set(ByVal Value As IUIElementCreationFilter)
				' Same reference check and repaint as DrawFilter.
				If Value IsNot Me._creationFilter Then
					Me._creationFilter = Value

					If Me.IsHandleCreated Then
						Me.Invalidate()
					End If
					Me.NotifyPropChange(UltraControlPropIds.CreationFilter)
				End If
			End Set
		End Property

#End Region ' CreationFilter Support

#Region "CursorFilter Support"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property CursorFilter() As IUIElementCursorFilter
			Get
				Return Me._cursorFilter
			End Get
			Set(ByVal Value As IUIElementCursorFilter)
				' Only the change notification is raised here; there is no repaint or dirtying.
				If Value IsNot Me._cursorFilter Then
					Me._cursorFilter = Value

					' do not dirty since we don't use this to carry state
					' rather it is just action sink

					Me.NotifyPropChange(UltraControlPropIds.CursorFilter)
				End If
			End Set
		End Property

#End Region ' CursorFilter Support

#Region "SelectionManager Support"

		' Allow derived class to override.
		'
		Protected Overridable Function GetSelectionManager() As ISelectionManager
			' By default, the control is its own selection manager when a subclass implements
			' ISelectionManager, and otherwise there is none. Subclasses can override this to
			' supply a different manager.
			If TypeOf Me Is ISelectionManager Then
				Return CType(Me, ISelectionManager)
			End If

			Return Nothing
		End Function

		''' <summary>
		''' These private explicit implementations route element-tree queries to the public members.
		''' Overriding GetSelectionManager is therefore enough to change what the elements see.
		''' </summary>
		Private ReadOnly Property SelectionManager() As ISelectionManager Implements IUltraControl.SelectionManager
			Get
				Return Me.GetSelectionManager()
			End Get
		End Property

#End Region ' SelectionManager Support

#Region "IsFlatMode Property Implemented"

		Private ReadOnly Property IsFlatMode() As Boolean Implements IUltraControl.IsFlatMode
			Get
				Return Me.FlatMode
			End Get
		End Property

#End Region ' IsFlatMode Property Implemented

#Region "SupportThemes Property Implemented"

		Private ReadOnly Property SupportThemes_IU() As Boolean Implements IUltraControl.SupportThemes
			Get
				Return Me.SupportThemes
			End Get
		End Property

#End Region ' SupportThemes Property Implemented

#Region "DefaultCursor Property Implemented"

		''' <summary>
		''' Returns the cursor assigned to the control, bypassing the Cursor override below that
		''' prefers the element's current cursor.
		''' </summary>
		Private ReadOnly Property IUltraControl_DefaultCursor() As Cursor Implements IUltraControl.DefaultCursor
			Get
				' return base cursor
				Return MyBase.Cursor
			End Get
		End Property

#End Region ' DefaultCursor Property Implemented

#Region "FireMouseEnterElement Method Implemented"
		''' <summary>
		''' Elements call these to raise the control's enter and leave events through the
		''' overridable On methods, so subclass overrides see every raise.
		''' </summary>
		Private Sub IUltraControl_FireMouseEnterElement(ByVal e As UIElementEventArgs) Implements IUltraControl.FireMouseEnterElement
			Me.OnMouseEnterElement(e)
		End Sub

#End Region ' FireMouseEnterElement Method Implemented

#Region "FireMouseLeaveElement Method Implemented"
		''' <summary>
		''' Mirror of the enter path for leaving an element.
		''' </summary>
		Private Sub IUltraControl_FireMouseLeaveElement(ByVal e As UIElementEventArgs) Implements IUltraControl.FireMouseLeaveElement
			Me.OnMouseLeaveElement(e)
		End Sub

#End Region ' FireMouseLeaveElement Method Implemented

#Region "DrawFilter Property Implemented"

		Private ReadOnly Property DrawFilter_IU() As IUIElementDrawFilter Implements IUltraControl.DrawFilter
			Get
				Return Me.DrawFilter
			End Get
		End Property

#End Region ' DrawFilter Property Implemented

#Region "DrawString Property Implemented"
		Private ReadOnly Property DrawString_IU() As IDrawString Implements IUltraControl.DrawString
			Get
				Return Me.DrawString
			End Get
		End Property

#End Region ' DrawString Property Implemented

#Region "CreationFilter Property Implemented"
		Private ReadOnly Property CreationFilter_IU() As IUIElementCreationFilter Implements IUltraControl.CreationFilter
			Get
				Return Me.CreationFilter
			End Get
		End Property

#End Region ' CreationFilter Property Implemented

#Region "CursorFilter Property Implemented"
		Private ReadOnly Property CursorFilter_IU() As IUIElementCursorFilter Implements IUltraControl.CursorFilter
			Get
				Return Me.CursorFilter
			End Get
		End Property

#End Region ' CursorFilter Property Implemented

#Region "MainUIElement Property Implemented"

		Private ReadOnly Property MainUIElement() As ControlUIElementBase Implements IUltraControlElement.MainUIElement

			Get
				Return Me.ControlUIElement
			End Get

		End Property

#End Region ' MainUIElement Property Implemented

#Region "NotifyDesignEnvironmentOfChange Helper Method"

		''' <summary>
		''' Tells the host designer that this component changed so that the form is marked as having
		''' unsaved changes. Outside design mode, only the deferral check below has any effect.
		''' </summary>
		Protected Sub NotifyDesignEnvironmentOfChange()
			' If change notifications are disabled then avoid notifying
			' so that form is not set to dirty (e.g. setting items collection).
			'
			If Me.DesignerChangeNotificationsDisabled Then
				' Any number of suppressed changes collapse into this one flag, and the
				' DesignerChangeNotificationsDisabled setter replays a single notification when
				' deferral ends.
				Me.designerChangeNotificationSuppressed = True
				Return
			End If

			If Me.DesignMode = True Then

				Try
					' Mark the form as having unsaved changes notice by the IDE
					'
					Dim cs As IComponentChangeService = CType(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)

					If Not cs Is Nothing Then
						' Calling Changing then Changed with no member descriptor reports a change
						' to the component as a whole rather than to one property.
						cs.OnComponentChanging(Me, Nothing)
						cs.OnComponentChanged(Me, Nothing, Nothing, Nothing)
					End If
				Catch
					' this can get thrown randomly and the best way to resolve it is to wrap it in a 
					' try block (for now)
					' e.g. "The control has been disposed..."
				End Try

			End If
		End Sub

#End Region ' NotifyDesignEnvironmentOfChange Helper Method

#Region "OnPropertyChanged virtual method"

		''' <summary>
		''' The designer is notified before event handlers run. Handlers are read from this class's
		''' own Events dictionary, because Events is shadowed further down.
		''' </summary>
		Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
			Me.NotifyDesignEnvironmentOfChange()

			' fire events
			Dim propChangedHandler As PropertyChangedEventHandler = CType(Me.Events(EVENT_PROPERTYCHANGED), PropertyChangedEventHandler)

			If Not propChangedHandler Is Nothing Then
				propChangedHandler(Me, e)
			End If
		End Sub

#End Region ' OnPropertyChanged virtual method

#Region "NotifyPropChange Method"

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Sub NotifyPropChange(ByVal propId As System.Enum)
			' Overload without a triggering change; the trigger passed on is Nothing.
			Me.NotifyPropChange(propId, Nothing)
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Sub NotifyPropChange(ByVal propId As System.Enum, ByVal trigger As PropChangeInfo)
			' Every NotifyPropChange goes through the overridable OnPropertyChanged, so subclasses
			' can intercept all property changes. The trigger records another PropChangeInfo as
			' the cause of this one.
			Me.OnPropertyChanged(New PropertyChangedEventArgs(New PropChangeInfo(Me, propId, trigger)))
		End Sub

#End Region ' NotifyPropChange Method

#Region "OnMouseEnterElement Virtual Method"

		''' <summary>
		''' The handler is looked up at raise time, so handlers added or removed at any point take
		''' effect on the next raise; nothing is raised when no handler is registered.
		''' </summary>
		Protected Overridable Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
			Dim elemEventHandler As UIElementEventHandler = CType(Me.Events(EVENT_MOUSEENTERELEMENT), UIElementEventHandler)

			If Not elemEventHandler Is Nothing Then
				elemEventHandler(Me, e)
			End If
		End Sub

		''' <summary>
		''' Same lookup as OnMouseEnterElement, under the leave key.
		''' </summary>
		Protected Overridable Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
			Dim elemEventHandler As UIElementEventHandler = CType(Me.Events(EVENT_MOUSELEAVEELEMENT), UIElementEventHandler)

			If Not elemEventHandler Is Nothing Then
				elemEventHandler(Me, e)
			End If
		End Sub

#End Region ' OnMouseEnterElement Virtual Method

#Region "Cursor Property"
		''' <summary>
		''' The root element's CurrentCursor wins when it is set, and otherwise the assigned cursor
		''' is returned. The setter only stores the base value, so reading Cursor right after
		''' setting it may return a different cursor.
		''' </summary>
		Public Overrides Property Cursor() As Cursor
			Get
				If Not Me.ControlUIElement Is Nothing Then
					Dim currentCursor As Cursor = Me.ControlUIElement.CurrentCursor
					If Not currentCursor Is Nothing Then
						Return currentCursor
					End If
				End If

				Return MyBase.Cursor
			End Get
			Set(ByVal Value As Cursor)
				MyBase.Cursor = Value
			End Set
		End Property

		' Added "BaseCursor" property to provide access to the underlying
		' "Cursor" property.  This allows code in subclasses to access
		' the base class "Cursor" property, despite the "Cursor"
		' implementation defined in UltraControlBase
		<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property BaseCursor() As Cursor
			Get
				Return MyBase.Cursor
			End Get
		End Property

#End Region ' Cursor Property

#Region "AlphaBlendEnabled"
		<LocalizedDescription("LD_UltraControlBase_P_AlphaBlendEnabled"), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedCategory("LC_Appearance"), DefaultValue(True), Obsolete("The 'AlphaBlendEnabled' property has been deprecated. The 'AlphaBlendMode' property should be used instead.")> _
		Public Overridable Property AlphaBlendEnabled() As Boolean
			Get
				' Use a local member variable
				Return Me._alphaBlendEnabled

			End Get

			Set(ByVal value As Boolean)
				' Use a local member variable
				If Me._alphaBlendEnabled = value Then
					Return
				End If

				' The obsolete flag is mapped onto AlphaBlendMode: True selects Optimized and
				' False selects Disabled. Setting AlphaBlendMode directly does not update this
				' field, so the two values can disagree.
				Me._alphaBlendEnabled = value

				If value Then
					Me._alphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
				Else
					Me._alphaBlendMode = Infragistics.Win.AlphaBlendMode.Disabled
				End If

				If Me.IsHandleCreated Then
					Me.Invalidate()
				End If

				' Only the AlphaBlendEnabled id is reported for this change.
				Me.NotifyPropChange(UltraControlPropIds.AlphaBlendEnabled)

			End Set

		End Property
#End Region

#Region "AlphaBlendMode - Alpha Transparency"

		''' <summary>
		''' Initialized to Optimized to match the DefaultValue attribute, so the designer serializes
		''' it only when it is changed.
		''' </summary>
		Private _alphaBlendMode As AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized

		''' <summary>
		''' Specifies how alpha blended drawing is performed.
		''' </summary>
		<DefaultValue(Infragistics.Win.AlphaBlendMode.Optimized), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraControlBase_P_AlphaBlendMode")> _
		Public Property AlphaBlendMode() As AlphaBlendMode
			Get
				Return Me._alphaBlendMode
			End Get

			Set(ByVal value As AlphaBlendMode)
				If Me._alphaBlendMode = value Then
					Return
				End If

				' AlphaBlendMode also feeds ShouldUseDoubleBuffer, which is re-evaluated on
				' control creation and theme change, not by this setter.
				Me._alphaBlendMode = value

				If Me.IsHandleCreated Then
					Me.Invalidate()
				End If

				Me.NotifyPropChange(UltraControlPropIds.AlphaBlendMode)
			End Set
		End Property

#End Region

#Region "OnPaint"
		''' <summary>
		''' The element draws only outside update batches. The third argument is True exactly when
		''' the DoubleBuffer style is off, and the blend mode is passed through. The base OnPaint
		''' runs either way, so Paint handlers still fire during a batch.
		''' </summary>
		Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
			If Not Me.ControlUIElement Is Nothing AndAlso _
				Not Me.IsUpdating Then
				Me.ControlUIElement.Draw( _
						pe.Graphics, _
						pe.ClipRectangle, _
						Not Me.GetStyle(ControlStyles.DoubleBuffer), _
						Me.AlphaBlendMode)
			End If

			MyBase.OnPaint(pe)
		End Sub
#End Region

#Region "OnPaintBackground"

		''' <summary>
		''' Takes a custom path only when SupportsTransparentBackColor is on and the back color is
		''' translucent: it paints the parent behind the control, then overlays the back color.
		''' Every other case, including alpha 255, uses the base background painting.
		''' </summary>
		Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
			' Make sure this method is not reentrant.
			If Me.paintingBackground Then
				Return
			End If

			If Me.GetStyle(ControlStyles.SupportsTransparentBackColor) Then
				If Me.BackColor.A < 255 Then

					' Set before painting the parent, whose paint code could lead back here.
					Me.paintingBackground = True
					' Handle security exceptions.
					Dim perm As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
					Try
						' The assert lets the parent's paint code run without callers holding
						' window permission. A SecurityException switches to a plain fill with the
						' Control system color.
						perm.Assert()
						Me.PaintTransparentBackground(e.Graphics, e.ClipRectangle)

						' Partially transparent colors look different on the different platforms. To fix this, 
						' draw the transparent part of the back color as white.
						Dim colorBase As Color = _
						  Me.BackColor
						' An alpha of 0 leaves only the parent's pixels visible. Otherwise the
						' color is turned into a non-system color, snapped to the nearest color
						' the Graphics can show, and given the original alpha again. For example,
						' a back color with alpha 128 is filled at alpha 128 over the parent's
						' painting.
						If 0 < colorBase.A Then
							Dim nearestColor As Color = _
							  e.Graphics.GetNearestColor(Utilities.GetNonSystemColor(colorBase))

							If colorBase.A < 255 Then
								nearestColor = Color.FromArgb(CInt(colorBase.A), nearestColor)
							End If

							Dim fillBrush As Brush = Utilities.CreateSolidBrush(nearestColor)

							Try
								e.Graphics.FillRectangle(fillBrush, e.ClipRectangle)
							Finally
								If fillBrush IsNot Nothing Then
									fillBrush.Dispose()
								End If
							End Try
						End If

					Catch ex As SecurityException
						' Base class falls back to this behavior. 
						e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Control, e.ClipRectangle)
					End Try

					' The early Return skips the base background painting, which would otherwise
					' paint over the parent content drawn above.
					Me.paintingBackground = False

					Return
				End If
			End If

			MyBase.OnPaintBackground(e)
		End Sub

#End Region

#Region "PaintTransparentBackground"
		''' <summary>
		''' Draws the parent's background and foreground into this control's Graphics by shifting
		''' into the parent's coordinate space. Example: a control at Left 20, Top 10 with clip
		''' (0,0,50,30) gives the parent the rectangle (20,10,50,30) and a translation of -20,-10,
		''' so the parent's pixel (20,10) lands at this control's (0,0).
		''' </summary>
		Private Sub PaintTransparentBackground(ByVal g As Graphics, ByVal clipRectangle As Rectangle)
			' Without a parent nothing shows through; the caller still fills the back color
			' afterwards.
			If Me.Parent Is Nothing Then
				Return
			End If

			' The original transform is saved so each parent pass starts from it. Append applies
			' the shift after any transform already on the Graphics.
			Dim oldTransform As Drawing2D.Matrix = g.Transform

			Dim rect As Rectangle = clipRectangle
			rect.X += Me.Left
			rect.Y += Me.Top

			Dim e As New PaintEventArgs(g, rect)
			g.TranslateTransform(-Me.Left, -Me.Top, Drawing2D.MatrixOrder.Append)

			' The InvokePaint... methods are protected so we cannot
			' call those on the parent directly. Instead, we'll use the 
			' MyBase version to invoke it on this control but 
			' will pass the parent.
			MyBase.InvokePaintBackground(Me.Parent, e)
			' Resetting before the second translate matters: without it, the second shift would
			' stack on the first and the foreground would be offset by twice the control's
			' location.
			g.Transform = oldTransform

			g.TranslateTransform(-Me.Left, -Me.Top, Drawing2D.MatrixOrder.Append)
			' The parent's foreground is drawn too, so anything the parent paints under this
			' control shows through the translucent back color.
			MyBase.InvokePaint(Me.Parent, e)
			g.Transform = oldTransform
			' The Transform getter hands back a separate matrix, so this method owns the saved one
			' and disposes it once it has been restored.
			oldTransform.Dispose()
		End Sub

#End Region

#Region "IsPointDesignTimeActive"
		''' <summary>
		''' Lets code elsewhere in the assembly reach the Protected overridable check.
		''' </summary>
		Friend Function InternalIsPointDesignTimeActive(ByVal pt As Point) As Boolean
			Return Me.IsPointDesignTimeActive(pt)
		End Function

		''' <summary>
		''' Points that hit no element return False, and only an element with a scroll bar element
		''' among its ancestors counts. ControlUIElement must not be Nothing when this runs.
		''' </summary>
		Protected Overridable Function IsPointDesignTimeActive(ByVal pt As Point) As Boolean
			Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(pt)

			' Design time active areas must only be when the mouse point is inside of a scroll bar.
			If element IsNot Nothing AndAlso _
				element.GetAncestor(GetType(UltraWinScrollBar.ScrollBarUIElement)) IsNot Nothing Then
				Return True
			End If

			Return False
		End Function
#End Region

#Region "OnMouseMove"
		''' <summary>
		''' Lets other classes in the assembly push a mouse move through this control's Protected
		''' OnMouseMove, including any subclass override.
		''' </summary>
		Protected Friend Sub ForwardMouseMove(ByVal e As MouseEventArgs)
			Me.OnMouseMove(e)
		End Sub
#End Region

#Region "Key handling"

#Region "OnKeyDown"
		''' <summary>
		''' The base handling and KeyDown handlers run first, and the element tree only processes
		''' keys they did not mark as handled.
		''' </summary>
		Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
			MyBase.OnKeyDown(e)

			If e.Handled Then
				Return
			End If

			If Not Me.ControlUIElement Is Nothing Then
				Me.ControlUIElement.ProcessKeyDown(Me, e)
			End If
		End Sub
#End Region

#Region "OnKeyPress"

		Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
			MyBase.OnKeyPress(e)

			' A Tab character is swallowed when the element tree maps Tab, with the modifiers
			' currently held, to at least one action. The character from a mapped Tab press
			' therefore goes no further.
			If Not e.Handled AndAlso e.KeyChar = ControlChars.Tab Then

				' Always eat a tab if we are bound to the tab key
				Dim keEl As ControlUIElementBase = Me.ControlUIElement

				If keEl Is Nothing Then
					Return
				End If

				' The modifier state is read live because KeyPressEventArgs carries no modifier
				' keys.
				Dim currentSpecialKeys As SpecialKeys = KeyActionMappingsBase.GetCurrentSpecialKeyState()

				Dim actionMappings As KeyActionMappingBase() = keEl.GetKeyActionMappingsForKeyCode(Keys.Tab, currentSpecialKeys)

				If (Not actionMappings Is Nothing) AndAlso (actionMappings.Length > 0) Then
					e.Handled = True
				End If

			End If

		End Sub

#End Region

#Region "SetFocusToNextControl"
		''' <summary>
		''' Moves focus to the next control, or the previous one when forward is False. Only tab
		''' stops count, nested children are included, and the search wraps around. The form is
		''' tried first, then the container control. Returns False when neither exists or a
		''' SecurityException occurs.
		''' </summary>
		Protected Function SetFocusToNextControl(ByVal forward As Boolean) As Boolean

			Dim success As Boolean = False

			Try

				' Call the SelectNextControl method on the form of the control 
				' instead of the container control of the control.
				Dim parentForm As Form = UltraControlBase.GetParentForm(Me)

				If Nothing IsNot parentForm Then
					' This Return inside the Try hands back the form's result directly, skipping
					' the container fallback.
					Return parentForm.SelectNextControl(Me, forward, True, True, True)
				End If

				' Reached only when FindForm gave no form, for example when the control is not yet
				' placed on a form.
				Dim container As IContainerControl = Me.GetContainerControl()
				Dim anotherContainer As System.Windows.Forms.Control = TryCast(container, Control)

				If anotherContainer Is Nothing Then
					Return False
				End If

				success = anotherContainer.SelectNextControl(Me, forward, True, True, True)

			Catch ex As SecurityException

				success = False

			End Try

			Return success

		End Function
#End Region

#End Region

#Region "Draw Control"

		''' <summary>
		''' Shared by all DrawControl overloads: a nested DrawControl call made while one is running
		''' returns without drawing.
		''' </summary>
		Private isInDrawControl As Boolean = False

		''' <summary>
		''' Full opacity, with no image attributes.
		''' </summary>
		Protected Sub DrawControl(ByVal controlToDraw As Control, ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal clipRect As Rectangle)
			Me.DrawControl(controlToDraw, graphics, rect, clipRect, CType(Nothing, ImageAttributes))
		End Sub

		''' <summary>
		''' Opacity must lie in 0..1. A value of 0 draws nothing, and 1 skips the color matrix. In
		''' between, the matrix keeps red, green and blue and scales alpha, so opacity 0.5 halves
		''' each pixel's alpha, for example 255 to about 128.
		''' </summary>
		Protected Sub DrawControl(ByVal controlToDraw As Control, ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal opacity As Single)
			If opacity < 0 OrElse opacity > 1 Then
				Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentNullException_9"))
			End If

			If opacity = 0 Then
				Return
			End If

			If opacity = 1 Then
				Me.DrawControl(controlToDraw, graphics, rect, clipRect, CType(Nothing, ImageAttributes))
				Return
			End If

			Dim opacityMatrix As New ColorMatrix()
			opacityMatrix.Matrix00 = 1
			opacityMatrix.Matrix11 = 1
			opacityMatrix.Matrix22 = 1
			opacityMatrix.Matrix33 = opacity
			opacityMatrix.Matrix44 = 1

			Dim attributes As ImageAttributes = New ImageAttributes()
			attributes.SetColorMatrix(opacityMatrix)

			Me.DrawControl(controlToDraw, graphics, rect, clipRect, attributes)

			' By this point DrawImage has finished with the attributes, so they can be released.
			attributes.Dispose()
		End Sub

		''' <summary>
		''' Renders controlToDraw and its children off screen into a bitmap the size of rect, then
		''' copies the part under clipRect onto graphics with the given attributes. Both rectangles
		''' are in the target's coordinates, and the control's top-left corner is drawn at rect's
		''' corner.
		''' </summary>
		Protected Sub DrawControl(ByVal controlToDraw As Control, ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal attributes As ImageAttributes)
			If controlToDraw Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_172"))
			End If

			If graphics Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_173"))
			End If

			' A nested call returns here before any bitmap is allocated.
			If Me.isInDrawControl Then
				Return
			End If

			Me.isInDrawControl = True
			Try
				Dim tempRect As Rectangle = rect
				Dim tempClipRect As Rectangle = clipRect
				' Shifting by the control's location minus rect's corner moves both rectangles
				' into the parent's space. The helper later subtracts the location again, which
				' leaves the clip relative to the bitmap origin.
				Dim offset As New Point(controlToDraw.Location.X - rect.X, _
					controlToDraw.Location.Y - rect.Y)
				tempRect.Offset(offset)
				tempClipRect.Offset(offset)

				' Bitmap pixel (0,0) corresponds to rect's top-left corner on the target Graphics.
				Dim bufferBitmap As New Bitmap(rect.Width, rect.Height)
				Dim g As Graphics = System.Drawing.Graphics.FromImage(bufferBitmap)

				Try
					Me.DrawControlHelper(controlToDraw, g, tempRect, tempClipRect, controlToDraw.Location)

					tempClipRect.Offset(-controlToDraw.Location.X, -controlToDraw.Location.Y)
					' Only the clipped part is copied. With rect (100,50,200,100) and clipRect
					' (150,60,40,20), the source is the bitmap area (50,10,40,20) and the
					' destination is (150,60,40,20).
					graphics.DrawImage(bufferBitmap, clipRect, clipRect.Left - rect.Left, clipRect.Top - rect.Top, _
						tempClipRect.Width, tempClipRect.Height, GraphicsUnit.Pixel, attributes)
				Catch
				End Try
				' Painting errors are swallowed by the Catch above, so the buffer is still
				' released here, and the Finally clears the guard on every path.
				g.Dispose()
				bufferBitmap.Dispose()

			Finally
				Me.isInDrawControl = False
			End Try
		End Sub

		''' <summary>
		''' A recursive painter. It paints a control's background and then its foreground, and then
		''' each child with the Graphics translated to the child's location. The offset accumulates
		''' each control's position, so the clip test can be made in that control's own coordinates;
		''' a subtree whose client area misses the clip is skipped.
		''' </summary>
		Private Sub DrawControlHelper(ByVal controlToDraw As Control, ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal offset As Point)
			Dim tempClipRect As Rectangle = clipRect
			tempClipRect.Offset(-offset.X, -offset.Y)

			If Not tempClipRect.IntersectsWith(controlToDraw.ClientRectangle) Then
				Return
			End If

			Dim e As New PaintEventArgs(graphics, controlToDraw.ClientRectangle)

			' A control's paint methods are Protected, so the base class helpers are used to raise
			' them on another control.
			Me.InvokePaintBackground(controlToDraw, e)
			Me.InvokePaint(controlToDraw, e)

			' Children are walked from the last index to the first. The child at index 0, which is
			' front-most in z-order, is therefore painted last and ends up on top.
			For i As Integer = controlToDraw.Controls.Count - 1 To 0 Step -1
				Dim childControl As Control = controlToDraw.Controls(i)
				Dim childOffset As Point = offset

				' The child's offset is its parent's offset plus the child's location, so the clip
				' stays correct at any nesting depth.
				childOffset.Offset(childControl.Location.X, childControl.Location.Y)

				graphics.TranslateTransform(childControl.Location.X, childControl.Location.Y)

				Try
					Me.DrawControlHelper(childControl, graphics, rect, clipRect, childOffset)
				Finally
					' Undone in a Finally so that a failing child still leaves the transform
					' correct for its siblings.
					graphics.TranslateTransform(-childControl.Location.X, -childControl.Location.Y)
				End Try
			Next i

		End Sub

#End Region

#Region "Base Overrides"

		''' <summary>
		''' Nothing changes unless SupportsTransparentBackColor is on. Alpha below 255 clears Opaque
		''' and turns on the double-buffer style. A return to full alpha restores Opaque, but only
		''' if it had been cleared.
		''' </summary>
		Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
			If Me.GetStyle(ControlStyles.SupportsTransparentBackColor) Then
				' If the control wants to support transparent backcolor, the control
				' must not be opaque while it has a partially transparent backcolor.
				If Me.BackColor.A < 255 Then
					Me.InitializeBackColorStyles(True)
				ElseIf Not Me.GetStyle(ControlStyles.Opaque) Then
					Me.InitializeBackColorStyles(False)
				End If
			End If

			MyBase.OnBackColorChanged(e)
		End Sub

		''' <summary>
		''' The two styles are always set as opposites: transparent means not Opaque and double
		''' buffered, and opaque means the reverse.
		''' </summary>
		Private Sub InitializeBackColorStyles(ByVal transparent As Boolean)

			If transparent Then
				' If we want to redraw the entire background every time, we should
				' clear the Opaque style and instead set the DoubleBuffer style
				Me.SetStyle(ControlStyles.Opaque, False)
				Me.SetStyle(InternalDoubleBufferControlStyle, True)
			Else
				Me.SetStyle(ControlStyles.Opaque, True)
				Me.SetStyle(InternalDoubleBufferControlStyle, False)
			End If

			' UpdateStyles pushes the new styles to an existing native window; before the handle
			' exists, the styles simply apply when it is created.
			If Me.IsHandleCreated Then
				Me.UpdateStyles()
			End If
		End Sub

#End Region

#Region "GetParentForm"

		''' <summary>
		''' Asserts window permission so that FindForm can run without callers holding it. Nothing
		''' input, a control with no form, or any exception all yield Nothing.
		''' </summary>
		Friend Shared Function GetParentForm(ByVal control As System.Windows.Forms.Control) As System.Windows.Forms.Form

			If control Is Nothing Then
				Return Nothing
			End If

			Dim parentForm As System.Windows.Forms.Form

			Try
				Dim permission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
				permission.Assert()

				parentForm = control.FindForm()
			Catch
				parentForm = Nothing
			End Try

			Return parentForm
		End Function

#End Region

#Region "PlaySound"
		''' <summary>
		''' The overloads without flags always pass SoundFlags.Asynchronous.
		''' </summary>
		Public Shared Sub PlaySound(ByVal soundFile As String)
			UltraControlBase.PlaySound(soundFile, SoundFlags.Asynchronous)
		End Sub

		Public Shared Sub PlaySound(ByVal soundFile As String, ByVal flags As SoundFlags)
			' Everything sits inside a Try with an empty Catch, so any failure, including a denied
			' assert, is ignored and callers get no indication that nothing played.
			Try
				'Make sure we have permission to call unmanaged code.
				Dim permission As System.Security.Permissions.SecurityPermission = New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
				permission.Assert()

				' This overload ORs in &H20000 and clears &H40004 and &H10000; the event overload
				' does the mirror image with &H10000 and &H20000. Whatever flags the caller
				' passes, the two overloads therefore always differ in those two bits.
				flags = flags Or CType(&H20000, SoundFlags)
				flags = flags And Not CType(&H40004, SoundFlags)
				flags = flags And Not CType(&H10000, SoundFlags)

				'Create the string used to add the sound.
				Dim sound As New StringBuilder(soundFile)

				'Attempt to play the sound.
				NativeWindowMethods.PlaySoundW(sound, IntPtr.Zero, CInt(flags))
			Catch
			End Try
		End Sub

		Public Shared Sub PlaySound(ByVal soundEvent As SoundEvents)
			UltraControlBase.PlaySound(soundEvent, SoundFlags.Asynchronous)
		End Sub

		Public Shared Sub PlaySound(ByVal soundEvent As SoundEvents, ByVal flags As SoundFlags)
			' Same silent error handling as the file overload.
			Try
				'Check for the proper permissions.
				Dim permission As System.Security.Permissions.SecurityPermission = New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
				permission.Assert()

				' The mirror image of the file overload's bit handling.
				flags = flags Or CType(&H10000, SoundFlags)
				flags = flags And Not CType(&H40004, SoundFlags)
				flags = flags And Not CType(&H20000, SoundFlags)

				'Get the proper sound name.
				Dim sound As New StringBuilder
				' Each SoundEvents value maps to a named system sound alias passed to PlaySoundW.
				Select Case soundEvent
					Case SoundEvents.Asterisk
						sound.Append("SystemAsterisk")
					Case SoundEvents.Exclamation
						sound.Append("SystemExclamation")
					Case SoundEvents.Exit
						sound.Append("SystemExit")
					Case SoundEvents.Hand
						sound.Append("SystemHand")
					Case SoundEvents.Question
						sound.Append("SystemQuestion")
					Case SoundEvents.Start
						sound.Append("SystemStart")
				End Select

				'Play the sound.
				NativeWindowMethods.PlaySoundW(sound, IntPtr.Zero, CInt(flags))
			Catch
			End Try
		End Sub
#End Region

#Region "Deferred change notifications"

		' Added support to "defer" the property change notifications
		' since we may set a property from within the ITypeDescriptorContext
		' property setter which could cause a reentrant call to setup new 
		' value lists in the drop down editors.
		'
		Protected Friend Property DesignerChangeNotificationsDisabled() As Boolean
			Get
				Return Me._designerChangeNotificationsDisabled
			End Get
			Set(ByVal value As Boolean)
				' Only a real change matters. Going from False to True just starts suppression.
				' Going from True to False with a suppressed change pending clears the pending
				' flag and replays one notification, so several suppressed changes produce a
				' single designer notification.
				If Me._designerChangeNotificationsDisabled <> value Then
					Me._designerChangeNotificationsDisabled = value

					' Deferred change notification. We will notify the design
					' environment again after clearing the flag which will mark the form dirty.
					'
					If Me.designerChangeNotificationSuppressed AndAlso _
						Me._designerChangeNotificationsDisabled = False Then
						Me.designerChangeNotificationSuppressed = False

						Me.NotifyDesignEnvironmentOfChange()
					End If
				End If
			End Set
		End Property

		Private _designerChangeNotificationsDisabled As Boolean = False

		Private designerChangeNotificationSuppressed As Boolean = False

#End Region ' Deferred changed notifications

#Region "Events Collection"

		''' <summary>
		''' Created on first access through Events, so a control with no handlers never allocates a
		''' dictionary.
		''' </summary>
		Private _events As Infragistics.Shared.EventHandlerDictionary = Nothing

		''' <summary>
		''' A collection of events.
		''' </summary>
		Protected Shadows ReadOnly Property Events() As Infragistics.Shared.EventHandlerDictionary
			Get
				' This property shadows Control.Events, so every handler registered by this class
				' lives here; code reading MyBase.Events will not see them.
				If Me._events Is Nothing Then
					Me._events = New Infragistics.Shared.EventHandlerDictionary(8)
				End If
				Return Me._events
			End Get
		End Property

#End Region ' Events Collection

#Region "Theme Changed Support"

		''' <summary>
		''' Raised through the shared theme event at any point in the control's life;
		''' VerifyDoubleBufferState ignores controls that are not yet created or are being disposed.
		''' </summary>
		Private Sub OnThemeChanged(ByVal sender As Object, ByVal e As EventArgs)

			Me.VerifyDoubleBufferState()     ' this is dependent on the app manifest settings

			' If the panel was previously invalidated, its last PaintEventSize will be wrong
			' for the current level of XP theming support.  Therefore, dirty it.
			If Me.ControlUIElement IsNot Nothing Then
				Me.ControlUIElement.DirtyChildElements(Me.IsHandleCreated)
			End If
		End Sub

		''' <summary>
		''' The theme setting is read through the root element's UltraControl, so a Nothing element
		''' is treated as no theme support. The back color counts as transparent only when the
		''' transparency style is also on.
		''' </summary>
		Private ReadOnly Property UseDoubleBuffer() As Boolean
			Get
				Dim ctrlUIElement As ControlUIElementBase = DirectCast(Me, IUltraControlElement).MainUIElement
				Dim supportsThemes As Boolean = ctrlUIElement IsNot Nothing AndAlso ctrlUIElement.UltraControl.SupportThemes

				Return UltraControlBase.ShouldUseDoubleBuffer(supportsThemes, Me.AlphaBlendMode, _
					Me.BackColor.A < 255 AndAlso Me.GetStyle(ControlStyles.SupportsTransparentBackColor))
			End Get
		End Property

		''' <summary>
		''' A translucent back color always gives True. Otherwise, when themed drawing or Standard
		''' blending applies, the result depends on an assert and demand of unmanaged-code
		''' permission: False when they succeed, True on SecurityException. Every remaining case,
		''' such as themes off with Optimized blending, gives True.
		''' </summary>
		Friend Shared Function ShouldUseDoubleBuffer(ByVal supportThemes As Boolean, ByVal alphaBlendMode As AlphaBlendMode, ByVal hasTransparentBackColor As Boolean) As Boolean

			If hasTransparentBackColor Then
				Return True
			End If

			Dim useThemedBuffer As Boolean = supportThemes AndAlso _
						XPThemes.ThemesSupported AndAlso _
						XPThemes.IsThemeActive AndAlso XPThemes.AppControlsThemeThemed
			Dim useDoubleBufferAlpha As Boolean = alphaBlendMode = Infragistics.Win.AlphaBlendMode.Standard

			If useThemedBuffer OrElse useDoubleBufferAlpha Then
				Try
					Dim ctrlPermission As SecurityPermission = New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
					ctrlPermission.Assert()
					ctrlPermission.Demand()
					Return False
				Catch ex As SecurityException

					Return True
				End Try
			End If
			Return True
		End Function

		''' <summary>
		''' Skips controls that are disposed, disposing or not yet created, and otherwise sets the
		''' double-buffer style only when it differs from UseDoubleBuffer.
		''' </summary>
		Private Sub VerifyDoubleBufferState()

			If Me.IsDisposed OrElse _
			   Me.Disposing OrElse _
			   Not Me.Created Then
				Return
			End If

			Dim shouldDoubleBuffer As Boolean = Me.UseDoubleBuffer

			Dim currentDoubleBufferStyle As Boolean = _
				Me.GetStyle(InternalDoubleBufferControlStyle)

			If shouldDoubleBuffer = currentDoubleBufferStyle Then
				Return
			End If

			Me.SetStyle(InternalDoubleBufferControlStyle, shouldDoubleBuffer)
		End Sub

		''' <summary>
		''' Runs after base creation, so Created is set and the double-buffer check is not skipped.
		''' </summary>
		Protected Overrides Sub OnCreateControl()
			MyBase.OnCreateControl()

			Me.VerifyDoubleBufferState()
		End Sub

#End Region ' Theme Changed Support

#Region "Dispose"

		' Override dispose calling the base and clearing the databindings collection.
		'
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' Only on explicit disposal: unhooks the shared theme event, which otherwise keeps
			' this instance reachable, and clears data bindings.
			If disposing Then
				RemoveHandler XPThemes.ThemeChanged, AddressOf OnThemeChanged

				Dim dbc As ControlBindingsCollection = Me.DataBindings

				If dbc IsNot Nothing Then
					dbc.Clear()
				End If
			End If

			MyBase.Dispose(disposing)
		End Sub

#End Region ' Dispose

#Region "OnHandleCreated"

		Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
			' Subclasses that opt in through SupportsEditorWithMask run the masked editor's text
			' manager check before HandleCreated handlers are raised.
			If Me.SupportsEditorWithMask Then
				EditorWithMask.AccessibleTextManager.VerifyNativeWindowWasCreated(Me)
			End If

			MyBase.OnHandleCreated(e)
		End Sub

		Protected Overridable ReadOnly Property SupportsEditorWithMask() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region ' OnHandleCreated

#Region "Refresh"

		''' <summary>
		''' Dropped entirely while IgnoreRefresh is True; the update batch state plays no part here.
		''' </summary>
		Public Overrides Sub Refresh()
			If Not Me.IgnoreRefresh Then
				MyBase.Refresh()
			End If
		End Sub

		Friend Property IgnoreRefresh() As Boolean
			Get
				Return Me._ignoreRefresh
			End Get
			Set(ByVal value As Boolean)
				Me._ignoreRefresh = value
			End Set
		End Property

#End Region ' Refresh

#Region "EventListKeys"

		''' <summary>
		''' Unique key objects for the Events dictionary, distinguished only by reference identity.
		''' </summary>
		Private Shared ReadOnly EVENT_MOUSEENTERELEMENT As New Object
		Private Shared ReadOnly EVENT_MOUSELEAVEELEMENT As New Object
		Private Shared ReadOnly EVENT_PROPERTYCHANGED As New Object

#End Region ' EventListKeys

#Region "Events"

		''' <summary>
		''' Occurs when the mouse enters an embedded element.
		''' </summary>
		<LocalizedCategory("LC_Mouse"), _
		 LocalizedDescription("LD_UltraControlBase_E_MouseEnterElement")> _
		Public Custom Event MouseEnterElement As UIElementEventHandler
			AddHandler(ByVal value As UIElementEventHandler)
				' Handlers live in the shadowed Events dictionary under the same keys that
				' OnMouseEnterElement and OnPropertyChanged look up.
				Me.Events.AddHandler(EVENT_MOUSEENTERELEMENT, value)
			End AddHandler
			RemoveHandler(ByVal value As UIElementEventHandler)
				Me.Events.RemoveHandler(EVENT_MOUSEENTERELEMENT, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As UIElementEventArgs)
				' Same lookup as OnMouseEnterElement, but passes the given sender instead of Me.
				Dim elemEventHandler As UIElementEventHandler = CType(Me.Events(EVENT_MOUSEENTERELEMENT), UIElementEventHandler)
				If Not elemEventHandler Is Nothing Then
					elemEventHandler(sender, e)
				End If
			End RaiseEvent
		End Event

		''' <summary>
		''' Occurs when the mouse leaves an embedded element.
		''' </summary>
		<LocalizedCategory("LC_Mouse"), _
		 LocalizedDescription("LD_UltraControlBase_E_MouseLeaveElement")> _
		Public Custom Event MouseLeaveElement As UIElementEventHandler
			AddHandler(ByVal value As UIElementEventHandler)
				' Same storage scheme as MouseEnterElement, under the leave key.
				Me.Events.AddHandler(EVENT_MOUSELEAVEELEMENT, value)
			End AddHandler
			RemoveHandler(ByVal value As UIElementEventHandler)
				Me.Events.RemoveHandler(EVENT_MOUSELEAVEELEMENT, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As UIElementEventArgs)
				Dim elemEventHandler As UIElementEventHandler = CType(Me.Events(EVENT_MOUSELEAVEELEMENT), UIElementEventHandler)
				If Not elemEventHandler Is Nothing Then
					elemEventHandler(sender, e)
				End If
			End RaiseEvent
		End Event

#End Region ' Events

#Region "PropertyChanged Event"

		<LocalizedDescription("LD_UltraControlBase_E_PropertyChanged"), LocalizedCategory("LC_Property Changed")> _
		Public Custom Event PropertyChanged As PropertyChangedEventHandler
			AddHandler(ByVal value As PropertyChangedEventHandler)
				' Stored under the key that OnPropertyChanged reads when NotifyPropChange fires.
				Me.Events.AddHandler(EVENT_PROPERTYCHANGED, value)
			End AddHandler
			RemoveHandler(ByVal value As PropertyChangedEventHandler)
				Me.Events.RemoveHandler(EVENT_PROPERTYCHANGED, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
				Dim propChangedHandler As PropertyChangedEventHandler = CType(Me.Events(EVENT_PROPERTYCHANGED), PropertyChangedEventHandler)
				If Not propChangedHandler Is Nothing Then
					propChangedHandler(sender, e)
				End If
			End RaiseEvent
		End Event

#End Region ' PropertyChanged Event

#Region " Method Parent"

		' Class to allow us to override GetChild in order to provide
		' access to child elements via MSAA
		Public Class UltraControlAccessibleObject
			Inherits Control.ControlAccessibleObject

			''' <summary>
			''' The control passed in becomes Owner, and every child lookup below reads
			''' Owner.Controls.
			''' </summary>
			Public Sub New(ByVal control As Control)
				MyBase.New(control)
			End Sub

#Region "Implementation"

			''' <summary>
			''' Reports the Parent of the child's own accessibility object rather than that object
			''' itself.
			''' </summary>
			Private Function GetChildControlAccessibleObject(ByVal child As Control) As AccessibleObject
				Return child.AccessibilityObject.Parent
			End Function

#End Region

#Region "Overrides"

#Region "GetFocus"

			''' <summary>
			''' Asks the first child that contains focus for its focused accessible object; returns
			''' Nothing when no child contains focus.
			''' </summary>
			Protected Function GetFocusedChildControl() As AccessibleObject
				For Each childControl As Control In Me.Owner.Controls
					If childControl.ContainsFocus Then
						Return childControl.AccessibilityObject.GetFocused()
					End If
				Next

				Return Nothing
			End Function

#End Region ' GetFocus

#Region "GetChild"

			''' <summary>
			''' The index counts only visible children, in Controls order. With children A
			''' (visible), B (hidden) and C (visible), index 1 returns C's object. An index past the
			''' last visible child, or a negative one, returns Nothing.
			''' </summary>
			Protected Function GetChildControlAccessibleObject(ByVal index As Integer) As AccessibleObject
				For Each childControl As Control In Me.Owner.Controls
					If childControl.Visible Then
						If index = 0 Then
							Return GetChildControlAccessibleObject(childControl)
						End If
						index -= 1
					End If
				Next

				Return Nothing
			End Function

			''' <summary>
			''' x and y are screen coordinates, converted into the owner's client space; a hidden
			''' child, or no child at that point, gives Nothing.
			''' </summary>
			Protected Function GetChildControlAccessibleObject(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
				' Don't try to access properties on a control that has been disposed
				' or is disposing. 
				'
				If Me.Owner.IsDisposed OrElse Me.Owner.Disposing Then
					Return Nothing
				End If
				Dim clientPoint As Point = _
				  Me.Owner.PointToClient(New Point(x, y))

				Dim childAtPoint As Control = _
				  Me.Owner.GetChildAtPoint(clientPoint)

				If childAtPoint IsNot Nothing AndAlso _
				   childAtPoint.Visible Then
					Return GetChildControlAccessibleObject(childAtPoint)
				End If

				Return Nothing
			End Function

			''' <summary>
			''' Uses the same visible-child indexing that GetChildCount counts.
			''' </summary>
			Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
				Return GetChildControlAccessibleObject(index)
			End Function
#End Region ' GetChild

#Region "GetChildCount"

			''' <summary>
			''' Zero when the owner itself is hidden, even if its children are visible; otherwise,
			''' only visible children are counted.
			''' </summary>
			Public Overrides Function GetChildCount() As Integer
				Dim count As Integer = 0

				If Me.Owner.Visible Then
					For Each childControl As Control In Me.Owner.Controls
						If childControl.Visible Then
							count += 1
						End If
					Next
				End If
				Return count
			End Function

#End Region ' GetChildCount

#Region "GetFocused"

			Public Overrides Function GetFocused() As AccessibleObject
				' The base answer is used first, then a focused child control. After that, the
				' owner itself is returned only when it holds focus.
				Dim ao As AccessibleObject = MyBase.GetFocused()
				If ao IsNot Nothing Then
					Return ao
				End If

				ao = GetFocusedChildControl()
				If ao IsNot Nothing Then
					Return ao
				End If

				If Me.Owner.Focused Then
					Return Me
				End If

				Return Nothing
			End Function

#End Region ' GetFocused

#Region "HitTest"

			''' <summary>
			''' A visible child control under the point takes priority, and otherwise the base hit
			''' test answers.
			''' </summary>
			Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
				Dim ao As AccessibleObject = Me.GetChildControlAccessibleObject(x, y)
				If ao IsNot Nothing Then
					Return ao
				End If

				Return MyBase.HitTest(x, y)
			End Function

#End Region ' HitTest
#End Region ' Overrides

		End Class

#End Region ' Method Parent

	End Class

End Namespace
