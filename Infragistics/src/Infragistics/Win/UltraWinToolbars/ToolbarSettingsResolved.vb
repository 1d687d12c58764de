Imports Infragistics.Win
Namespace Infragistics.Win.UltraWinToolbars
	''' <summary>
	''' Nothing is cached here. Every property reads the toolbar, its Settings and the manager's
	''' ToolbarSettings at call time, so results follow setting changes immediately.
	''' </summary>
	Public Class ToolbarSettingsResolved

#Region "Member Variables"

		Private toolbar As UltraToolbar = Nothing


#End Region 'Member Variables

#Region "Constructors"

		' prevent default ctor
		'
		Friend Sub New(ByVal toolbar As UltraToolbar)

			' No check is made here, yet every property dereferences toolbar and
			' toolbar.ToolbarsManager. Both must be non-Nothing whenever a property is read.
			Me.toolbar = toolbar

		End Sub
#End Region 'Constructors

#Region "Properties"

		''' <summary>
		''' Returns a boolean value determining if the toolbar can be hidden/shown by right-clicking
		''' on the toolbar area and selecting the toolbar to hide/show from the artificially-created shortcut menu 
		''' that contains a list of toolbars.  
		''' If true, the toolbar is listed in the artificially-created shortcut menu so that the end 
		''' user can show/hide the toolbar at run-time; if false, the toolbar is not listed in the 
		''' artificially-created shortcut menu
		''' </summary>
		''' <value>
		''' If True, the toolbar is listed in the artificially-created shortcut menu so that the end user can show/hide 
		''' the toolbar at run-time.</value>
		Public ReadOnly Property AllowCustomizeResolved() As Boolean
			Get
				' Adding a toolbar in the designer and resizing the form leaves the toolbars
				' out of view (being cut off). So another issue is that toolbar's are left hidden in the 
				' designer with this change. So prevent the toolbar from being hidden in the designer.
				'
				If toolbar.ToolbarsManager.IsDesignMode Then

					' An inherited toolbar in the designer is never customizable, even while
					' customizing. This check must stay ahead of the Customizing check for that to
					' hold.
					If toolbar.Inherited Then
						Return False
					End If

					' Return true if we are in the customization mode. Otherwise return the resolved value.
					'
					If toolbar.ToolbarsManager.Customizing Then
						' Customize mode in the designer overrides both the toolbar and manager
						' settings.
						Return True
					End If

				End If

				' Only the final fallback changes for task pane toolbars. An explicit True on the
				' toolbar or manager still makes them customizable.
				Dim defaultRet As Boolean = True

				' Return false by default for UltraTaskPaneToolbars and the toolbars they own.
				'
				' --------------------------------------------------------------------------------------
				If TypeOf toolbar Is UltraTaskPaneToolbar OrElse Not toolbar.OwningTaskPaneToolbar Is Nothing Then
					defaultRet = False
				End If
				' --------------------------------------------------------------------------------------

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowCustomize, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowCustomize, defaultRet)

			End Get
		End Property
		''' <summary>
		''' Returns a boolean value determining whether or not the toolbar can be docked at the top of the parent container.  
		''' If true, the toolbar can be docked to the top of the client area of the parent container by dragging the toolbar 
		''' to the top of the parent container;
		''' if False, the toolbar can not be docked to the top of the client area of the parent container.
		''' </summary>
		''' <value>
		''' If True, the toolbar can be docked to the top of the client area of the parent container by dragging the toolbar 
		''' to the top of the parent container;
		''' if False, the toolbar can not be docked to the top of the client area of the parent container.
		''' </value>
		Public ReadOnly Property AllowDockTopResolved() As Boolean
			Get
				'BR08835
				' When a toolbar is torn away from a toolbar's client area, we should make sure that
				' user cannot dock it to another toolbar's client area. That's what originally led to
				' BR08835.
				' 
				If TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase Then
					Return False
				End If

				' The tear-away check above takes priority over any docking setting. Without it,
				' every docking side defaults to True.
				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowDockTop, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowDockTop, True)
			End Get
		End Property
		''' <summary>
		''' Returns a boolean value determining whether or not the toolbar can be docked at the bottom of the parent container.  
		''' If true, the toolbar can be docked to the bottom of the client area of the parent container by dragging the toolbar 
		''' to the bottom of the parent container;
		''' if false, the toolbar can not be docked to the bottom of the client area of the parent container.
		''' </summary>
		Public ReadOnly Property AllowDockBottomResolved() As Boolean
			Get
				'BR08835
				' When a toolbar is torn away from a toolbar's client area, we should make sure that
				' user cannot dock it to another toolbar's client area. That's what originally led to
				' BR08835.
				' 
				If TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase Then
					Return False
				End If

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowDockBottom, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowDockBottom, True)
			End Get
		End Property
		''' <summary>
		''' Returns a boolean value determining whether or not the toolbar can be docked 
		''' on the left side of the parent container. If true, the toolbar can be docked 
		''' against the left edge of the client area of the parent container by dragging the toolbar 
		''' to the left edge of the parent container.
		''' </summary>
		Public ReadOnly Property AllowDockLeftResolved() As Boolean
			Get
				'BR08835
				' When a toolbar is torn away from a toolbar's client area, we should make sure that
				' user cannot dock it to another toolbar's client area. That's what originally led to
				' BR08835.
				' 
				If TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase Then
					Return False
				End If

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowDockLeft, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowDockLeft, True)
			End Get
		End Property
		''' <summary>
		''' Returns a boolean value determining whether or not the toolbar can be docked on the 
		''' right side of the parent container. If true, the toolbar can be docked against the right 
		''' edge of the client area of the parent container by dragging the toolbar 
		''' to the right edge of the parent container.
		''' </summary>
		Public ReadOnly Property AllowDockRightResolved() As Boolean
			Get
				'BR08835
				' When a toolbar is torn away from a toolbar's client area, we should make sure that
				' user cannot dock it to another toolbar's client area. That's what originally led to
				' BR08835.
				' 
				If TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase Then
					Return False
				End If

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowDockRight, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowDockRight, True)
			End Get
		End Property
		''' <summary>
		''' Returns a boolean value determining whether or not the toolbar can be changed to a floating palette toolbar window. 
		''' A toolbar that is configured to be a floating palette toolbar window is displayed in a small toolbar layout that is positioned 
		''' in a non-rigid container, which may be moved and sized at run-time.
		''' </summary>
		Public ReadOnly Property AllowFloatingResolved() As Boolean
			Get
				' ----------------------------------------------------------------------------
				' Adding a toolbar in the designer and resizing the form leaves the toolbars
				' out of view (being cut off). So another issue is that toolbar's are left hidden in the 
				' designer with this change. So prevent the toolbar from being hidden in the designer.
				'
				If toolbar.ToolbarsManager.IsDesignMode Then
					' Only inherited toolbars are blocked in the designer. Other toolbars fall
					' through to the normal settings lookup.
					If toolbar.Inherited Then
						Return False
					End If
				End If
				' ----------------------------------------------------------------------------

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowFloating, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowFloating, True)
			End Get
		End Property
		''' <summary>
		''' Returns a boolean value determining whether or not the toolbar is allowed to be hidden 
		''' by the end user (using the artificially-created shortcut menu that contains a list of toolbars)
		''' or hidden by the UltraToolbar's properties dialog at run-time. If true and if AllowCustomize 
		''' is also true, then the toolbar is listed in the artificially-created shortcut menu so that the 
		''' end user can hide the toolbar at run-time. If false, the end user is not allowed to hide the
		''' toolbar at run-time through the artificially-created shortcut menu or through the UltraToolbar's 
		''' properties dialog.
		''' </summary>
		Public ReadOnly Property AllowHidingResolved() As Boolean
			Get
				' Adding a toolbar in the designer and resizing the form leaves the toolbars
				' out of view (being cut off). So another issue is that toolbar's are left hidden in the 
				' designer with this change. So prevent the toolbar from being hidden in the designer.
				'
				If toolbar.ToolbarsManager.IsDesignMode Then
					' In the designer the toolbar and manager AllowHiding settings are ignored
					' entirely. Only inheritance decides the result.
					Return Not toolbar.Inherited
				End If

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.AllowHiding, Me.toolbar.ToolbarsManager.ToolbarSettings.AllowHiding, True)
			End Get
		End Property
		''' <summary>
		''' Returns the resolved border style of a docked toolbar. The toolbar's own setting is used if it is not Default,
		''' then the setting of the toolbars manager; otherwise None is returned for the XP, Office 2003 and VS 2005 styles
		''' and RaisedSoft for the others.
		'''</summary>
		Public ReadOnly Property BorderStyleDockedResolved() As UIElementBorderStyle
			Get
				If UIElementBorderStyle.Default <> Me.toolbar.Settings.BorderStyleDocked Then
					Return Me.toolbar.Settings.BorderStyleDocked
				End If

				If UIElementBorderStyle.Default <> Me.toolbar.ToolbarsManager.ToolbarSettings.BorderStyleDocked Then
					Return Me.toolbar.ToolbarsManager.ToolbarSettings.BorderStyleDocked
				End If

				' The fallback depends on the manager style at the time of the call, so changing
				' the style changes the result without any setting changing.
				If (Me.toolbar.ToolbarsManager.IsXpOr2003OrVS2005Style) Then
					Return UIElementBorderStyle.None
				Else
					Return UIElementBorderStyle.RaisedSoft
				End If
			End Get
		End Property

		''' <summary>
		''' Returns a boolean value that when True, causes the contents of the tools collection to fill
		''' the complete area of the toolbar rather than leaving an open empty space to the right of the last item in
		''' the list.
		''' </summary>
		Public ReadOnly Property FillEntireRowResolved() As Boolean
			Get
				' the main menu is always expanded when docked, so no dropdowns expand the row
				'
				If Me.toolbar.IsMainMenuBar Then
					' A main menu bar fills the row regardless of any FillEntireRow setting.
					Return True
				End If

				' UWT199
				' Task pane toolbars and the toolbars they own always fill the entire row.
				' 
				If TypeOf toolbar Is UltraTaskPaneToolbar OrElse Not toolbar.OwningTaskPaneToolbar Is Nothing Then
					' Task pane toolbars and their owned toolbars ignore FillEntireRow settings.
					' Only other toolbars reach the lookup below, with a default of False.
					Return True
				End If

				Return Me.ResolveDefaultableBoolean(Me.toolbar.Settings.FillEntireRow, Me.toolbar.ToolbarsManager.ToolbarSettings.FillEntireRow, False)


			End Get
		End Property
		''' <summary>
		'''Returns the resolved style of the grab handle of the toolbar. The toolbar's own setting is used if it is not Default,
		'''then the setting of the toolbars manager; otherwise the style is derived from the style of the toolbars manager.
		'''</summary>
		Public ReadOnly Property GrabHandleStyleResolved() As GrabHandleStyle
			Get
				If GrabHandleStyle.Default <> Me.toolbar.Settings.GrabHandleStyle Then
					Return Me.toolbar.Settings.GrabHandleStyle
				End If

				If GrabHandleStyle.Default <> Me.toolbar.ToolbarsManager.ToolbarSettings.GrabHandleStyle Then
					Return Me.toolbar.ToolbarsManager.ToolbarSettings.GrabHandleStyle
				End If

				'UWT480
				'Task pane toolbars have no grab handle by default.
				'
				If Not Me.toolbar.OwningTaskPaneToolbar Is Nothing AndAlso Me.toolbar.ToolbarsManager.MSColors Is Nothing Then
					Return GrabHandleStyle.None
				End If


				Select Case Me.toolbar.ToolbarsManager.Style
					Case Infragistics.Win.UltraWinToolbars.ToolbarStyle.Default
						Return GrabHandleStyle.OfficeXP
					Case Else

						' The MSColors branch only runs for a non-Default manager style. A Default
						' style always gets OfficeXP, whatever MSColors holds.
						If Not Me.toolbar.ToolbarsManager.MSColors Is Nothing Then
							' BR09913
							' Main menu bar does not have the grabhandle always. For other toolbars, Office 2003
							' uses grabhandle. Always check for main menu bar and return none.
							'
							If Me.toolbar.ToolbarsManager.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003 OrElse _
								Not Me.toolbar.IsMainMenuBar Then
								Return GrabHandleStyle.Office2003
							Else
								Return GrabHandleStyle.None
							End If
						End If

						' Reached for a non-Default style with no MSColors.
						Return GrabHandleStyle.Office2000
				End Select

			End Get
		End Property

		'UWT329 
		' Added PaddingBottomResolved, PaddingTopResolved, PaddingLeftResolved and PaddingRightResolved properties.
		'
		''' <summary>
		''' Gets the resolved bottom padding.
		''' </summary>
		Public ReadOnly Property PaddingBottomResolved() As Integer
			Get
				' -1 means "not set" and 0 is a real padding, so the sentinel must stay -1 for
				' every padding and spacing property here.
				If Me.toolbar.Settings.PaddingBottom <> -1 Then Return Me.toolbar.Settings.PaddingBottom
				If Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingBottom <> -1 Then Return Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingBottom

				' This check comes before the docked check, so with MSColors set a main menu bar
				' gets 0 even when docked vertically.
				If Not Me.toolbar.ToolbarsManager.MSColors Is Nothing AndAlso Me.toolbar.IsMainMenuBar Then
					Return 0
				End If

				' Example with DefaultToolBarPadding = 2 and MSColors set: docked vertical gives
				' 4, docked horizontal gives 3, and floating falls through to 2.
				If Not Me.toolbar.ToolbarsManager.MSColors Is Nothing AndAlso Me.toolbar.DockedPosition <> DockedPosition.Floating Then
					If Me.toolbar.IsVertical() Then
						Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding + 2
					End If

					Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding + 1
				End If

				Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding
			End Get
		End Property

		''' <summary>
		''' Gets the resolved top padding.
		''' </summary>
		Public ReadOnly Property PaddingTopResolved() As Integer
			Get
				If Me.toolbar.Settings.PaddingTop <> -1 Then Return Me.toolbar.Settings.PaddingTop
				If Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingTop <> -1 Then Return Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingTop

				Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding
			End Get
		End Property

		''' <summary>
		''' Gets the resolved padding along the left edge of the toolbar.
		''' </summary>
		Public ReadOnly Property PaddingLeftResolved() As Integer
			Get
				If Me.toolbar.Settings.PaddingLeft <> -1 Then Return Me.toolbar.Settings.PaddingLeft
				If Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingLeft <> -1 Then Return Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingLeft


				'BR09997
				' When MSColors is specified, decrease the padding by 1.
				'
				If Not Me.toolbar.ToolbarsManager.MSColors Is Nothing Then
					' Example: DefaultToolBarPadding = 2 gives 1 when MSColors is set.
					' PaddingRightResolved applies the same rule, so left and right stay
					' symmetric.
					Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding - 1
				End If

				Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding
			End Get
		End Property

		''' <summary>
		''' Gets the resolved padding along the right edge of the toolbar.
		''' </summary>
		Public ReadOnly Property PaddingRightResolved() As Integer
			Get
				If Me.toolbar.Settings.PaddingRight <> -1 Then Return Me.toolbar.Settings.PaddingRight
				If Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingRight <> -1 Then Return Me.toolbar.ToolbarsManager.ToolbarSettings.PaddingRight

				'BR09997
				' When MSColors is specified, decrease the padding by 1.
				'
				If Not Me.toolbar.ToolbarsManager.MSColors Is Nothing Then
					Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding - 1
				End If

				Return Me.toolbar.ToolbarsManager.DefaultToolBarPadding
			End Get
		End Property

		''' <summary>
		''' Returns the resolved position of the caption relative to the image.
		''' </summary>
		Public ReadOnly Property CaptionPlacementResolved() As TextPlacement
			Get
				If TextPlacement.Default <> Me.toolbar.Settings.CaptionPlacement Then
					Return Me.toolbar.Settings.CaptionPlacement
				End If

				If TextPlacement.Default <> Me.toolbar.ToolbarsManager.ToolbarSettings.CaptionPlacement Then
					Return Me.toolbar.ToolbarsManager.ToolbarSettings.CaptionPlacement
				End If

				Return TextPlacement.RightOfImage
			End Get
		End Property

		''' <summary>
		''' Returns the resolved way that tools are drawn for the toolbar.
		''' </summary>
		Public ReadOnly Property ToolDisplayStyleResolved() As ToolDisplayStyle
			Get
				If ToolDisplayStyle.Default <> Me.toolbar.Settings.ToolDisplayStyle Then
					Return Me.toolbar.Settings.ToolDisplayStyle
				End If

				If ToolDisplayStyle.Default <> Me.toolbar.ToolbarsManager.ToolbarSettings.ToolDisplayStyle Then
					Return Me.toolbar.ToolbarsManager.ToolbarSettings.ToolDisplayStyle
				End If

				' DefaultForToolType is returned as is, so each tool still has to resolve its own
				' display style from this value.
				Return ToolDisplayStyle.DefaultForToolType
			End Get
		End Property

		''' <summary>
		''' Returns the resolved tool spacing
		''' </summary>
		Public ReadOnly Property ToolSpacingResolved() As Integer
			Get
				If -1 <> Me.toolbar.Settings.ToolSpacing Then
					Return Me.toolbar.Settings.ToolSpacing
				End If

				If -1 <> Me.toolbar.ToolbarsManager.ToolbarSettings.ToolSpacing Then
					Return Me.toolbar.ToolbarsManager.ToolbarSettings.ToolSpacing
				End If

				' -1 on both the toolbar and the manager means neither is set. Any other value,
				' including 0 or negative ones, is returned unchanged.
				Return UltraToolbar.DEFAULT_TOOL_SPACING
			End Get
		End Property

#End Region 'Properties

#Region "Methods"

		''' <summary>
		''' Three-level lookup: the toolbar's own value, then the manager's, then defaultBool. Only
		''' True and Default are matched, so an explicit False at the toolbar level beats a
		''' manager-level True. Example: (False, True, True) gives False; (Default, True, False)
		''' gives True.
		''' </summary>
		Private Function ResolveDefaultableBoolean(ByVal primaryBool As DefaultableBoolean, ByVal secondaryBool As DefaultableBoolean, ByVal defaultBool As Boolean) As Boolean
			Select Case primaryBool
				Case DefaultableBoolean.True
					Return True
				Case DefaultableBoolean.Default
					Select Case secondaryBool
						Case DefaultableBoolean.True
							Return True
						Case DefaultableBoolean.Default
							Return defaultBool
					End Select
					' Reached when the toolbar is Default and the manager holds anything other
					' than True or Default, so a manager-level False overrides defaultBool.
					Return False
			End Select
			' Reached for an explicit False, or any value other than True or Default, on the
			' toolbar itself. The manager value is then never read.
			Return False
		End Function

#End Region
	End Class 'ToolbarSettingsResolved 


End Namespace
