' Drives the quick-customize dropdown of a toolbar. Before it drops down, the agent clears the
' tools of any previously disposed bumped-tools toolbar, takes toolbar capture and deselects the
' active tool. GetPopupControl then disposes the old bumped toolbar and asks the owning toolbar
' for a fresh one. It sizes the popup with CalculateRequiredDropDownSize and hosts the toolbar in
' a new borderless dock area inside the popup. Closing the popup or cancelling a pending dropdown
' runs PerformCleanup, which disposes that toolbar again. The image elements pull their bitmaps
' from the toolbars manager on each get, and the popup control creates its main element lazily.
Imports Infragistics.Shared
Imports System.Runtime.InteropServices 

Namespace Infragistics.Win.UltraWinToolbars

#If NOT Woodstock Then

	' QuickCustomizeAgent
	' 
	Friend Class QuickCustomizeAgent
		Inherits PopupToolAgentBase

		Private ownerTool As QuickCustomizeTool = Nothing
		Private bumpedToolbar As UltraToolbar = Nothing
		Private bumpedDockArea As UltraToolbarsDockArea = Nothing
		''' <summary>
		''' A weak reference to the last disposed bumped toolbar, so its tools can be cleared on the
		''' next dropdown without keeping that toolbar alive.
		''' </summary>
		Private disposedBumpedToolsToolbar As System.WeakReference = Nothing

		Public Sub New(ByVal quickCustomizeTool As QuickCustomizeTool)
			MyBase.New(quickCustomizeTool)
			Me.ownerTool = quickCustomizeTool
		End Sub

		''' <summary>
		''' Old bumped toolbar tools are cleared before capture and deactivation, and the base call
		''' runs last so it sees this state when deciding cancel.
		''' </summary>
		Protected Friend Overrides Sub BeforeDropDown(ByRef cancel As Boolean)
			Me.RemoveDisposedBumpedToolbarTools()

			Me.ownerTool.HideToolTip()

			Me.ToolbarsManager.ToolbarWithCapture = Me.Toolbar

			' Deselect the active tool if any.
			Me.ToolbarsManager.InternalSetActiveTool(Nothing, False, True)

			MyBase.BeforeDropDown(cancel)
		End Sub

		Protected Friend Overrides ReadOnly Property BumpedToolsToolbar() As UltraToolbar
			Get
				Return bumpedToolbar
			End Get
		End Property

		''' <summary>
		''' With a bumped toolbar, the dock area size is used. Its height gains either the base menu
		''' height plus a separator (when any toolbar is customizable) or two border thicknesses,
		''' and its width gains two border thicknesses. Example: base 150x100, border 1, toolbar
		''' metrics 100x30, separator 5. The helper gives 148x32, and the result is 150x137.
		''' </summary>
		Friend Overrides Function CalculateRequiredDropDownSize() As System.Drawing.Size
			Dim requiredSize As Size = MyBase.CalculateRequiredDropDownSize()
			If Not (Me.bumpedToolbar Is Nothing) Then
				Dim toolbarSize As Size = CalculateDockAreaSizeHelper(requiredSize)
				If Me.QuickCustomizeTool.AreAnyToolbarsCustomizable Then
					toolbarSize.Height += requiredSize.Height + _
						Me.ToolbarsManager.Metrics.MenuitemSeparatorHeight
				Else
					toolbarSize.Height += 2 * Me.ToolbarsManager.Metrics.MenuBorderThickness
				End If
				toolbarSize.Width += 2 * Me.ToolbarsManager.Metrics.MenuBorderThickness
				requiredSize = toolbarSize
			End If
			Return requiredSize
		End Function

		Protected Friend Overrides Function GetPopupControl() As Infragistics.Win.UltraWinToolbars.PopupControlBase
			Dim popupControl As New QuickCustomizePopupControl(Me)

			' Dispose the old bumped toolbar and create them.
			'
			Me.DisposeBumpedToolbar()
			' The old toolbar is disposed before this assignment, so the size calculation on the
			' next step already uses the new toolbar.
			Me.bumpedToolbar = ownerTool.Toolbar.GetBumpedToolsToolbar()

			' Set the popup size.
			'
			popupControl.Size = Me.CalculateRequiredDropDownSize()

			' Create and show the bumped tools toolbar control.
			'
			If Not (Me.bumpedToolbar Is Nothing) Then
				' The dock area is sized from the base menu size alone; the extra menu rows are
				' laid out outside it.
				Dim toolbarSize As Size = CalculateDockAreaSizeHelper( _
					MyBase.CalculateRequiredDropDownSize())
				Me.bumpedDockArea = New UltraToolbarsDockArea(DockStyle.None)
				Me.bumpedDockArea.Size = toolbarSize
				Me.bumpedDockArea.ToolbarsManager = Me.ToolbarsManager
				Me.bumpedDockArea.AddToolbar(Me.bumpedToolbar, 0, 0)
				Me.bumpedToolbar.InternalSetFloatingSize(toolbarSize)
				' Offset by the border thickness, matching the two border thicknesses added to the
				' width in CalculateRequiredDropDownSize.
				Me.bumpedDockArea.Location = New Point( _
					Me.ToolbarsManager.Metrics.MenuBorderThickness, _
					Me.ToolbarsManager.Metrics.MenuBorderThickness)
				popupControl.Controls.Add(Me.bumpedDockArea)
			End If

			Return popupControl
		End Function

		Protected Friend Overrides ReadOnly Property OkToDropDown() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' A cancelled pending dropdown never reaches OnPopupClosed, so cleanup must run here as
		''' well.
		''' </summary>
		Protected Friend Overrides Sub OnPendingDropDownCancelled()
			MyBase.OnPendingDropDownCancelled()

			Me.PerformCleanup()
		End Sub

		Protected Friend Overrides Sub OnPopupClosed(ByVal sender As Object, ByVal e As System.EventArgs)
			Me.PerformCleanup()

			MyBase.OnPopupClosed(sender, e)
		End Sub

		Protected Friend Overrides ReadOnly Property ShowImages() As Boolean
			Get
				Return False
			End Get
		End Property

		Friend ReadOnly Property BumpedToolsDockArea() As UltraToolbarsDockArea
			Get
				Return Me.bumpedDockArea
			End Get
		End Property

		Friend ReadOnly Property QuickCustomizeTool() As QuickCustomizeTool
			Get
				Return Me.ownerTool
			End Get
		End Property

		Friend ReadOnly Property Toolbar() As UltraToolbar
			Get
				Return Me.ownerTool.Toolbar
			End Get
		End Property

		''' <summary>
		''' Preference order: the bumped toolbar's roots, then the toolbar picker roots if
		''' non-empty, otherwise a one-element array holding the owning toolbar.
		''' </summary>
		Friend ReadOnly Property RootToolbars() As UltraToolbar()
			Get
				' If there is a bumped tools toolbar then the root toolbar is the bumped tools toolbar
				' instance.
				'
				If Not (Me.bumpedToolbar Is Nothing) Then
					Return Me.bumpedToolbar.RootToolbars
				End If

				Dim roots As UltraToolbar() = Me.Toolbar.GetToolbarPickerRootToolbars()

				If Not (roots Is Nothing) AndAlso roots.Length > 0 Then
					Return roots
				Else
					' Always return the current toolbar.
					'
					Dim toolbars(0) As UltraToolbar
					toolbars(0) = Me.Toolbar
					Return toolbars
				End If
			End Get
		End Property

		''' <summary>
		''' Returns Size.Empty without a bumped toolbar. Otherwise the toolbar metrics plus 2 pixels
		''' each way, widened to at least the menu's inner width (base width minus both borders).
		''' </summary>
		Private Function CalculateDockAreaSizeHelper(ByVal baseSize As Size) As Size
			If Me.bumpedToolbar Is Nothing Then
				Return System.Drawing.Size.Empty
			End If

			Dim toolbarSize As Size = _
				Me.bumpedToolbar.GetMetrics(baseSize, System.Drawing.Size.Empty).Size

			' Accomodate for the anti-aliased corners.
			'
			toolbarSize.Height += 2
			toolbarSize.Width += 2

			' Make the width of the bumped tools control big enough. 
			'
			toolbarSize.Width = Math.Max( _
				baseSize.Width - _
				2 * Me.ToolbarsManager.Metrics.MenuBorderThickness, _
				toolbarSize.Width)

			Return toolbarSize
		End Function

		''' <summary>
		''' Contained controls are reparented before the dock area is hidden and disposed. The
		''' toolbar is recorded in the weak reference before its own Dispose.
		''' </summary>
		Private Sub DisposeBumpedToolbar()
			' Dispose the bumped tools dock area.
			'
			If Not (Me.bumpedDockArea Is Nothing) Then
				Me.bumpedDockArea.ReparentContainedControls(False)
				Me.bumpedDockArea.Hide()
				DirectCast(Me.bumpedDockArea, System.ComponentModel.Component).Dispose()
				Me.bumpedDockArea = Nothing
			End If

			' Dispose the bumped tools toolbar.
			'
			If Not (Me.bumpedToolbar Is Nothing) Then
				Me.disposedBumpedToolsToolbar = _
					New System.WeakReference(Me.bumpedToolbar)
				Me.bumpedToolbar.Dispose()
				Me.bumpedToolbar = Nothing
			End If
		End Sub

		''' <summary>
		''' If the active tool belongs to the bumped toolbar, it is deactivated first, so the
		''' manager does not keep an active tool from a toolbar about to be disposed.
		''' </summary>
		Private Sub PerformCleanup()
			If Not (Me.bumpedToolbar Is Nothing) AndAlso _
				Not (Me.ToolbarsManager.ActiveTool Is Nothing) AndAlso _
				Me.ToolbarsManager.ActiveTool.UltimateOwner Is Me.bumpedToolbar Then
				Me.ToolbarsManager.InternalSetActiveTool( _
					Nothing, False, False)
			End If
			Me.DisposeBumpedToolbar()
		End Sub

		''' <summary>
		''' The tools are cleared only if the old toolbar is still reachable; the weak reference is
		''' dropped in every case, so this runs at most once per disposal.
		''' </summary>
		Private Sub RemoveDisposedBumpedToolbarTools()
			If Not Nothing Is Me.disposedBumpedToolsToolbar Then
				If Me.disposedBumpedToolsToolbar.IsAlive Then
					Dim oldToolbar As UltraToolbar = TryCast(Me.disposedBumpedToolsToolbar.Target, UltraToolbar)
					If Not (oldToolbar Is Nothing) Then
						oldToolbar.Tools.ClearInternal()
					End If
				End If
				Me.disposedBumpedToolsToolbar = Nothing
			End If
		End Sub

	End Class

#Region "QuickCustomizeBumped2003UIElement Class"

	''' <summary>
	''' Draws a bitmap fetched from the toolbars manager for its toolbar.
	''' </summary>
	Public Class QuickCustomizeBumped2003UIElement
		Inherits ImageUIElementBase
		
#Region "Private Vars"

		Private toolbar As UltraToolbar = Nothing

#End Region

#Region "Constructor"

		Friend Sub New(ByVal parentElement As UIElement, ByVal toolbar As UltraToolbar)
			MyBase.New(parentElement)

			Me.toolbar = toolbar
		End Sub

#End Region

#Region "Base Class Overrides"

		Public Overrides Property Image() As System.Drawing.Image
			Get
				' Computed from the manager on every get rather than stored.
				Return Me.toolbar.ToolbarsManager.GetQuickCustomizeBumped2003Bitmap(Me.toolbar)
			End Get
			Set(ByVal Value As Image)
				' The image is read-only; any assignment throws NotSupportedException.
				Throw New System.NotSupportedException(SR.GetString("LE_V2_Exception_0"))
			End Set
		End Property

		Protected Overrides Function GetImageAttributes(ByRef drawParams As Infragistics.Win.UIElementDrawParams) As System.Drawing.Imaging.ImageAttributes

			' Magenta pixels are remapped to black and cyan pixels to white on top of the base
			' attributes.
			Dim imgAttribute As System.Drawing.Imaging.ImageAttributes = MyBase.GetImageAttributes(drawParams)

			'We need map black to the foreground and white to the background
			Dim Colors(1) As Imaging.ColorMap
			Colors(0) = New Imaging.ColorMap()
			Colors(0).NewColor = Color.Black
			Colors(0).OldColor = Color.Magenta
			Colors(1) = New Imaging.ColorMap()
			Colors(1).NewColor = Color.White
			Colors(1).OldColor = Color.Cyan
			imgAttribute.SetRemapTable(Colors)

			Return imgAttribute
		End Function

        ''' <summary>
        ''' Replaces the toolbar so an existing element can be reused for another toolbar.
        ''' </summary>
        Protected Friend Overloads Sub Initialize(ByVal toolbar As UltraToolbar)
            Me.toolbar = toolbar
        End Sub

#End Region

    End Class

#End Region

#Region "QuickCustomizePopupControl Class"

	Friend NotInheritable Class QuickCustomizePopupControl
		Inherits PopupControlBase

		' CTOR
		Friend Sub New(ByVal quickCustomizeAgent As QuickCustomizeAgent)
			MyBase.New(quickCustomizeAgent)
		End Sub

		Friend ReadOnly Property QuickCustomizeAgent() As QuickCustomizeAgent
			Get
				' TryCast yields Nothing if the agent passed to the base is not a
				' QuickCustomizeAgent.
				Return TryCast(Me.MenuAgent, QuickCustomizeAgent)
			End Get
		End Property

		' Overridden for the fancy animation effects.
		'
		Protected Friend Overrides ReadOnly Property SupportsAnimation() As Boolean
			Get
				Return True
			End Get
		End Property

		Friend ReadOnly Property Toolbar() As UltraToolbar
			Get
				Return Me.QuickCustomizeAgent.Toolbar
			End Get
		End Property

		Friend ReadOnly Property UIElement() As QuickCustomizePopupControlUIElement
			Get
				Return TryCast(Me.GetControlUIElement(), QuickCustomizePopupControlUIElement)
			End Get
		End Property

        ''' <summary>
        ''' Creates the main element on the first call and returns the same instance afterwards; the
        ''' UIElement property casts this result.
        ''' </summary>
        Protected Friend Overrides Function GetControlUIElement() As ControlUIElementBase
            If mainElement Is Nothing Then
                mainElement = New QuickCustomizePopupControlUIElement(Me)
            End If

            Return mainElement
        End Function

#Region "Private Vars"

        Private mainElement As QuickCustomizePopupControlUIElement = Nothing

#End Region


    End Class

#End Region

#End If

End Namespace
