Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinDock.Menus

	''' <summary>
	''' Obsolete owner-drawn menu item. Colours, fonts and alignment are resolved in layers from the
	''' item's own appearances and from the UltraContextMenuManager that hosts it. When no manager
	''' is found, built-in system-colour defaults apply.
	''' </summary>
	<ToolboxItem(False), _
	Obsolete("This class is obsolete. Use the Infragistics.Win.IGMenuItem class instead")> _
	Public Class UltraMenuItem
		Inherits MenuItem

		Private appearanceHolder As AppearanceHolder
		Private checkedAppearanceHolder As AppearanceHolder
		Private selectedAppearanceHolder As AppearanceHolder

		Private subObjectPropChangeHandlerValue As SubObjectPropChangeEventHandler

		Private tagValue As Object

		''' <summary>
		''' Constructor. Sets the OwnerDraw property to true.
		''' </summary>
		Public Sub New()
			' Every constructor sets OwnerDraw after the base constructor runs. Without it,
			' OnMeasureItem and OnDrawItem are never called and the XP look is lost.
			Me.OwnerDraw = True
		End Sub

		''' <summary>
		''' Constructor. Sets the OwnerDraw property to true.
		''' </summary>
		Public Sub New(ByVal mergeType As MenuMerge, ByVal mergeOrder As Integer, ByVal shortcut As Shortcut, ByVal [text] As String, ByVal onClick As EventHandler, ByVal onPopup As EventHandler, ByVal onSelect As EventHandler, ByVal items As MenuItem())
			MyBase.New(mergeType, mergeOrder, shortcut, [text], onClick, onPopup, onSelect, items)
			Me.OwnerDraw = True
		End Sub

		''' <summary>
		''' Constructor. Sets the OwnerDraw property to true.
		''' </summary>
		Public Sub New(ByVal [text] As String)
			MyBase.New([text])
			Me.OwnerDraw = True
		End Sub

		''' <summary>
		''' Constructor. Sets the OwnerDraw property to true.
		''' </summary>
		Public Sub New(ByVal [text] As String, ByVal onClick As EventHandler)
			MyBase.New([text], onClick)
			Me.OwnerDraw = True
		End Sub

		''' <summary>
		''' Constructor. Sets the OwnerDraw property to true.
		''' </summary>
		Public Sub New(ByVal [text] As String, ByVal onClick As EventHandler, ByVal shortcut As Shortcut)
			MyBase.New([text], onClick, shortcut)
			Me.OwnerDraw = True
		End Sub

		''' <summary>
		''' Constructor. Sets the OwnerDraw property to true.
		''' </summary>
		Public Sub New(ByVal [text] As String, ByVal items As MenuItem())
			MyBase.New([text], items)
			Me.OwnerDraw = True
		End Sub

		''' <summary>
		''' CloneMenu is used to clone a menu item.
		''' </summary>
		''' <returns></returns>
		Public Overrides Function CloneMenu() As MenuItem
			' The parameterless constructor is used so the clone also gets OwnerDraw set.
			' CloneMenu(Me) then copies the MenuItem state from this item.
			Dim clone As New UltraMenuItem()
			clone.CloneMenu(Me)
			Return clone
		End Function

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				Me.ReleaseHolder(Me.appearanceHolder)
				Me.ReleaseHolder(Me.checkedAppearanceHolder)
				Me.ReleaseHolder(Me.selectedAppearanceHolder)
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private Sub ReleaseHolder(ByVal holder As AppearanceHolder)
			If holder IsNot Nothing Then
				RemoveHandler holder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				holder.Reset()
			End If
		End Sub

		''' <summary>
		''' Raises the OnMeasureItem event. 
		''' </summary>
		''' <param name="e"></param>
		Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
			' The base call raises the MeasureItem event first. When DrawMenuItem is True, any
			' size set by handlers is then overwritten below.
			MyBase.OnMeasureItem(e)

			' Only stuff our sizes if we need to. Otherwise keep base behavior
			'
			If Not Me.DrawMenuItem Then
				Return
			End If

			Dim menuItemSize As Size
			Dim currentStyle As MenuStyle = Me.Style

			' Get the XP item size
			menuItemSize = Me.GetXPItemSize(e, Me.IsBottomItem(e.Index))

			' Set the itemheight and itemwidth
			e.ItemHeight = menuItemSize.Height
			e.ItemWidth = menuItemSize.Width
		End Sub

		''' <summary>
		''' Raises the OnDrawItem event.
		''' </summary>
		''' <param name="e"></param>
		Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
			MyBase.OnDrawItem(e)

			' Only draw new item if we need to. Otherwise keep base behavior.
			'
			If Not Me.DrawMenuItem Then
				Return
			End If

			Dim currentStyle As MenuStyle = Me.Style

			' The bottom flag must be computed the same way here as in OnMeasureItem, or the drawn
			' height will not match the measured height.
			Me.DrawXPItem(e, Me.IsBottomItem(e.Index))
		End Sub

		''' <summary>
		''' Returns or sets the appearance for the item.
		''' </summary>
		<LocalizedDescription("LD_UltraMenuItem_P_Appearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' The holder is created once, on first access, and the shared change handler is
				' attached only at that point. This means a holder is never subscribed twice.
				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder()

					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' Collection is reassigned on every access because the manager only becomes
				' reachable once the item sits inside an UltraContextMenu. Until then, Appearances
				' returns Nothing.
				Me.appearanceHolder.Collection = Me.Appearances
				Return Me.appearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Assignment is skipped only when the holder already holds this exact instance. A
				' new holder, an empty holder or a different value always goes through.
				If Me.appearanceHolder Is Nothing OrElse _
				Not Me.appearanceHolder.HasAppearance OrElse _
				Value IsNot Me.appearanceHolder.Appearance Then

					If Me.appearanceHolder Is Nothing Then
						Me.appearanceHolder = New AppearanceHolder()

						AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.appearanceHolder.Collection = Me.Appearances
					Me.appearanceHolder.Appearance = Value

				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if the object has an appearance instance.
		''' </summary>	
		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Returns whether the Appearance property should be serialized
		''' </summary>
		''' <returns></returns>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the appearance.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			If Me.HasAppearance Then
				Me.appearanceHolder.Reset()
			End If
		End Sub

		''' <summary>
		''' Returns or sets the checkedappearance for the item.
		''' </summary>
		<LocalizedDescription("LD_UltraMenuItem_P_CheckedAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property CheckedAppearance() As AppearanceBase
			Get
				If Me.checkedAppearanceHolder Is Nothing Then
					Me.checkedAppearanceHolder = New AppearanceHolder()

					AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.checkedAppearanceHolder.Collection = Me.Appearances
				Return Me.checkedAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				If Me.checkedAppearanceHolder Is Nothing OrElse _
				Not Me.checkedAppearanceHolder.HasAppearance OrElse _
				Value IsNot Me.checkedAppearanceHolder.Appearance Then

					If Me.checkedAppearanceHolder Is Nothing Then
						Me.checkedAppearanceHolder = New AppearanceHolder()

						AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.checkedAppearanceHolder.Collection = Me.Appearances
					Me.checkedAppearanceHolder.Appearance = Value
				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if the object has an Checked appearance instance.
		''' </summary>	
		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCheckedAppearance() As Boolean
			Get
				Return Me.checkedAppearanceHolder IsNot Nothing AndAlso Me.checkedAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Returns whether the Appearance property should be serialized
		''' </summary>
		''' <returns></returns>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeCheckedAppearance() As Boolean
			Return Me.HasCheckedAppearance AndAlso Me.checkedAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the CheckedAppearance.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCheckedAppearance()
			If Me.HasCheckedAppearance Then
				Me.checkedAppearanceHolder.Reset()
			End If
		End Sub

		'
		' Protected methods and properties.
		'

		''' <summary>
		''' Returns the collection of UltraAppearances from the UltraContextMenuManager.
		''' </summary>
		Protected ReadOnly Property Appearances() As AppearancesCollection
			Get
				' Nothing here means the item is not hosted by an UltraContextMenu, for example a
				' main-menu item or an item not yet added.
				Dim menuManager As UltraContextMenuManager = Me.GetUltraContextMenu

				' Return Nothing if the UltraContextMenuManager has not yet been found
				' for the context menu parent.
				'
				If menuManager IsNot Nothing Then
					Return menuManager.Appearances
				Else
					Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Returns or sets the appearance for the selected item.
		''' </summary>
		<LocalizedDescription("LD_UltraMenuItem_P_SelectedAppearance"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SelectedAppearance() As AppearanceBase
			Get
				If Me.selectedAppearanceHolder Is Nothing Then
					Me.selectedAppearanceHolder = New AppearanceHolder()

					AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.selectedAppearanceHolder.Collection = Me.Appearances
				Return Me.selectedAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				If Me.selectedAppearanceHolder Is Nothing OrElse _
				Not Me.selectedAppearanceHolder.HasAppearance OrElse _
				Value IsNot Me.selectedAppearanceHolder.Appearance Then

					If Me.selectedAppearanceHolder Is Nothing Then
						Me.selectedAppearanceHolder = New AppearanceHolder()

						AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.selectedAppearanceHolder.Collection = Me.Appearances
					Me.selectedAppearanceHolder.Appearance = Value

				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if the object has a selected appearance instance.
		''' </summary>
		<Browsable(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasSelectedAppearance() As Boolean
			Get
				Return Me.selectedAppearanceHolder IsNot Nothing AndAlso Me.selectedAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Returns whether the Appearance property should be serialized
		''' </summary>
		''' <returns></returns>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeSelectedAppearance() As Boolean
			Return Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the selected appearance.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedAppearance()
			If Me.HasSelectedAppearance Then
				Me.selectedAppearanceHolder.Reset()
			End If
		End Sub

		''' <summary>
		''' Resolves a menu item's appearance.
		''' </summary>
		''' <param name="isSelected"></param>
		''' <param name="appearance"></param>
		Public Sub ResolveAppearance(ByVal isSelected As Boolean, _
				ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			'
			' This method resolves the effective appearance for the ui element.  It
			' enters each resolver with only those properties that have not
			' yet been resolved. It will limit each resolver to only the
			' properties that are still unresolved. If a particular property
			' has been previously resolved it will be skipped.
			'
			' Likewise, each resolver updates what has not been unresolved
			' upon exit, so in essence, it is a progressive process. This
			' allows us to use as few calls as possible to get a fully
			' resolved appearance.
			'
			' Order of resolution.
			'
			' 1) Get app from the context menu manager object's selected appearance
			'    property if we are selected
			' 2) If we are the default item then get app from the context menu manager
			'    object's defaultitem appearance property
			' 3) If we are checked, get app from the menuitem's checked appearance,
			'    then from the contextmenumanager's checked appearance
			' 4) Get the appopriate app from the menu item
			' 5) Get app from the context menu manager object's item appearance property
			' 6) Get app from the context menumanager's generic appearance
			'

			Dim menuManager As UltraContextMenuManager = Me.GetUltraContextMenu

			' Get the appearance from the selected appearance object if appropriate.
			'
			If isSelected Then

				' 1A) If we are in the selected state resolve using the app instance from this menuitem
				' (if any )
				If Me.HasSelectedAppearance Then
					Me.SelectedAppearance.MergeData(appearance, requestedProps)
				End If

				' 1B) Get the appearance from the ContextMenuManager object's selectedappearance
				If menuManager IsNot Nothing AndAlso menuManager.HasSelectedAppearance Then
					menuManager.SelectedAppearance.MergeData(appearance, requestedProps)
				End If

				' The system highlight colours are only a fallback for a selected item. Clearing
				' the flag means the checked, item and manager layers resolved afterwards cannot
				' override the selection colours.
				If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso _
				 0 <> (requestedProps And AppearancePropFlags.BackColor) Then
					appearance.BackColor = SystemColors.Highlight
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If

				If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) AndAlso _
				 0 <> (requestedProps And AppearancePropFlags.ForeColor) Then
					appearance.ForeColor = SystemColors.HighlightText
					requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
				End If
			End If

			' 2) Get the default item appearance from the manager appearance collection
			' if we are the default item.
			If Me.DefaultItem Then
				If menuManager IsNot Nothing AndAlso menuManager.HasDefaultItemAppearance Then
					menuManager.DefaultItemAppearance.MergeData(appearance, requestedProps)
				End If

				' A default item is bold unless an earlier layer already decided FontBold. That
				' earlier layer can be the selected appearances or the manager's default-item
				' appearance.
				If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) AndAlso _
				0 <> (requestedProps And AppearancePropFlags.FontBold) Then

					appearance.FontData.Bold = DefaultableBoolean.True
					requestedProps = requestedProps And Not AppearancePropFlags.FontBold
				End If
			End If

			' 3A) Get the appearance from the Checked appearance object if appropriate.
			If Me.Checked Then
				' The item's own checked appearance is merged before the manager's, so item
				' settings win for any property both of them set.
				If Me.HasCheckedAppearance Then
					Me.CheckedAppearance.MergeData(appearance, requestedProps)
				End If

				If menuManager IsNot Nothing AndAlso menuManager.HasCheckedAppearance Then
					menuManager.CheckedAppearance.MergeData(appearance, requestedProps)
				End If
			End If

			' 4) Get the appearance from the UltraMenuItem's appearance if set.
			If Me.HasAppearance Then
				Me.Appearance.MergeData(appearance, requestedProps)
			End If

			' 5) Get the appearance from the ContextMenuManager objects' menuitem collection
			If menuManager IsNot Nothing AndAlso menuManager.HasItemAppearance Then
				menuManager.ItemAppearance.MergeData(appearance, requestedProps)
			End If

			' 6) Get the appearance from the UltraContextMenuManager object's general appearance collection
			If menuManager IsNot Nothing AndAlso menuManager.HasAppearance Then
				menuManager.Appearance.MergeData(appearance, requestedProps)
			End If

			'
			' Set the default values for any properties not yet resolved.
			'
			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) AndAlso _
			   0 <> (requestedProps And AppearancePropFlags.TextHAlign) Then
				appearance.TextHAlign = HAlign.Left
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) AndAlso _
			 0 <> (requestedProps And AppearancePropFlags.TextVAlign) Then
				appearance.TextVAlign = VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) AndAlso _
			 0 <> (requestedProps And AppearancePropFlags.ImageHAlign) Then
				appearance.ImageHAlign = HAlign.Left
				requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) AndAlso _
			 0 <> (requestedProps And AppearancePropFlags.ImageVAlign) Then
				appearance.ImageVAlign = VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) AndAlso _
			 0 <> (requestedProps And AppearancePropFlags.ForeColor) Then
				appearance.ForeColor = SystemColors.MenuText
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) AndAlso _
			 0 <> (requestedProps And AppearancePropFlags.ForeColorDisabled) Then
				appearance.ForeColorDisabled = SystemColors.GrayText
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
			End If
		End Sub

		''' <summary>
		''' Returns the SubObjectPropChangeEventHandler used for listening
		''' to changes to the appearance objects.
		''' </summary>
		Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
			Get
				' A single delegate instance is cached so that all three appearance holders share
				' the same handler.
				If Me.subObjectPropChangeHandlerValue Is Nothing Then
					Me.subObjectPropChangeHandlerValue = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChange)
				End If
				Return Me.subObjectPropChangeHandlerValue
			End Get
		End Property

		''' <summary>
		''' Returns or sets the collection of menu items within this UltraMenuItem.
		''' </summary>
		<EditorAttribute(GetType(Infragistics.Win.UltraWinDock.Menus.Design.UltraMenuItemCollectionEditor), GetType(System.Drawing.Design.UITypeEditor)), _
		Browsable(True), _
		LocalizedDescription("LD_UltraMenuItem_P_System.Windows.Forms.Menu.MenuItemCollection"), _
		LocalizedCategory("LC_Collections"), _
		ListBindable(False)> _
		Public Shadows ReadOnly Property MenuItems() As Menu.MenuItemCollection
			Get
				Return MyBase.MenuItems
			End Get
		End Property

		''' <summary>
		''' Returns the style of the parent menu.
		''' </summary>
		Protected ReadOnly Property Style() As MenuStyle
			Get
				Dim menuManager As UltraContextMenuManager = Me.GetUltraContextMenu

				If menuManager IsNot Nothing Then
					Return menuManager.Style
				Else
					' With no manager, the style falls back to OfficeXP, which also selects the XP
					' separator and image-area sizes.
					Return Infragistics.Win.UltraWinDock.Menus.MenuStyle.OfficeXP
				End If
			End Get
		End Property

		Protected Overridable ReadOnly Property SeparatorSize() As Size
			Get
				Dim currentStyle As MenuStyle = Me.Style

				Select Case currentStyle
					Case MenuStyle.OfficeXP
						' Separators use a fixed height per style: 3 px for OfficeXP, 10 px for
						' Office2000 and 8 px otherwise. The 2 px width never widens the menu,
						' because the widest item sets the menu width.
						Return New Size(2, 3)

					Case MenuStyle.Office2000
						Return New Size(2, 10)
					Case Else
						Return New Size(2, 8)
				End Select
			End Get
		End Property

		Protected ReadOnly Property IsSeparator() As Boolean
			Get
				' Only text that is exactly "-" counts as a separator. " -" or "--" is drawn as a
				' normal item.
				Return (Me.Text = "-")
			End Get
		End Property

		Protected ReadOnly Property IsRightToLeft() As Boolean
			Get
				' The contextmenu's righttoleft takes priority over
				' the mainmenu's
				'
				Dim cmenu As ContextMenu = Me.GetContextMenu
				' Inside a context menu, that menu's setting decides alone. A main menu set to
				' RightToLeft.Yes is ignored even when the context menu is set to No.
				If cmenu IsNot Nothing Then
					If cmenu.RightToLeft = RightToLeft.Yes Then
						Return True
					End If
					Return False
				End If

				Dim mmenu As MainMenu = Me.GetMainMenu
				If mmenu IsNot Nothing AndAlso mmenu.RightToLeft = RightToLeft.Yes Then
					Return True
				End If
				Return False
			End Get
		End Property

		''' <summary>
		''' Overriders returning False keep the base sizing and drawing. The custom XP measuring and
		''' painting is then skipped after the base handlers run.
		''' </summary>
		Protected Overridable ReadOnly Property DrawMenuItem() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected ReadOnly Property RequiresArrowArea() As Boolean
			Get
				Return Me.MenuItems.Count > 0
			End Get
		End Property

		Protected ReadOnly Property ArrowAreaWidth() As Integer
			Get
				' The 16 px arrow area is reserved whenever any child exists, even when all
				' children are hidden.
				Return If(Me.RequiresArrowArea, 16, 0)
			End Get
		End Property

		Protected Overridable ReadOnly Property PreTextSpace() As Integer
			Get
				Return 8
			End Get
		End Property

		Protected Overridable ReadOnly Property ShortcutString() As String
			Get
				Return Infragistics.Win.Utilities.GetLocalizedShortcutString(Me.Shortcut)
			End Get
		End Property

		Protected Overridable ReadOnly Property ShowShortcutResolved() As Boolean
			Get
				Dim menuManager As UltraContextMenuManager = Me.GetUltraContextMenu

				' A manager with ShowShortcuts off hides shortcuts for every item. Otherwise the
				' item must both show its shortcut and have one assigned.
				If menuManager IsNot Nothing AndAlso Not menuManager.ShowShortcuts Then
					Return False
				End If

				Return (Me.ShowShortcut AndAlso Me.Shortcut <> Shortcut.None)
			End Get
		End Property

		''' <summary>
		''' Returns or sets the object that contains data about the control.
		''' </summary>
		Public Shadows Property Tag() As Object
			Get
				Return Me.tagValue
			End Get
			Set(ByVal Value As Object)
				Me.tagValue = Value
			End Set
		End Property

		''' <summary>
		''' Returns the UltraContextMenuManager object that this context menu is in.
		''' </summary>
		Protected Function GetUltraContextMenu() As UltraContextMenuManager

			' Only an UltraContextMenu links back to a manager. Any other container yields
			' Nothing, and callers then use their built-in defaults.
			Dim ultraMenu As UltraContextMenuManager.UltraContextMenu = TryCast(Me.GetContextMenu, UltraContextMenuManager.UltraContextMenu)

			If ultraMenu Is Nothing Then
				Return Nothing
			End If

			Return ultraMenu.Owner
		End Function

		''' <summary>
		''' index is this item's position in Parent.MenuItems. For example, in A, -, B both A and B
		''' are bottom items: A because a separator follows, B because it is last. A following Break
		''' or BarBreak also ends a block.
		''' </summary>
		Protected Function IsBottomItem(ByVal index As Integer) As Boolean
			If Me.Parent Is Nothing Then
				Return False
			End If

			' If this is the last item or the next item is a separator or
			' a break then it's the bottom item. Bottom item here represents an item
			' that is at the bottom of the block. This is used for drawing the 
			' bottom line.
			' 
			If Me.Parent.MenuItems.Count - 1 <= index Then Return True
			Dim nextItem As MenuItem = Me.Parent.MenuItems(index + 1)
			If nextItem.Text = "-" Then Return True
			If nextItem.BarBreak OrElse nextItem.Break Then Return True

			Return False
		End Function

		Protected Function GetStringFormat(ByVal selected As Boolean) As StringFormat
			Dim isRtl As Boolean = Me.IsRightToLeft
			' NoWrap keeps the item on one line, which matches the single text height measured in
			' GetXPItemSize.
			Dim format As New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap)

			If isRtl Then
				format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionRightToLeft
			End If

			' Show renders an ampersand as an underline under the next character instead of
			' printing it.
			format.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

			' Get the appearance for the item
			'
			Dim appearance As New AppearanceData()
			Dim requestedProps As AppearancePropFlags = _
				AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign Or AppearancePropFlags.TextTrimming

			Me.ResolveAppearance(selected, appearance, requestedProps)

			' TextTrimming values not listed here leave the StringFormat's own default trimming in
			' place.
			Select Case appearance.TextTrimming
				Case TextTrimming.Character
					format.Trimming = StringTrimming.Character

				Case TextTrimming.EllipsisCharacter
					format.Trimming = StringTrimming.EllipsisCharacter

				Case TextTrimming.EllipsisPath
					format.Trimming = StringTrimming.EllipsisPath

				Case TextTrimming.EllipsisWord
					format.Trimming = StringTrimming.EllipsisWord

				Case TextTrimming.Word
					format.Trimming = StringTrimming.Word
			End Select

			' DirectionRightToLeft makes Near mean the right edge. Left therefore maps to Far
			' under RTL so that the text still lands on the physical left, and Right maps the
			' other way.
			Select Case appearance.TextHAlign
				Case HAlign.Left
					If isRtl Then
						format.Alignment = StringAlignment.Far
					Else
						format.Alignment = StringAlignment.Near
					End If

				Case HAlign.Center
					format.Alignment = StringAlignment.Center

				Case HAlign.Right
					If isRtl Then
						format.Alignment = StringAlignment.Near
					Else
						format.Alignment = StringAlignment.Far
					End If

			End Select


			Select Case appearance.TextVAlign
				Case VAlign.Top
					format.LineAlignment = StringAlignment.Near

				Case VAlign.Bottom
					format.LineAlignment = StringAlignment.Far

				Case Else
					format.LineAlignment = StringAlignment.Center
			End Select

			Return format
		End Function

		Protected Function GetImageSize() As Size
			Dim menuManager As UltraContextMenuManager = Me.GetUltraContextMenu

			If menuManager IsNot Nothing Then
				Return menuManager.ImageSize
			End If

			'
			' The control always uses the default size.
			'
			Return UltraContextMenuManager.ImageSizeDefault
		End Function

		Protected Overridable Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)
			' Only font changes or a whole appearance being replaced can change item size. Colour
			' and image changes never trigger a re-measure.
			Dim trigger As PropChangeInfo = propChangeInfo.FindTrigger(Nothing)

			If TypeOf trigger.PropId Is AppearancePropIds Then
				Select Case DirectCast(trigger.PropId, AppearancePropIds)
					Case AppearancePropIds.FontData, AppearancePropIds.Appearance
						Me.DirtyMenuItemSize()
				End Select
			ElseIf TypeOf trigger.PropId Is FontDataPropIds Then
				Me.DirtyMenuItemSize()
			End If
		End Sub

		Protected Overridable Sub NotifyPropChange()
			Me.DirtyMenuItemSize()
		End Sub

		''' <summary>
		''' The manager re-measures all of its items. Without a manager, a change does not cause a
		''' re-measure.
		''' </summary>
		Protected Overridable Sub DirtyMenuItemSize()
			Dim menuManager As UltraContextMenuManager = Me.GetUltraContextMenu
			If menuManager IsNot Nothing Then
				menuManager.DirtyMenuItemSize()
			End If
		End Sub

		Private Shared Function HasVisibleChildren(ByVal menu As Menu) As Boolean
			For Each item As MenuItem In menu.MenuItems
				If item.Visible Then Return True
			Next
			Return False
		End Function

		Private Function CreatePen(ByVal oldPen As Pen, ByVal color As Color, ByVal width As Single) As Pen
			' Reusing the pen lets DrawXPItem hold at most one pen and dispose it once at the end,
			' whichever branches ran.
			If oldPen Is Nothing Then
				Return Infragistics.Win.Utilities.CreatePen(color, width)
			End If

			oldPen.Color = Infragistics.Win.Utilities.GetNonSystemColor(color)
			oldPen.Width = width

			Return oldPen
		End Function

		Private Shared Sub FillRect(ByVal g As Graphics, ByVal rect As Rectangle, ByVal color As Color)
			Dim fillBrush As Brush = Infragistics.Win.Utilities.CreateSolidBrush(color)
			g.FillRectangle(fillBrush, rect)
			' The brush is disposed straight after the fill and is never kept between calls.
			fillBrush.Dispose()
		End Sub

		Private Sub DrawDisabledImage(ByVal g As Graphics, ByVal img As Image, ByVal destination As Point, ByVal imgSize As Size)
			If img Is Nothing OrElse g Is Nothing Then
				Return
			End If

			Dim scaledImage As Image = img
			Dim newImage As Image = Nothing
			Dim newGraphics As Graphics = Nothing

			Try
				' ControlPaint.DrawImageDisabled draws the image at its own size. The image is
				' therefore first scaled into a temporary bitmap of imgSize, which is disposed in
				' the Finally block.
				If scaledImage.Size <> imgSize Then
					newImage = New Bitmap(imgSize.Width, imgSize.Height, g)

					newGraphics = Graphics.FromImage(newImage)

					newGraphics.DrawImage(scaledImage, 0, 0, imgSize.Width, imgSize.Height)

					scaledImage = newImage
				End If

				ControlPaint.DrawImageDisabled(g, scaledImage, destination.X, destination.Y, Color.Transparent)

			Finally
				If newImage IsNot Nothing Then
					newImage.Dispose()
				End If

				If newGraphics IsNot Nothing Then
					newGraphics.Dispose()
				End If
			End Try
		End Sub

		''' <summary>
		''' For a 16x16 image, OfficeXP gives 16+4, plus 3 more on width, for 23x20. Office2000
		''' gives 19x19. Any other style leaves 16x16 unchanged.
		''' </summary>
		Protected Overridable Function GetImageAreaSize() As Size
			Dim areaSize As Size = Me.GetImageSize()

			Select Case Me.Style
				Case MenuStyle.Office2000
					areaSize += New Size(2, 2)
					areaSize += New Size(1, 1)

				Case MenuStyle.OfficeXP
					areaSize += New Size(2, 2)
					areaSize += New Size(2, 2)
					areaSize.Width += 3
			End Select

			Return areaSize
		End Function

		Protected Sub DrawMenuGlyph(ByVal g As Graphics, ByVal rect As Rectangle, ByVal glyph As MenuGlyph, ByVal foreColor As Color)
			Dim glyphSize As Size = rect.Size
			Dim glyphBitmap As Bitmap = Nothing
			Dim g1 As Graphics = Nothing
			Dim g2 As Graphics = Nothing
			Dim remappedBitmap As Bitmap = Nothing
			Dim attr As System.Drawing.Imaging.ImageAttributes = Nothing

			Try
				' Select a black glyph and draw it on the screen
				'
				glyphBitmap = New Bitmap(rect.Width, rect.Height, g)

				g1 = Graphics.FromImage(glyphBitmap)

				Dim r As New Rectangle(0, 0, rect.Width, rect.Height)

				ControlPaint.DrawMenuGlyph(g1, r, glyph)

				' Create a bitmap to receive the remapped glyph.
				'
				remappedBitmap = New Bitmap(rect.Width, rect.Height, g)

				g2 = Graphics.FromImage(remappedBitmap)

				' Create a color map to remap the colors.  Replace all black
				' with the glyph color and all white with transparent color.
				'
				attr = New System.Drawing.Imaging.ImageAttributes
				' Remap all black to the ForeColor.
				Dim cm1 As System.Drawing.Imaging.ColorMap = New System.Drawing.Imaging.ColorMap
				cm1.OldColor = Color.Black
				cm1.NewColor = foreColor
				' Remap all white to transparent.
				Dim cm2 As System.Drawing.Imaging.ColorMap = New System.Drawing.Imaging.ColorMap
				cm2.OldColor = Color.White
				cm2.NewColor = Color.Transparent
				attr.SetRemapTable(New System.Drawing.Imaging.ColorMap() {cm1, cm2})

				' Draw the glyph bitmap and translate from black to the foreground color on
				' the temporary bitmap
				g2.DrawImage(glyphBitmap, r, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, attr)

				' Workaround for BR14796.
				' With XP themes, the drawing of the background does not 
				' cover the entire width of the menu item. So when we draw the
				' checkmark bitmap, we need to move it over one pixel.
				rect.X += 1
				' Draw the bitmap directly onto the screen
				g.DrawImageUnscaled(remappedBitmap, rect)

			Finally
				If remappedBitmap IsNot Nothing Then
					remappedBitmap.Dispose()
				End If

				If g2 IsNot Nothing Then
					g2.Dispose()
				End If

				If attr IsNot Nothing Then
					attr.Dispose()
				End If

				' Every temporary object is released even if drawing fails part way through.
				If glyphBitmap IsNot Nothing Then
					glyphBitmap.Dispose()
				End If

				If g1 IsNot Nothing Then
					g1.Dispose()
				End If
			End Try

		End Sub ' DrawMenuGlyph

		Protected Sub DrawXPItem(ByVal e As DrawItemEventArgs, ByVal isBottomItem As Boolean)
			' required args
			Dim bounds As Rectangle = e.Bounds
			Dim separator As Boolean = Me.IsSeparator
			Dim selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected

			' When HighlightDisabledItems property is False, don't highlight disabled items.
			'
			If Not Me.Enabled AndAlso Me.GetUltraContextMenu() IsNot Nothing AndAlso _
				DefaultableBoolean.False = Me.GetUltraContextMenu().HighlightDisableItemsResolved Then
				selected = False
			End If

			' For now just fill the entire area with white.  If you want any
			' other color then you'll need to draw that color before this
			'
			FillRect(e.Graphics, bounds, SystemColors.Window)
			' We need to leave 1 pixel on the right to allow for the 
			' right border and on the bottom but if it is not a bottom
			' item, we haven't left a space on the top.
			'
			bounds.Size -= New Size(1, 1)
			If Not isBottomItem Then
				bounds.Height -= 1
			End If

			Dim imageSize As Size = Me.GetImageSize()
			Dim iconAreaSize As Size = Me.GetImageAreaSize()

			' Keep the image area full height if the fonts are big.
			' Otherwise OnMeasureItem would have to respond to font size
			' changes.
			'
			iconAreaSize.Height = e.Bounds.Height

			Dim unselectedPen As Pen = Nothing

			' Fill the entire image area with the XP gray color
			FillRect(e.Graphics, New Rectangle(bounds.Location, iconAreaSize), XPItemColor.MenuIconArea)

			' Shift the rect to a single pixel over to take in to account
			' the borders, and we don't want to obscure the image area in
			' the top left corner.
			bounds.Width -= 2
			bounds.X += 1

			' Draw the background if:
			' Not a separator
			' And Selected
			'
			If Not separator Then
				If selected Then
					FillRect(e.Graphics, bounds, XPItemColor.HighlightMouseOver)
					unselectedPen = Me.CreatePen(unselectedPen, XPItemColor.HighlightBorder, 1.0F)
					e.Graphics.DrawRectangle(unselectedPen, bounds)
				End If
			End If

			If separator Then
				' For example, with a 23 px icon area, the separator line starts 31 px in and is
				' drawn one pixel below the top.
				Dim numSpacePixels As Integer = 8 + iconAreaSize.Width

				bounds.X += numSpacePixels
				bounds.Width -= numSpacePixels

				bounds.Y += 1

				Dim p1 As Point = bounds.Location
				Dim p2 As Point = p1
				p2.X += bounds.Width
				unselectedPen = Me.CreatePen(unselectedPen, XPItemColor.ToolSeparator, 1.0F)
				e.Graphics.DrawLine(unselectedPen, p1, p2)
			Else
				' Get the appearance for the item
				'
				Dim itemAppearance As New AppearanceData()
				' Appearance is resolved as not selected. The selection highlight comes only from
				' the XPItemColor fills, so SelectedAppearance does not affect painting here.
				Dim itemRequestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

				Me.ResolveAppearance(False, itemAppearance, itemRequestedProps)

				' Draw the box around the image
				If Me.Checked Then
					' The check frame is 3 px larger than the image and is offset by 1, so the
					' image drawn at +2 sits inside it with a pixel of margin.
					Dim imageAreaRect As New Rectangle(bounds.X + 1, bounds.Y + 1, imageSize.Width + 3, imageSize.Height + 3)

					If selected Then
						FillRect(e.Graphics, imageAreaRect, XPItemColor.HighlightMouseDown)
					End If

					unselectedPen = Me.CreatePen(unselectedPen, XPItemColor.HighlightBorder, 1.0F)
					e.Graphics.DrawRectangle(unselectedPen, imageAreaRect)
				End If

				' Indent bounds for image drawing
				'
				bounds.Inflate(-1, -1)

				' Draw image or checkbox
				Dim bm As Image = TryCast(itemAppearance.Image, System.Drawing.Image)

				If bm IsNot Nothing Then
					Dim tempImage As Image = bm
					Dim tempBm As Image = Nothing

					Try
						' Bitmaps are cloned before MakeTransparent so the appearance's own image
						' is not changed. The clone is disposed in Finally. Non-bitmap images are
						' drawn as they are.
						If TypeOf tempImage Is Bitmap Then
							tempBm = TryCast(tempImage.Clone(), Image)
							tempImage = tempBm
							CType(tempBm, Bitmap).MakeTransparent()
						End If

						If selected Then
							' DrawImageDisabled is buggy if the mouse is over the
							' image so compensate by drawing it +1 pixel.
							Me.DrawDisabledImage(e.Graphics, tempImage, New Point(bounds.X + 3, bounds.Y + 3), imageSize)
							e.Graphics.DrawImage(tempImage, bounds.X + 1, bounds.Y + 1, imageSize.Width, imageSize.Height)
						ElseIf Me.Enabled Then
							e.Graphics.DrawImage(tempImage, bounds.X + 2, bounds.Y + 2, imageSize.Width, imageSize.Height)
						Else
							Me.DrawDisabledImage(e.Graphics, tempImage, New Point(bounds.X + 2, bounds.Y + 2), imageSize)
						End If

					Finally
						If tempBm IsNot Nothing Then
							tempBm.Dispose()
						End If
					End Try
				Else
					If Me.Checked Then
						' RadioCheck items get a bullet glyph instead of a check mark. The glyph
						' is drawn only when no image exists.
						Dim mg As MenuGlyph = If(Me.RadioCheck, MenuGlyph.Bullet, MenuGlyph.Checkmark)

						Me.DrawMenuGlyph(e.Graphics, New Rectangle(bounds.X + 2, bounds.Y + 2, imageSize.Width, imageSize.Height), mg, itemAppearance.GetForeColor(Me.Enabled))
					End If
				End If

				' Draw text
				'
				Dim format As StringFormat = Me.GetStringFormat(selected)
				' SystemInformation.MenuFont is never disposed here. Only a font returned by
				' CreateFont belongs to this method.
				Dim menuFont As Font = SystemInformation.MenuFont

				' Create a font based on the appearance.
				Dim fontDispose As Font = itemAppearance.CreateFont(menuFont)

				If fontDispose IsNot Nothing Then
					menuFont = fontDispose
				End If

				' The text area starts after the icon strip and stops before the arrow area, so
				' submenu arrows are not overdrawn.
				bounds.Width -= iconAreaSize.Width
				bounds.X += iconAreaSize.Width

				bounds.Width -= Me.ArrowAreaWidth

				' Text colour is always WindowText or GrayText. The resolved ForeColor is used
				' only for the check glyph.
				Dim fore As Color = If(Me.Enabled, SystemColors.WindowText, SystemColors.GrayText)
				Dim textBrush As Brush = Infragistics.Win.Utilities.CreateSolidBrush(fore)
				Dim displayShortcut As Boolean = Me.ShowShortcutResolved

				' This overrides the alignment GetStringFormat derived from TextHAlign. Item text
				' and shortcut share the same bounds, each aligned to opposite edges.
				If displayShortcut AndAlso Me.IsRightToLeft Then
					format.Alignment = StringAlignment.Far
				Else
					format.Alignment = StringAlignment.Near
				End If

				DrawUtility.DrawString(e.Graphics, Me.Text, menuFont, textBrush, bounds, format)

				' Draw shortcut text
				'
				If displayShortcut Then
					Dim shortcutText As String = Me.ShortcutString

					If Me.IsRightToLeft Then
						format.Alignment = StringAlignment.Near
					Else
						format.Alignment = StringAlignment.Far
					End If

					DrawUtility.DrawString(e.Graphics, shortcutText, menuFont, textBrush, bounds, format)
				End If

				If fontDispose IsNot Nothing Then
					fontDispose.Dispose()
				End If

				textBrush.Dispose()
				format.Dispose()
			End If

			' Done with pens
			If unselectedPen IsNot Nothing Then
				unselectedPen.Dispose()
			End If
		End Sub

		Protected Function GetXPItemSize(ByVal e As MeasureItemEventArgs, ByVal isBottomItem As Boolean) As Size
			' Return separator specific dimensions instead of checkbox dimensions.
			'
			If Me.IsSeparator Then
				' Separators use the fixed per-style size and do not depend on font or text.
				Return Me.SeparatorSize
			End If

			Dim iconAreaSize As Size = Me.GetImageAreaSize()
			Dim menuFont As Font = SystemInformation.MenuFont

			' Create a font based on the appearance.
			Dim itemAppearance As New AppearanceData()
			' Only font data affects the measured size, so no other properties are resolved.
			Dim itemRequestedProps As AppearancePropFlags = AppearancePropFlags.FontData

			Me.ResolveAppearance(False, itemAppearance, itemRequestedProps)

			Dim fontDispose As Font = itemAppearance.CreateFont(menuFont)

			If fontDispose IsNot Nothing Then
				menuFont = fontDispose
			End If

			' The unselected format is used because selection does not change the font or the text
			' extent.
			Dim format As StringFormat = Me.GetStringFormat(False)

			Dim maxTextSize As Size = Size.Ceiling(DrawUtility.MeasureString(e.Graphics, Me.Text, menuFont, New PointF(0, 0), format))

			' If there is a shortcut string measure it and add the width to the
			' max text width
			'
			If Me.ShowShortcutResolved Then
				Dim shortcutText As String = Me.ShortcutString
				Dim maxAreaSize As Size = Size.Ceiling(DrawUtility.MeasureString(e.Graphics, shortcutText, menuFont, New PointF(0, 0), format))

				' The 3 px gap keeps the shortcut text from touching the item text, since both are
				' drawn in the same rectangle.
				maxTextSize.Width += maxAreaSize.Width + 3
				maxTextSize.Height = Math.Max(maxTextSize.Height, maxAreaSize.Height)
			End If

			' For example, a 23x20 icon area, 8 px pre-text space, 60 px of text, a 40 px shortcut
			' and no arrow area give 23+8+103 = 134 wide. The height is max(20, text height).
			Dim trueWidth As Integer = iconAreaSize.Width + Me.PreTextSpace + maxTextSize.Width + Me.ArrowAreaWidth
			Dim trueHeight As Integer = Math.Max(iconAreaSize.Height, maxTextSize.Height)

			Dim trueSize As New Size(trueWidth, trueHeight)

			' we want a 1px margin on top and bottom
			trueSize += New Size(2, 2)

			' Also add width for a tiny margin
			trueSize.Width += 2

			' We need to account for the border at the end of each
			' menu item. We'll add the bottom for island items.
			If Not isBottomItem Then
				' This matches the pixel DrawXPItem subtracts for non-bottom items. Continuing the
				' example, a 138x22 item becomes 138x23.
				trueSize.Height += 1
			End If

			If format IsNot Nothing Then
				format.Dispose()
			End If

			If fontDispose IsNot Nothing Then
				fontDispose.Dispose()
			End If

			Return trueSize
		End Function
	End Class
End Namespace
