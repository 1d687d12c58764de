Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinTabbedMdi

	' /// <summary>
	' /// Control used to display a <see cref="MdiTabGroup"/>
	' /// </summary>
	<DefaultProperty("TabGroup"), ToolboxItem(False)> _
	Public Class MdiTabGroupControl
		Inherits UltraControlBase
		Implements ILayoutItem

		#Region "Constructor"

		' /// <summary>
		' /// Initializes a new <see cref="MdiTabGroupControl"/>
		' /// </summary>
		' /// <param name="tabGroup">The <see cref="MdiTabGroup"/> associated with the Control</param>
        Public Sub New(ByVal tabGroup As MdiTabGroup)
            ' With no IUltraControl, ControlUIElement uses the one-argument element constructor,
            ' which resolves appearances through this control itself.
            Me.New(tabGroup, Nothing)
        End Sub

		' /// <summary>
		' /// Initializes a new <see cref="MdiTabGroupControl"/>
		' /// </summary>
		' /// <param name="tabGroup">The <see cref="MdiTabGroup"/> that this Control represents</param>
		' /// <param name="ultraControl">The <see cref="IUltraControl"/> associated with the Control</param>
		Public Sub New(ByVal tabGroup As MdiTabGroup, ByVal ultraControl As IUltraControl)
			' IUltraControl is needed for appearance resolution
			Me._tabGroup = tabGroup

			Me.ultraControl = ultraControl

			' Selectable is turned off and the control repaints on every resize.
			MyBase.SetStyle(ControlStyles.Selectable, False)
			MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
			' The third Draw argument in OnPaint is derived from this style, so it is True while
			' double buffering stays off.
			MyBase.SetStyle(ControlStyles.DoubleBuffer, False)
		End Sub

#End Region ' Constructor

#Region "Base Class Overrides"

#Region "ControlUIElement"

		Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
			Get
				' The element is created once and reused until Dispose releases it.
				If Me._controlUIElement Is Nothing Then
					If Me.ultraControl Is Nothing Then
						Me._controlUIElement = New MdiTabGroupControlUIElement(Me)
					Else
						Me._controlUIElement = New MdiTabGroupControlUIElement(Me, Me.ultraControl)
					End If
				End If

				Return Me._controlUIElement
			End Get
		End Property

#End Region 'ControlUIElement

		' Mnemonics are routed to the manager of the tab group.
		'
		Protected Overrides Function ProcessMnemonic(ByVal [character] As Char) As Boolean
			' Mnemonics are ignored while the control is disabled or hidden. Otherwise the manager
			' decides whether the character is handled.
			If False = MyBase.Enabled OrElse False = MyBase.Visible Then
				Return False
			End If

			Dim tabGroup As MdiTabGroup = Me.TabGroup

			If tabGroup Is Nothing OrElse tabGroup.Disposed OrElse tabGroup.Manager Is Nothing OrElse False = tabGroup.Manager.UseMnemonics Then
				Return False
			End If

			Return tabGroup.Manager.ProcessMnemonic([character], tabGroup)
		End Function

		Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
            ' If we're updating we shouldn't paint because an update could have changed the size of 
            ' the elements being painted - namely the splitter element.
            If Me.IsUpdating Then
                Return
            End If

			' Check to make sure the TabGroup hasn't been disposed or removed from the manager
			Dim manager As UltraTabbedMdiManager = If(Me.TabGroup Is Nothing, Nothing, Me.TabGroup.Manager)

			If Not manager Is Nothing Then
                ' If the manager is being updated, then we shouldn't paint because
                ' some of it's properties could have changed - specifically the
                ' alpha blending properties.
                '
                If True = manager.IsUpdating Then
                    Return
                End If

                Me.ControlUIElement.Draw(pe.Graphics, _
                                         pe.ClipRectangle, _
                                         Not MyBase.GetStyle(ControlStyles.DoubleBuffer), _
                                         manager.AlphaBlendMode)
                ' Returning here keeps the base OnPaint from painting over the element.
                Return
			End If

			MyBase.OnPaint(pe)
		End Sub

		' Clean up any resources being used.
		'
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' The element is only released on an explicit dispose, not during finalization.
			If disposing Then
				If Not Me._controlUIElement Is Nothing Then
					Me._controlUIElement.Dispose()
					Me._controlUIElement = Nothing
				End If
			End If

			MyBase.Dispose(disposing)
		End Sub

#End Region ' Base Class Overrides

#Region "Properties"

		' /// <summary>
		' /// Returns the <see cref="MdiTabGroup"/> associated with this instance. 
		' /// </summary>
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property TabGroup() As MdiTabGroup
			Get
				Return Me._tabGroup
			End Get
		End Property

#End Region 'Properties

#Region "Accessibility related code"
		' /// <summary>
		' /// Override of CreateAccessibilityInstance for the MdiTabGroupControl
		' /// </summary>
		' /// <returns>Instance of AccessibleObject (MdiTabGroupControlAccessibleObject)</returns>
		Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
			Return New MdiTabGroupControlAccessibleObject(Me)
		End Function

		Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Integer)
			' No notification is sent without a window handle or while the control is being torn
			' down.
			If Me.IsDisposed OrElse Me.Disposing OrElse Not Me.IsHandleCreated Then
				Return
			End If

			' make sure we dont fire focus event on the control if it does not have the focus
			' we need this to make sure that when a child object receives the focus the control
			' does not also report that it has gotten the focus
			If (accEvent = AccessibleEvents.Focus AndAlso Not Me.Focused) Then
				Return
			End If

			' Call into the base class so we will be API compliant with base class
			Me.AccessibilityNotifyClients(accEvent, childID)
		End Sub

		' /// <summary>
		' /// MdiTabGroupControlAccessibleObject is derived from UltraControlAccessibleObject (which in turn is derived from System.Windows.Forms.AccessibleObject)
		' /// </summary>
		' /// <remarks>The object is exposed via <see cref="MdiTabGroupControl.CreateAccessibilityInstance"/> .</remarks>
		Protected Class MdiTabGroupControlAccessibleObject
			Inherits UltraControlBase.UltraControlAccessibleObject

			Private _mdiTabGroupControl As MdiTabGroupControl

			Public Sub New(ByVal mdiTabGroupControl As MdiTabGroupControl)
				MyBase.New(mdiTabGroupControl)
				Me._mdiTabGroupControl = mdiTabGroupControl
			End Sub

			Public Overrides ReadOnly Property Bounds() As Rectangle
				Get
					Return MyBase.Bounds
				End Get
			End Property

            Public Overloads Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
				' trifling error check
				If index < 0 OrElse index >= Me.GetChildCount() Then
					Return Nothing
				End If

                Dim tab As MdiTab
				If index < Me.MdiTabGroupControl.TabGroup.Tabs.Count Then
					tab = Me.MdiTabGroupControl.TabGroup.Tabs(index)
					If (tab Is Nothing) Then
						Return Nothing
					End If

					Return tab.AccessibilityObject
				Else
					index -= Me.MdiTabGroupControl.TabGroup.Tabs.Count

                    If index < MyBase.GetChildCount() Then
                        Return MyBase.GetChild(index)
                    End If

                    index -= MyBase.GetChildCount()

                    ' GetChildCount allows for the scroll button if applicable.
                    ' We don't really want to return non-existant elements, 
                    ' although there maybe a close button if we're looking for 
                    ' the scroll button.
                    '
                    Dim buttonTypes As Infragistics.Win.UltraWinTabs.ScrollButtonTypes = _mdiTabGroupControl.TabGroup.TabManager.ScrollButtonTypesResolved

                    ' With no scroll buttons the close button takes the first index after the base
                    ' children.
                    If buttonTypes <> Infragistics.Win.UltraWinTabs.ScrollButtonTypes.None Then

                        If index = 0 Then
                            Dim elem As TabScrollButtonUIElement = DirectCast(Me.MdiTabGroupControl.ControlUIElement.GetDescendant(GetType(TabScrollButtonUIElement)), TabScrollButtonUIElement)

                            If elem IsNot Nothing Then
                                Return elem.AccessibilityInstance
                            End If
                        ElseIf index = 1 Then
                            Dim elem As TabCloseButtonUIElement = DirectCast(_mdiTabGroupControl._controlUIElement.GetDescendant(GetType(TabCloseButtonUIElement)), TabCloseButtonUIElement)

                            If elem IsNot Nothing Then
                                Return elem.AccessibilityInstance
                            End If
                        End If
                    Else
                        If index = 0 Then
                            Dim elem As TabCloseButtonUIElement = DirectCast(_mdiTabGroupControl._controlUIElement.GetDescendant(GetType(TabCloseButtonUIElement)), TabCloseButtonUIElement)

                            If elem IsNot Nothing Then
                                Return elem.AccessibilityInstance
                            End If
                        End If

                    End If
                End If

                Return Nothing
            End Function

            Public Overloads Overrides Function GetChildCount() As Integer
                ' This count must follow the same layout as GetChild, or indices will map to the
                ' wrong objects.
                Dim numChildren As Integer = Me.MdiTabGroupControl.TabGroup.Tabs.Count + MyBase.GetChildCount()

                Dim buttonTypes As Infragistics.Win.UltraWinTabs.ScrollButtonTypes = _mdiTabGroupControl.TabGroup.TabManager.ScrollButtonTypesResolved

                If buttonTypes <> Infragistics.Win.UltraWinTabs.ScrollButtonTypes.None Then
                    numChildren += 1
                End If

                If Me.MdiTabGroupControl.TabGroup.SettingsResolved.ShowCloseButton Then
                    numChildren += 1
                End If

                Return numChildren
            End Function

			Public Overrides Function GetFocused() As AccessibleObject
				' If the control doesn't even have focus then return null.
				' Otherwise return the accessibility object of the manager's active tab.
				'
				If Me.MdiTabGroupControl.Focused Then
					' Focus reports the manager's active tab rather than a tab looked up in this
					' group.
					Dim activeTab As MdiTab = Me.MdiTabGroupControl.TabGroup.Manager.ActiveTab
					If activeTab IsNot Nothing Then
						Return activeTab.AccessibilityObject
					End If
				End If

				Return Nothing
			End Function

			Public Overrides Function GetSelected() As AccessibleObject
                ' Call into the tab manager's SelectedTabItem property and return its accessibility object from that.
                '
                If (Me._mdiTabGroupControl.TabGroup.TabManager.SelectedTabItem IsNot Nothing) Then
                    Return Me._mdiTabGroupControl.TabGroup.TabManager.SelectedTabItem.AccessibilityObject
                End If

                Return Nothing
            End Function

			Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
				Dim accObj As AccessibleObject = MyBase.HitTest(x, y)

				' A hit found by the base on anything other than this object is returned as it is.
				' Only hits on the control itself go to the element tree.
				If accObj IsNot Me Then
					Return accObj
				End If

                Dim element As UIElement = Me._mdiTabGroupControl.ControlUIElement
                If element Is Nothing Then
                    Return Nothing
                End If

                Return element.HitTest(x, y)
			End Function

			Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
				Return MyBase.Navigate(navdir)
			End Function

			Public Overrides ReadOnly Property Role() As AccessibleRole
				Get
					' An AccessibleRole set on the control wins, and the default role is reported
					' as PageTabList.
					If Me._mdiTabGroupControl.AccessibleRole <> AccessibleRole.Default Then
						Return MyBase.Role
					End If

					Return AccessibleRole.PageTabList
				End Get
			End Property

			Public Overrides ReadOnly Property State() As AccessibleStates
				Get
					Dim states As AccessibleStates = 0
					' A disabled control is only Unavailable. Focusable and Invisible apply only
					' when it is enabled.
					If False = Me._mdiTabGroupControl.Enabled Then
						states = states Or AccessibleStates.Unavailable
					Else
						If True = Me._mdiTabGroupControl.Visible Then
							states = states Or AccessibleStates.Focusable
							' focusability
							If Me._mdiTabGroupControl.Focused Then
								states = states Or AccessibleStates.Focused
							End If
						Else
							states = states Or AccessibleStates.Invisible
						End If
					End If

					' Empty bounds add Offscreen whatever the other states are.
					If Me.Bounds.IsEmpty Then
						states = states Or AccessibleStates.Offscreen
					End If

					Return states
				End Get
			End Property

            Public ReadOnly Property MdiTabGroupControl() As MdiTabGroupControl
				Get
                    Return Me._mdiTabGroupControl
				End Get
			End Property

		End Class

#End Region 'Accessibility related code

#Region "Private Members"

		' The UIElement associated with this control.
		Private _controlUIElement As MdiTabGroupControlUIElement = Nothing

		' The MdiTabGroup associated with this control.
		Private _tabGroup As MdiTabGroup = Nothing

		Private ultraControl As IUltraControl = Nothing

#End Region ' Private Members

#Region "ILayoutItem implementation"

		''' <summary>
		''' These members always report an invisible, zero-sized item, so layouts built on
		''' UIElements skip this control.
		''' </summary>
		Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements Infragistics.Win.Layout.ILayoutItem.IsVisible
			Get
				' Always return false, as layout systems within Infragistics 
				' assemblies only support layout items that are UIElements
				Return False
			End Get
		End Property
		Private ReadOnly Property ILayoutItem_MinimumSize() As System.Drawing.Size Implements Infragistics.Win.Layout.ILayoutItem.MinimumSize
			Get
				' Always return an empty Size as layout systems within Infragistics 
				' assemblies only support layout items that are UIElements
				Return System.Drawing.Size.Empty
			End Get
		End Property
		Private ReadOnly Property ILayoutItem_PreferredSize() As System.Drawing.Size Implements Infragistics.Win.Layout.ILayoutItem.PreferredSize
			Get
				' Always return an empty Size as layout systems within Infragistics 
				' assemblies only support layout items that are UIElements
				Return System.Drawing.Size.Empty
			End Get
		End Property

#End Region 'ILayoutItem implementation

	End Class

#Region "MdiTabGroupControlUIElement Class"

	Public Class MdiTabGroupControlUIElement
		Inherits Infragistics.Win.ControlUIElementBase

		Public Sub New(ByVal tabGroupControl As MdiTabGroupControl)
            Me.New(tabGroupControl, tabGroupControl)
		End Sub

		Public Sub New(ByVal tabGroupControl As MdiTabGroupControl, ByVal ultraControl As Infragistics.Win.IUltraControl)
			MyBase.New(tabGroupControl, ultraControl)
		End Sub


		Private ReadOnly Property TabGroupControl() As MdiTabGroupControl
			Get
				Return TryCast(Me.Control, MdiTabGroupControl)
			End Get
		End Property

		Private ReadOnly Property TabGroupElement() As UIElement
			Get
				' The tab area is created once, and only when a tab group exists. Until then the
				' property stays Nothing and no children are positioned.
				If Me._tabGroupElement Is Nothing AndAlso Not Me.TabGroupControl.TabGroup Is Nothing Then
					Me._tabGroupElement = Me.TabGroupControl.TabGroup.TabManager.CreateTabAreaUIElement(Me)
				End If

				Return Me._tabGroupElement
			End Get
		End Property

		''' <summary>
		''' The getter always reports RaisedSoft, whatever value was assigned.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				Return Infragistics.Win.UIElementBorderStyle.RaisedSoft
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Dim tabGroup As MdiTabGroup = Me.TabGroupControl.TabGroup

				' 0 means no border sides when there is no group or manager.
				If tabGroup Is Nothing OrElse tabGroup.Manager Is Nothing Then
					Return 0
				End If

                Return tabGroup.Manager.TabGroupManager.GetTabGroupBorderSide(tabGroup)
			End Get
		End Property

		Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
			' Get the resolved appearance to determine border color
			Dim appearance As AppearanceData = Nothing
			Dim requestedProps As AppearancePropFlags = AppearancePropFlags.BorderColor Or AppearancePropFlags.BorderColor3DBase

            ' Border colours come from the manager's splitter appearance.
            TabGroupControl.TabGroup.Manager.ResolveSplitterAppearance(appearance, requestedProps)

            drawParams.DrawBorders(Me.BorderStyle, _
                                   Me.BorderSides, _
                                   appearance.BorderColor, _
                                   appearance.BorderColor3DBase, _
                                   Me.Rect, _
                                   drawParams.InvalidRect)
		End Sub

		Protected Overrides Sub PositionChildElements()
			' Children are rebuilt on every layout pass, and the tab area fills the space inside
			' the borders.
			Me.ChildElements.Clear()

			If Me.TabGroupElement Is Nothing Then
				Return
			End If

			Me.TabGroupElement.Rect = Me.RectInsideBorders
			Me.ChildElements.Add(Me.TabGroupElement)
		End Sub

		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean
			' The base handling runs first and its result is returned unchanged.
			Dim ret As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

			' If the mouse was clicked, but our MdiTabGroup isn't active
			' then activate it.
			'
			If Me.Enabled AndAlso e.Button = MouseButtons.Left Then
				Dim group As MdiTabGroup = If(Me.TabGroupControl Is Nothing, Nothing, Me.TabGroupControl.TabGroup)
				Dim manager As UltraTabbedMdiManager = If(group Is Nothing, Nothing, group.Manager)

				' A left click only activates the selected tab when this group is not already
				' active and that tab can be activated.
				If Not manager Is Nothing AndAlso manager.ActiveTabGroup IsNot group AndAlso (group.HasTabs AndAlso Not group.SelectedTab Is Nothing AndAlso group.SelectedTab.CanActivate) Then
					group.SelectedTab.Activate()
				End If
			End If

			Return ret
		End Function

		Private _tabGroupElement As UIElement = Nothing
	End Class


#End Region 'MdiTabGroupControlUIElement Class

End Namespace
