' Holds the dock manager's public configuration properties: border and button styles, image sizes,
' caption button visibility, drag-window look, appearances, and the pane, group and dock-area
' objects. Most setters follow one pattern. They return early when the value is unchanged,
' validate enums or ranges and throw on bad input, store the field, dirty or invalidate the UI
' that depends on it, and finally raise NotifyPropChange with the matching PropertyIds entry. The
' read-only ...Resolved properties turn a Default setting into a concrete value taken from
' WindowStyle, CaptionStyleResolved, design mode or another property, and pass styles through a
' FlatMode adjustment. Sub-objects are created on first access and hooked to the sub-object change
' handler so their later edits reach the manager. The ShouldSerialize and Reset pairs drive
' designer code generation and property-grid resets.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design

Imports Infragistics.Win
Imports Infragistics.Win.UIElementBorderStyle
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinDock
Imports System.Security.Permissions

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

#Region "UltraDockManager Class"

	Partial Public Class UltraDockManager
		Inherits UltraComponentControlManagerBase

#Region "Public Properties"

#Region "BorderStyleUnpinnedTabAreaResolved"

		''' <summary>
		''' Returns the UIElementBorderStyle used for UnpinnedTabAreas.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public ReadOnly Property BorderStyleUnpinnedTabAreaResolved() As UIElementBorderStyle
			Get
				' Default is mapped to None before any adjustment, so unpinned tab areas draw no
				' border unless a style is chosen explicitly.
				Dim borderStyle As UIElementBorderStyle = Me.borderStyleUnpinnedTabArea
				If borderStyle = UIElementBorderStyle.Default Then
					borderStyle = UIElementBorderStyle.None
				End If

				' The chosen style passes through DrawUtility.AdjustBorderStyle with the current
				' FlatMode, so drawing code should read this resolved value rather than the raw
				' field.
				Return Infragistics.Win.DrawUtility.AdjustBorderStyle(borderStyle, Me.FlatMode)
			End Get
		End Property

#End Region ' BorderStyleUnpinnedTabAreaResolved

#Region "BorderStyleSplitterBars"

		''' <summary>
		'''  Gets/Sets SplitterBar BorderStyle
		''' </summary>
		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_UltraDockManager_P_BorderStyleSplitterBars"), _
		 DefaultValue(UIElementBorderStyle.Default)> _
		Public Property BorderStyleSplitterBars() As UIElementBorderStyle
			Get
				Return Me._borderStyleSplitterBars
			End Get
			Set(ByVal Value As UIElementBorderStyle)
				' Assigning the current value skips validation, dirtying and notification
				' entirely.
				If Me._borderStyleSplitterBars <> Value Then

					' Enum.IsDefined rejects integers cast to the enum that match no declared
					' member; the exception carries the raw integer and the enum type.
					If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
						Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(UIElementBorderStyle))
					End If

					Me._borderStyleSplitterBars = Value
					' Child elements are dirtied before the notification is raised, so the
					' splitter bars pick up the new border on their next layout or paint.
					Me.DirtyChildElements()
					Me.NotifyPropChange(PropertyIds.BorderStyleSplitterBars)
				End If
			End Set
		End Property

#End Region

#Region "BorderStyleSplitterBarsResolved"

		''' <summary>
		''' Returns the UIElementBorderStyle used for SplitterBars.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
		Public ReadOnly Property BorderStyleSplitterBarsResolved() As UIElementBorderStyle
			Get
				Dim borderStyle As UIElementBorderStyle = Me._borderStyleSplitterBars
				' Default is resolved per WindowStyle. Office2003 gives Solid, and
				' VisualStudio2005 and VC6 both give RaisedSoft; every other window style falls
				' through to the design-mode check below.
				If borderStyle = UIElementBorderStyle.Default Then
					If Me.WindowStyle = WindowStyle.Office2003 Then
						borderStyle = UIElementBorderStyle.Solid
					ElseIf Me.WindowStyle = WindowStyle.VisualStudio2005 Then
						borderStyle = UIElementBorderStyle.RaisedSoft
					ElseIf Me.WindowStyle = WindowStyle.VC6 Then
						borderStyle = UIElementBorderStyle.RaisedSoft
					Else

						' This case is reached only for the unlisted window styles. For example, a
						' Default border under such a style draws dotted splitters in the designer
						' and no splitter border at run time.
						If Me.IsDesignMode Then
							borderStyle = UIElementBorderStyle.Dotted
						Else
							borderStyle = UIElementBorderStyle.None
						End If
					End If
				End If

				' The style chosen above, whether explicit or derived, is adjusted for FlatMode
				' before it is returned.
				Return Infragistics.Win.DrawUtility.AdjustBorderStyle(borderStyle, Me.FlatMode)
			End Get
		End Property

#End Region ' BorderStyleSplitterBarsResolved

#Region "ControlPanes"

		''' <summary>
		''' Returns the collection of dockable control panes.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ControlPanes"), _
		 LocalizedCategory("LC_Collection"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property ControlPanes() As DockableControlPanesCollection
			Get
				' The collection is created on first access. InitControl binds it to this manager
				' only if the manager is already initialized; before that, the collection is
				' created unbound.
				If (Me._controlPanes Is Nothing) Then
					Me._controlPanes = New DockableControlPanesCollection

					If Me.IsInitialized Then
						Me._controlPanes.InitControl(Me)
					End If

					' The handler is attached once, when the collection is created, so property
					' changes inside the collection reach the manager's sub-object change
					' handling.
					AddHandler Me._controlPanes.SubObjectPropChanged, Me._subObjectPropChangeHandler
				End If

				Return Me._controlPanes
			End Get
		End Property

		Protected Function ShouldSerializeControlPanes() As Boolean
			' Checks the field rather than the property, so asking whether to serialize never
			' creates the collection. A never-created or empty collection emits no designer code.
			Return Not Me._controlPanes Is Nothing AndAlso Me._controlPanes.Count > 0
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetControlPanes()
			' Resetting clears an existing collection but never creates one.
			If Not Me._controlPanes Is Nothing Then
				Me._controlPanes.Clear()
			End If
		End Sub

#End Region

#Region "DefaultPaneSettings"

		''' <summary>
		''' Accesses the pane settings.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_DefaultPaneSettings"), _
		 LocalizedCategory("LC_Appearance"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property DefaultPaneSettings() As PaneSettings
			Get
				' Unlike the collections, the settings object is bound with InitControl
				' immediately, whether or not the manager has been initialized.
				If (Me._defaultPaneSettings Is Nothing) Then
					Me._defaultPaneSettings = New PaneSettings
					Me._defaultPaneSettings.InitControl(Me)

					AddHandler Me._defaultPaneSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._defaultPaneSettings
			End Get
		End Property

		<Browsable(False), _
		 EditorBrowsable(EditorBrowsableState.Advanced), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasDefaultPaneSettings() As Boolean
			Get
				' Lets callers test whether the settings exist without the getter's side effect of
				' creating them.
				Return (Not Me._defaultPaneSettings Is Nothing)
			End Get
		End Property

		Protected Function ShouldSerializeDefaultPaneSettings() As Boolean
			' Goes through the DefaultPaneSettings property, so this check creates the settings
			' object if it does not yet exist. ForceSerialization then reads the field that the
			' getter has just filled.
			Return DefaultPaneSettings.ShouldSerialize() OrElse Me._defaultPaneSettings.ForceSerialization
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetDefaultPaneSettings()
			' When the settings were never created there is nothing to reset, and this check
			' avoids creating them only to reset them.
			If Me.HasDefaultPaneSettings = False Then
				Exit Sub
			End If

			Me._defaultPaneSettings.Reset()
		End Sub

#End Region

#Region "DefaultGroupSettings"

		''' <summary>
		''' DefaultGroupSettings
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_DefaultGroupSettings"), _
		 LocalizedCategory("LC_Appearance"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property DefaultGroupSettings() As GroupSettings
			Get
				' Uses the same create, bind and hook sequence as DefaultPaneSettings, binding
				' with InitControl right away.
				If (Me._defaultGroupSettings Is Nothing) Then
					Me._defaultGroupSettings = New GroupSettings
					Me._defaultGroupSettings.InitControl(Me)

					AddHandler Me._defaultGroupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._defaultGroupSettings
			End Get
		End Property

		<Browsable(False), _
		 EditorBrowsable(EditorBrowsableState.Advanced), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasDefaultGroupSettings() As Boolean
			Get
				' Reads the field directly, so the getter is not triggered and no settings object
				' is created.
				Return (Not Me._defaultGroupSettings Is Nothing)
			End Get
		End Property

		Protected Function ShouldSerializeDefaultGroupSettings() As Boolean
			' As with the pane settings, the check goes through the property, which creates the
			' group settings if they are missing.
			Return DefaultGroupSettings.ShouldSerialize() OrElse Me._defaultGroupSettings.ForceSerialization
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetDefaultGroupSettings()
			' Returns early when no group settings exist, so a reset never allocates them.
			If Me.HasDefaultGroupSettings = False Then
				Exit Sub
			End If

			Me._defaultGroupSettings.Reset()
		End Sub

#End Region

#Region "DragWindowStyle"

		''' <summary>
		''' Gets/Sets the drawtype of the drag window
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_DragWindowStyle"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(DragWindowStyle.Outline)> _
		Public Property DragWindowStyle() As DragWindowStyle
			Get
				Return Me._dragWindowStyle
			End Get
			Set(ByVal value As DragWindowStyle)
				' An unchanged value returns before validation, so only real changes are checked
				' and notified.
				If Me._dragWindowStyle <> value Then

					If Not System.Enum.IsDefined(GetType(DragWindowStyle), value) Then
						Throw New InvalidEnumArgumentException("value", CInt(value), GetType(DragWindowStyle))
					End If

					Me._dragWindowStyle = value
					' Only a notification is raised; no element is dirtied or invalidated here.
					Me.NotifyPropChange(PropertyIds.DragWindowStyle)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property DragWindowStyleResolved() As DragWindowStyle
			Get
				' When areLayeredWindowsSupported is false, Outline is returned whatever the
				' stored style is. The field itself is left as set, so the stored and resolved
				' values can differ.
				If Not Me.areLayeredWindowsSupported Then
					Return Infragistics.Win.UltraWinDock.DragWindowStyle.Outline
				End If

				Return Me._dragWindowStyle
			End Get
		End Property

#End Region

#Region "ImageList"

		''' <summary>
		''' Gets/Sets ImageList for use with PaneTabs.
		''' </summary>
		''' <remarks>This is also used for captions and in menus.</remarks>
		<LocalizedDescription("LD_UltraDockManager_P_ImageList"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(CType(Nothing, String))> _
		Public Property ImageList() As ImageList
			Get
				Return Me._imageList
			End Get
			Set(ByVal Value As ImageList)
				' Compares by reference. Assigning the same ImageList instance does nothing, while
				' any different instance, including Nothing, runs the refresh below.
				If Me._imageList Is Value Then
					Return
				End If

				Me._imageList = Value

				' Child elements are dirtied in every case, including during initialization.
				Me.DirtyChildElements()

				' Tab managers are dirtied only outside initialization, with the change type that
				' Utilities.GetTabChangeType maps from PropertyIds.ImageList. The notification
				' below still fires while initializing.
				If Me.IsInitializing = False Then
					Me.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.ImageList))
				End If

				Me.NotifyPropChange(PropertyIds.ImageList)
			End Set
		End Property

#End Region

#Region "ImageSizeCaption"

		''' <summary>
		''' Gets/Sets the size of the caption area image
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ImageSizeCaption"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Property ImageSizeCaption() As Size
			Get
				Return Me._imageSizeCaption
			End Get
			Set(ByVal Value As Size)
				' Size compares width and height, so an equal size returns without validation or
				' invalidation.
				If Me._imageSizeCaption = Value Then
					Return
				End If

				' Each dimension is checked separately against MinimumImageSize. If the minimum
				' were 8x8, a 16x4 size would fail on its height alone. The exception message is
				' formatted with the minimum's text.
				If Value.Width < Me.MinimumImageSize.Width _
					OrElse Value.Height < Me.MinimumImageSize.Height Then
					Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_42"), _
						Me.MinimumImageSize.ToString()))
				End If

				Me._imageSizeCaption = Value

				' Caption images appear in the auto-hide control and the pane controls, so both
				' are invalidated. Unlike ImageSizeTab, this happens even while initializing.
				Me.InvalidateAutoHideControl(True, True)
				Me.InvalidatePaneControls(True, False, True)

				Me.DirtyChildElements()

				Me.NotifyPropChange(PropertyIds.ImageSizeCaption)
			End Set
		End Property

		Protected Function ShouldSerializeImageSizeCaption() As Boolean
			' The size is serialized only when it differs from DefaultImageSize, which is also the
			' value Reset writes back.
			Return Me._imageSizeCaption <> Me.DefaultImageSize
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetImageSizeCaption()
			' Resets through the property setter, so the minimum-size check, invalidation and
			' notification all run.
			Me.ImageSizeCaption = Me.DefaultImageSize
		End Sub

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property ImageSizeCaptionResolved() As Size
			Get
				' DefaultImageSize acts as an "unchanged" marker. While the field still holds it,
				' the caption-specific DefaultImageSizeCaption is returned; any other value is
				' returned as set.
				If Me._imageSizeCaption = Me.DefaultImageSize Then
					Return Me.DefaultImageSizeCaption
				End If
				Return Me._imageSizeCaption
			End Get
		End Property

#End Region

#Region "ImageSizeTab"

		''' <summary>
		''' Gets/Sets the size of main area's pane tab images.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ImageSizeTab"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Property ImageSizeTab() As Size
			Get
				Return Me._imageSizeTab
			End Get
			Set(ByVal Value As Size)
				' An equal size returns early, before the minimum-size check.
				If Me._imageSizeTab = Value Then
					Return
				End If

				' The same per-dimension minimum check as the caption size, with its own exception
				' message key.
				If Value.Width < Me.MinimumImageSize.Width _
					OrElse Value.Height < Me.MinimumImageSize.Height Then
					Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_43"), _
						Me.MinimumImageSize.ToString()))
				End If

				Me._imageSizeTab = Value

				' While initializing, only child elements are dirtied and the change is notified.
				' The unpinned-area and pane-control invalidation and the tab-manager dirtying are
				' skipped.
				If Me.IsInitializing = False Then
					Me.InvalidateUnpinnedTabAreas(True, True)
					Me.InvalidatePaneControls(True, False, True)

					Me.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.ImageSizeTab))
				End If

				Me.DirtyChildElements()
				Me.NotifyPropChange(PropertyIds.ImageSizeTab)
			End Set
		End Property

		Protected Function ShouldSerializeImageSizeTab() As Boolean
			Return Me._imageSizeTab <> Me.DefaultImageSize
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetImageSizeTab()
			' Goes through the setter, so the usual checks, invalidation and notification apply.
			Me.ImageSizeTab = Me.DefaultImageSize
		End Sub

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property ImageSizeTabResolved() As Size
			Get
				' Uses the same marker logic as the caption size, but the substitute here is
				' DefaultResolvedImageSize.
				If Me._imageSizeTab = Me.DefaultImageSize Then
					Return Me.DefaultResolvedImageSize
				End If
				Return Me._imageSizeTab
			End Get
		End Property

#End Region

#Region "DockAreas"

		''' <summary>
		''' Returns the collection of dock areas.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_DockAreas"), _
		 LocalizedCategory("LC_Collection"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property DockAreas() As DockAreasCollection
			Get
				' Created and bound like ControlPanes: InitControl is called only if the manager
				' is already initialized.
				If (Me._dockAreas Is Nothing) Then
					Me._dockAreas = New DockAreasCollection

					If Me.IsInitialized Then
						Me._dockAreas.InitControl(Me)
					End If

					' The change handler is attached once, at creation, so edits to the dock areas
					' propagate to the manager.
					AddHandler Me._dockAreas.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._dockAreas
			End Get
		End Property

		Protected Function ShouldSerializeDockAreas() As Boolean
			' Reads the field, so the serialization check never creates the collection; a missing
			' or empty collection is not serialized.
			Return Not Me._dockAreas Is Nothing AndAlso Me._dockAreas.Count > 0
		End Function

#End Region

#Region "ScaleImages"

		''' <summary>
		''' Gets/Sets how to scale images
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ScaleImages"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(ScaleImage.OnlyWhenNeeded)> _
		Public Property ScaleImages() As ScaleImage
			Get
				Return Me._scaleImages
			End Get
			Set(ByVal Value As ScaleImage)
				If Me._scaleImages <> Value Then

					' Only defined ScaleImage members are accepted; anything else throws before
					' the field changes.
					If Not System.Enum.IsDefined(GetType(ScaleImage), Value) Then
						Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(ScaleImage))
					End If

					Me._scaleImages = Value

					' Scaling affects images in the unpinned tab areas, the pane controls and the
					' auto-hide control. All three are invalidated and the tab managers dirtied,
					' but only outside initialization; child elements are dirtied in either case.
					If Me.IsInitializing = False Then
						Me.InvalidateUnpinnedTabAreas(True, True)
						Me.InvalidatePaneControls(True, False, True)
						Me.InvalidateAutoHideControl(True, True)

						Me.DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.ScaleImages))
					End If
					Me.DirtyChildElements()

					Me.NotifyPropChange(PropertyIds.ScaleImages)
				End If
			End Set
		End Property

#End Region

#Region "ShowPinButton"

		''' <summary>
		''' Gets/Sets whether the AutoHideButton is shown in the PaneCaption
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowPinButton"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(True)> _
		Public Property ShowPinButton() As Boolean
			Get
				Return Me._showPinButton
			End Get
			Set(ByVal Value As Boolean)
				If Me._showPinButton <> Value Then
					Me._showPinButton = Value
					' When ShowUnpinnedTabAreas is Default, ShowUnpinnedTabAreasResolved follows
					' this flag, so unpinned tab area visibility is recomputed here as well as the
					' captions.
					Me.ResetUnpinnedTabAreaVisibility()

					Me.DirtyChildElements()
					Me.NotifyPropChange(PropertyIds.ShowPinButton)
				End If
			End Set
		End Property

#End Region

#Region "ShowCloseButton"

		''' <summary>
		''' Gets/Sets whether a CloseButton is shown in the PaneCaption.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowCloseButton"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(True)> _
		Public Property ShowCloseButton() As Boolean
			Get
				Return Me._showCloseButton
			End Get
			Set(ByVal Value As Boolean)
				If Me._showCloseButton <> Value Then
					' Only child elements are dirtied, so captions lay out their buttons again on
					' the next pass.
					Me._showCloseButton = Value

					Me.DirtyChildElements()
					Me.NotifyPropChange(PropertyIds.ShowCloseButton)
				End If
			End Set
		End Property

#End Region

#Region "ShowMaximizeButton"

		''' <summary>
		''' Gets/Sets whether the Maximize button is shown in PaneCaption.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowMaximizeButton"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(False)> _
		Public Property ShowMaximizeButton() As Boolean
			Get
				Return Me._showMaximizeButton
			End Get
			Set(ByVal Value As Boolean)
				If Me._showMaximizeButton <> Value Then
					' Handled the same way as the close button: the field is stored, child
					' elements are dirtied, and the change is notified.
					Me._showMaximizeButton = Value

					Me.DirtyChildElements()
					Me.NotifyPropChange(PropertyIds.ShowMaximizeButton)
				End If
			End Set
		End Property

#End Region

#Region "ShowMenuButton"

		''' <summary>
		''' Gets/Sets whether the MenuButton is shown in the PaneCaption.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowMenuButton"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(DefaultableBoolean.Default)> _
		Public Property ShowMenuButton() As DefaultableBoolean
			Get
				Return Me._showMenuButton
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me._showMenuButton <> Value Then
					' Stores the tri-state setting; the effective visibility comes from
					' ShowMenuButtonResolved.
					Me._showMenuButton = Value

					Me.DirtyChildElements()
					Me.NotifyPropChange(PropertyIds.ShowMenuButton)
				End If
			End Set
		End Property

#End Region

#Region "ShowMenuButtonResolved"

		' Added ShowMenuButtonResolved method so the user doesn't have to 
		' have two if conditions every time he needs to determine whether 
		' the menu button is shown or not.
		'
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property ShowMenuButtonResolved() As Boolean
			Get
				' Default shows the menu button only under the VisualStudio2005 window style.
				' Otherwise only an explicit True shows it, so False hides it whatever the window
				' style.
				If Me.ShowMenuButton = DefaultableBoolean.Default Then
					Return Me.WindowStyle = WindowStyle.VisualStudio2005
				Else
					Return Me.ShowMenuButton = DefaultableBoolean.True
				End If
			End Get
		End Property

#End Region

#Region "ShowMinimizeButton"

		''' <summary>
		''' Gets/Sets whether a Minimize button is shown in the PaneCaption.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowMinimizeButton"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(False)> _
		Public Property ShowMinimizeButton() As Boolean
			Get
				Return Me._showMinimizeButton
			End Get
			Set(ByVal Value As Boolean)
				If Me._showMinimizeButton <> Value Then
					' Dirties child elements and notifies, as the other caption-button toggles do.
					Me._showMinimizeButton = Value

					Me.DirtyChildElements()
					Me.NotifyPropChange(PropertyIds.ShowMinimizeButton)
				End If
			End Set
		End Property

#End Region

#Region "ShowFloatingWindows"

		''' <summary>
		''' Gets/Sets whether DockManagers child Panes will be shown in floating windows.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowFloatingWindows"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(True), _
		 Browsable(False)> _
		Public Property ShowFloatingWindows() As Boolean
			Get
				Return Me._showFloatingWindows
			End Get
			Set(ByVal Value As Boolean)
				If Me._showFloatingWindows <> Value Then
					Me._showFloatingWindows = Value

					Dim visible As Boolean = Me.Visible

					' The new value is handed to ResetFloatingWindowVisibility. Unlike most
					' setters here, child elements are not dirtied.
					Me.ResetFloatingWindowVisibility(Value)

					Me.NotifyPropChange(PropertyIds.ShowFloatingWindows)
				End If
			End Set
		End Property

#End Region

#Region "ShowToolTips"

		''' <summary>
		''' Gets/Sets whethr PaneTab ToolTips are shown.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowToolTips"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(True)> _
		Public Property ShowToolTips() As Boolean
			Get
				Return Me._showToolTips
			End Get
			Set(ByVal Value As Boolean)
				If Me._showToolTips <> Value Then
					' The value is only stored and notified; no element is dirtied or invalidated.
					Me._showToolTips = Value

					Me.NotifyPropChange(PropertyIds.ShowToolTips)
				End If
			End Set
		End Property

#End Region

#Region "ShowUnpinnedTabAreas"

		''' <summary>
		''' Gets/Sets whether and when to show unpinned tab areas.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_ShowUnpinnedTabAreas"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(DefaultableBoolean.Default)> _
		Public Property ShowUnpinnedTabAreas() As DefaultableBoolean
			Get
				Return Me._showUnpinnedTabAreas
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Me._showUnpinnedTabAreas <> Value Then

					' Values outside the DefaultableBoolean members throw before anything changes.
					If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
						Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DefaultableBoolean))
					End If

					Me._showUnpinnedTabAreas = Value

					' Visibility is recomputed right away, so the new setting applies without
					' waiting for a layout.
					Me.ResetUnpinnedTabAreaVisibility()

					Me.NotifyPropChange(PropertyIds.ShowUnpinnedTabAreas)
				End If
			End Set
		End Property

#End Region

#Region "ShowUnpinnedTabAreasResolved"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property ShowUnpinnedTabAreasResolved() As DefaultableBoolean
			Get
				' An explicit True or False is returned as set. Default follows ShowPinButton, so
				' Default with ShowPinButton False resolves to False, and with True resolves to
				' True.
				If Me.ShowUnpinnedTabAreas <> DefaultableBoolean.Default Then
					Return Me.ShowUnpinnedTabAreas
				End If
				If Me.ShowPinButton Then
					Return DefaultableBoolean.True
				Else
					Return DefaultableBoolean.False
				End If
			End Get
		End Property

#End Region

#Region "SplitterBarAppearance"

		''' <summary>
		''' Gets/Sets appearance for splitter bars.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_SplitterBarAppearance"), _
		 LocalizedCategory("LC_Appearance"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SplitterBarAppearance() As AppearanceBase
			Get
				' The holder is created lazily and hooked for change notification. Its Collection
				' is reassigned to Appearances on every get, so the appearance resolves against
				' the manager's current appearances collection.
				If (Me.splitterBarAppearanceHolder Is Nothing) Then
					Me.splitterBarAppearanceHolder = New AppearanceHolder
					AddHandler Me.splitterBarAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.splitterBarAppearanceHolder.Collection = Me.Appearances
				Return Me.splitterBarAppearanceHolder.Appearance
			End Get

			Set(ByVal Value As AppearanceBase)
				' The assignment runs when there is no holder, when the holder has no appearance
				' yet, or when the value is a different object. Re-assigning the appearance
				' already held does nothing.
				If Me.splitterBarAppearanceHolder Is Nothing OrElse Me.splitterBarAppearanceHolder.HasAppearance = False OrElse Value IsNot Me.splitterBarAppearanceHolder.Appearance Then
					If (Me.splitterBarAppearanceHolder Is Nothing) Then
						Me.splitterBarAppearanceHolder = New AppearanceHolder
						AddHandler Me.splitterBarAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.splitterBarAppearanceHolder.Collection = Me.Appearances
					Me.splitterBarAppearanceHolder.Appearance = Value
					' All controls are invalidated, not only the unpinned tab areas as with
					' UnpinnedTabAreaAppearance.
					Me.InvalidateControls()

					Me.NotifyPropChange(PropertyIds.SplitterBarAppearance)
				End If
			End Set
		End Property

		<Browsable(False), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasSplitterBarAppearance() As Boolean
			Get
				' Checks the holder directly instead of calling the getter, which would create
				' one.
				Return (Not Me.splitterBarAppearanceHolder Is Nothing) AndAlso Me.splitterBarAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeSplitterBarAppearance() As Boolean
			' Serialized only when an appearance exists and the holder itself reports something
			' worth serializing.
			Return Me.HasSplitterBarAppearance AndAlso Me.splitterBarAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetSplitterBarAppearance()
			' Resetting does nothing, not even notifying, when no appearance has been set.
			If Me.HasSplitterBarAppearance Then
				Me.splitterBarAppearanceHolder.Reset()

				Me.InvalidateControls()

				Me.NotifyPropChange(PropertyIds.SplitterBarAppearance)
			End If
		End Sub

#End Region

#Region "UnpinnedTabAreaAppearance"

		''' <summary>
		''' Gets/Sets appearance for Tabs located to the side of DockManager appear in when unpinned.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_UnpinnedTabAreaAppearance"), _
		 LocalizedCategory("LC_Appearance"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property UnpinnedTabAreaAppearance() As AppearanceBase
			Get
				' Uses the same lazy holder creation as SplitterBarAppearance, and rebinds
				' Collection to Appearances on each read.
				If (Me.unpinnedTabAreaAppearanceHolder Is Nothing) Then
					Me.unpinnedTabAreaAppearanceHolder = New AppearanceHolder
					AddHandler Me.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.unpinnedTabAreaAppearanceHolder.Collection = Me.Appearances
				Return Me.unpinnedTabAreaAppearanceHolder.Appearance
			End Get

			Set(ByVal Value As AppearanceBase)
				' The same three-way condition as the splitter-bar setter: an identical,
				' already-held appearance is ignored.
				If Me.unpinnedTabAreaAppearanceHolder Is Nothing OrElse Me.unpinnedTabAreaAppearanceHolder.HasAppearance = False OrElse Value IsNot Me.unpinnedTabAreaAppearanceHolder.Appearance Then
					If (Me.unpinnedTabAreaAppearanceHolder Is Nothing) Then
						Me.unpinnedTabAreaAppearanceHolder = New AppearanceHolder
						AddHandler Me.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.unpinnedTabAreaAppearanceHolder.Collection = Me.Appearances
					Me.unpinnedTabAreaAppearanceHolder.Appearance = Value
					' Only the unpinned tab areas are invalidated, since this appearance applies
					' there.
					Me.InvalidateUnpinnedTabAreas(True, False)

					Me.NotifyPropChange(PropertyIds.UnpinnedTabAreaAppearance)
				End If
			End Set
		End Property

		<Browsable(False), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasUnpinnedTabAreaAppearance() As Boolean
			Get
				' Tests the holder without creating it through the getter.
				Return (Not Me.unpinnedTabAreaAppearanceHolder Is Nothing) AndAlso Me.unpinnedTabAreaAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeUnpinnedTabAreaAppearance() As Boolean
			Return Me.HasUnpinnedTabAreaAppearance AndAlso Me.unpinnedTabAreaAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetUnpinnedTabAreaAppearance()
			' Invalidation and notification happen only when an appearance actually existed and
			' was reset.
			If Me.HasUnpinnedTabAreaAppearance Then
				Me.unpinnedTabAreaAppearanceHolder.Reset()

				Me.InvalidateUnpinnedTabAreas(True, False)

				Me.NotifyPropChange(PropertyIds.UnpinnedTabAreaAppearance)
			End If
		End Sub

#End Region

#Region "SplitterBarWidth"

		''' <summary>
		''' Returns/Sets the width of the SplitterBar
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_SplitterBarWidth"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(5)> _
		Public Property SplitterBarWidth() As Integer
			Get
				Return Me._splitterBarWidth
			End Get
			Set(ByVal Value As Integer)
				If Me._splitterBarWidth <> Value Then
					' Negative widths are clamped to zero rather than rejected, so setting -3
					' stores 0. The change test compares against the raw value, so setting -3
					' while the width is already 0 still dirties the elements and notifies.
					Me._splitterBarWidth = Math.Max(0, Value)

					Me.DirtyChildElements()

					Me.NotifyPropChange(PropertyIds.SplitterBarWidth)
				End If
			End Set
		End Property

#End Region

#Region "UseDefaultContextMenus"

		''' <summary>
		''' Returns/Sets a flag indicating whether or not the dock manager
		''' should initialize the ContextMenuStrips used to display 
		''' DockAreas/DescGroups/DockCont context menus for the pro style.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_UseDefaultContextMenus"), _
		 LocalizedCategory("LC_Behavior"), _
		 DefaultValue(True)> _
		Public Property UseDefaultContextMenus() As Boolean
			Get
				Return Me._useDefaultContextMenus
			End Get
			Set(ByVal Value As Boolean)
				If Me._useDefaultContextMenus <> Value Then
					Me._useDefaultContextMenus = Value

					' The context menus are rebuilt at once only when the manager is already
					' initialized; before that, only the flag is stored.
					If Me.IsInitialized Then
						Me.InitializeContextMenus()
					End If

					Me.NotifyPropChange(PropertyIds.UseDefaultContextMenus)
				End If
			End Set
		End Property

#End Region

#Region "EventManager"

		''' <summary>
		''' Returns the DockEventManager.
		''' </summary>
		''' <remarks>Used for enabled/disabling group of events.</remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property EventManager() As DockEventManager
			Get
				' Created on first access with this manager as its owner, and the same instance is
				' returned afterwards.
				If Me._eventManager Is Nothing Then
					Me._eventManager = New DockEventManager(Me)
				End If

				Return Me._eventManager
			End Get
		End Property

#End Region

#Region "HostControl"
		''' <summary>
		''' Gets/sets container control.
		''' </summary>
		<Browsable(False), DefaultValue(CType(Nothing, String))> _
		Public Property HostControl() As ContainerControl
			Get
				Return Me._hostControl
			End Get
			Set(ByVal value As ContainerControl)
				' Compared by reference, so re-assigning the current host returns before the
				' component is torn down.
				If value Is Me._hostControl Then
					Exit Property
				End If

				' uninitilize this dockmanager from the current host.
				'
				Me.UninitializeComponent()

				' The old host is unregistered after the component is uninitialized, and only if
				' there was one. Setting Nothing therefore leaves the manager detached from every
				' host.
				If Not Me._hostControl Is Nothing Then
					DockingAreaManager.UnregisterDockingAreaParent(Me._hostControl)
				End If

				' set the new hostcontrol
				'
				Me._hostControl = value

				' The new host is registered as a docking-area parent before the component is
				' initialized in it. InitializeComponent runs only if the manager is already
				' initialized; otherwise only the registration happens.
				If Not Me._hostControl Is Nothing Then
					DockingAreaManager.RegisterDockingAreaParent(Me._hostControl)

					' initilize this dockmanager in our new hostcontrol
					'
					If Me.IsInitialized Then
						Me.InitializeComponent()
					End If
				End If
			End Set
		End Property
#End Region

#Region "CaptionButtonStyle"

		''' <summary>
		''' Gets/sets the type of style used for drawing DockAreaHeader/PaneCaption/PaneTab close
		''' and MenuButtons.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_CaptionButtonStyle"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(UIElementButtonStyle.Default)> _
		Public Property CaptionButtonStyle() As UIElementButtonStyle
			Get
				Return Me._captionButtonStyle
			End Get
			Set(ByVal Value As UIElementButtonStyle)
				If Value = Me._captionButtonStyle Then
					Return
				End If

				' Undefined button styles throw; the check runs only after the unchanged-value
				' shortcut.
				If Not System.Enum.IsDefined(GetType(UIElementButtonStyle), Value) Then
					Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(UIElementButtonStyle))
				End If

				Me._captionButtonStyle = Value

				Me.DirtyChildElements()
				Me.NotifyPropChange(PropertyIds.CaptionButtonStyle)
			End Set
		End Property

#End Region

#Region "CaptionButtonStyleResolved"

		' Added this property which will unify the code for determinig the button style
		' to use.
		'
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CaptionButtonStyleResolved() As UIElementButtonStyle
			Get
				' Only Default is resolved below; an explicit style skips straight to the FlatMode
				' adjustment.
				Dim style As UIElementButtonStyle = Me._captionButtonStyle

				If style = UIElementButtonStyle.Default Then
					' Default follows CaptionStyleResolved. Windows and VC6 give Button3DOldStyle,
					' Office2003 gives Office2003ToolbarButton, VisualStudio2005 gives
					' PopupBorderless, and any other caption style gives PopupSoftBorderless.
					Select Case Me.CaptionStyleResolved

						Case Infragistics.Win.UltraWinDock.CaptionStyle.Windows, CaptionStyle.VC6

							style = UIElementButtonStyle.Button3DOldStyle

						Case Infragistics.Win.UltraWinDock.CaptionStyle.Office2003

							style = Infragistics.Win.UIElementButtonStyle.Office2003ToolbarButton

						Case Infragistics.Win.UltraWinDock.CaptionStyle.VisualStudio2005

							style = UIElementButtonStyle.PopupBorderless

						Case Else

							style = UIElementButtonStyle.PopupSoftBorderless

					End Select
				End If

				' DrawUtility.AdjustedButtonStyle adapts the chosen style to FlatMode, mirroring
				' the border-style resolution above.
				Return Infragistics.Win.DrawUtility.AdjustedButtonStyle(style, Me.FlatMode)
			End Get
		End Property

#End Region

#Region "HotTracking"

		''' <summary>
		''' Gets/Sets whether or not hot tracking is enabled.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_HotTracking"), _
		 LocalizedCategory("LC_Behavior"), _
		 DefaultValue(True)> _
		Public Property HotTracking() As Boolean
			Get
				Return Me._hotTracking
			End Get
			Set(ByVal Value As Boolean)
				If Me._hotTracking <> Value Then
					Me._hotTracking = Value

					' Only the pane currently being hot-tracked needs repainting. If there is no
					' such pane, or the pane has no element, nothing is invalidated.
					If Not Me.hotTrackingPane Is Nothing Then
						Dim paneUIElement As UIElement = Me.hotTrackingPane.Element

						If Not paneUIElement Is Nothing Then
							paneUIElement.Invalidate()
						End If
					End If

					Me.NotifyPropChange(PropertyIds.HotTracking)
				End If
			End Set
		End Property

#End Region

#Region "DragWindowColor"

		''' <summary>
		''' Gets/Sets color of DragWindow.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_DragWindowColor"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Property DragWindowColor() As Color
			Get
				Return Me._dragWindowColor
			End Get
			Set(ByVal Value As Color)
				' An equal color returns without notifying.
				If Me._dragWindowColor = Value Then
					Return
				End If

				Me._dragWindowColor = Value
				Me.NotifyPropChange(PropertyIds.DragWindowColor)
			End Set
		End Property

		Protected Function ShouldSerializeDragWindowColor() As Boolean
			' Serialized only when the color differs from DragWindowColorDefault, the same value
			' Reset restores through the setter.
			Return Me._dragWindowColor <> DragWindowColorDefault
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetDragWindowColor()
			Me.DragWindowColor = DragWindowColorDefault
		End Sub

#End Region

#Region "DragWindowOpacity"

		''' <summary>
		''' Gets/Sets Opacity of DragWindow.
		''' </summary>
		<LocalizedDescription("LD_UltraDockManager_P_DragWindowOpacity"), _
		 LocalizedCategory("LC_Appearance"), _
		 DefaultValue(0.5)> _
		Public Property DragWindowOpacity() As Double
			Get
				Return Me._dragWindowOpacity
			End Get
			Set(ByVal Value As Double)
				' An unchanged opacity returns before the range check.
				If Me._dragWindowOpacity = Value Then
					Return
				End If

				' Values below 0.0 or above 1.0, including both infinities, throw
				' ArgumentOutOfRangeException carrying the rejected value. For example, 1.5 throws
				' while 0.25 is stored.
				If Value = Double.NaN OrElse Value = Double.NegativeInfinity OrElse Value = Double.PositiveInfinity _
				   OrElse Value < 0.0 OrElse Value > 1.0 Then
					Throw New ArgumentOutOfRangeException("value", Value, SR.GetString("LE_V2_Exception_70"))
				End If

				Me._dragWindowOpacity = Value

				Me.NotifyPropChange(PropertyIds.DragWindowOpacity)
			End Set
		End Property

#End Region

#Region "CaptionButtonAlignment"

		''' <summary>
		''' Returns/sets the alignment of the close/maximize/minimize/menu buttons
		''' in DockAreaHeader/PaneCaption.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_UltraDockManager_P_CaptionButtonAlignment"), _
		 DefaultValue(CaptionButtonAlignment.Far)> _
		Public Property CaptionButtonAlignment() As CaptionButtonAlignment
			Get
				Return Me._captionButtonAlignment
			End Get
			Set(ByVal value As CaptionButtonAlignment)
				If Me._captionButtonAlignment = value Then
					Return
				End If

				' Only defined CaptionButtonAlignment members are stored; others throw before any
				' invalidation.
				If Not System.Enum.IsDefined(GetType(CaptionButtonAlignment), value) Then
					Throw New InvalidEnumArgumentException("value", CInt(value), GetType(CaptionButtonAlignment))
				End If

				Me._captionButtonAlignment = value
				' Alignment moves the buttons in the pane captions, so the pane controls are
				' invalidated. Unlike the other caption settings, child elements are not dirtied
				' here.
				Me.InvalidatePaneControls(True, False, True)

				Me.NotifyPropChange(PropertyIds.CaptionButtonAlignment)
			End Set
		End Property

#End Region

#End Region

	End Class

#End Region

End Namespace
