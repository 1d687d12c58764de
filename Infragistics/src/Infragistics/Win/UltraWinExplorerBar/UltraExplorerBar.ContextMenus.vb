' Builds, prepares and shows the control's right-click menus and connects their entries to group,
' item and navigation pane operations. Each show path checks ShouldDisplayDefaultContextMenu and
' raises an initializing event whose arguments can cancel the menu or replace it. It then records
' the clicked group or item in LastContextMenuGroup, LastContextMenuItem or
' lastNavigationContextMenuGroup and opens the menu at the mouse position. Menu entries are tagged
' through MergeOrder, either with a value from ContextMenuItemTypeToMergeOrder or with a base
' constant plus an index, and the prepare steps and click handlers read that tag back to tell
' entries and groups apart. The click handlers act on the recorded group or item, so they rely on
' a show call having stored it first.
#Region "Imports"

Imports Infragistics.Win.IGControls
#End Region

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBar"

    Partial Public Class UltraExplorerBar
        Inherits Infragistics.Win.UltraControlBase

        ''' <summary>
        ''' Built on first access and then cached, so its two entries are created once and the same
        ''' menu instance is returned each time; later changes are made by the caller, not by
        ''' rebuilding.
        ''' </summary>
        Friend ReadOnly Property NavigationContextMenu() As Win.IGControls.IGContextMenu
            Get
                If Me._navigationContextMenu Is Nothing Then
                    Me._navigationContextMenu = New Win.IGControls.IGContextMenu

                    Dim menuItem As MenuItem = Nothing

                    ' navigation pane settings
                    menuItem = New Win.IGControls.IGMenuItem(SR.GetString("NavigationContextMenu_OpenInNewWindow"), AddressOf OnNavigationContextMenuOpenInNewWindow)
                    ' Tagging the entry with a MergeOrder value lets other code recognise it by
                    ' type rather than by caption text, which comes from localized resources.
                    menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.OpenInNewWindow)
                    Me._navigationContextMenu.MenuItems.Add(menuItem)
                    menuItem = New Win.IGControls.IGMenuItem(SR.GetString("NavigationContextMenu_NavigationPaneOptions"), AddressOf OnNavigationContextMenuNavigationPaneOptions)
                    menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.NavigationPaneOptions)
                    Me._navigationContextMenu.MenuItems.Add(menuItem)
                End If

                Return Me._navigationContextMenu
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other menus, this one is rebuilt on every read. It is cleared and repopulated
        ''' so that it reflects the current groups, their visibility, and how many headers fit at
        ''' that moment.
        ''' </summary>
        Friend ReadOnly Property NavigationOverflowAreaQuickCustomizeMenu() As Win.IGControls.IGContextMenu
            Get
                If Me._navigationOverflowAreaQuickCustomizeMenu Is Nothing Then
                    Me._navigationOverflowAreaQuickCustomizeMenu = New Win.IGControls.IGContextMenu
                End If
                ' Clearing first keeps entries from the previous read from piling up, since the
                ' same menu instance is reused.
                Me._navigationOverflowAreaQuickCustomizeMenu.MenuItems.Clear()

                Me.PopulateQuickCustomizeMenu(Me._navigationOverflowAreaQuickCustomizeMenu)

                ' Maps the resolved view style to a menu style, with XPExplorerBar sharing
                ' Office2003. A view style not listed here leaves Style at whatever value an
                ' earlier read set, because the menu object persists between reads.
                Select Case Me.ViewStyleResolved
                    Case UltraExplorerBarViewStyle.Office2000
                        Me._navigationOverflowAreaQuickCustomizeMenu.Style = Win.IGControls.MenuStyle.Office2000
                    Case UltraExplorerBarViewStyle.Office2003
                        Me._navigationOverflowAreaQuickCustomizeMenu.Style = Win.IGControls.MenuStyle.Office2003
                    Case UltraExplorerBarViewStyle.VisualStudio2005
                        Me._navigationOverflowAreaQuickCustomizeMenu.Style = Win.IGControls.MenuStyle.VisualStudio2005
                    Case UltraExplorerBarViewStyle.XP
                        Me._navigationOverflowAreaQuickCustomizeMenu.Style = Win.IGControls.MenuStyle.OfficeXP
                    Case UltraExplorerBarViewStyle.XPExplorerBar
                        Me._navigationOverflowAreaQuickCustomizeMenu.Style = Win.IGControls.MenuStyle.Office2003
                End Select

                Return Me._navigationOverflowAreaQuickCustomizeMenu
            End Get
        End Property

#Region "Event Handlers"

        ''' <summary>
        ''' Adds a new group to Groups and scrolls it into view. The Nothing check covers an Add
        ''' call that returns no group.
        ''' </summary>
        Protected Sub OnContextMenuAddGroup(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim group As UltraExplorerBarGroup = Me.Groups.Add()
            If Not (group Is Nothing) Then
                group.EnsureGroupInView()
            End If
        End Sub

        Protected Sub OnContextMenuRemoveGroup(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The IndexOf test makes sure the recorded group still belongs to this control's
            ' Groups. It may have been removed between the time the menu opened and the time the
            ' command ran.
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then

                ' Asks for confirmation with No as the default button, so pressing Enter does not
                ' remove the group.
                Dim result As DialogResult = MessageBox.Show(Me, SR.GetString("ConfirmGroupRemove", Me.LastContextMenuGroup.Text), SR.GetString("ConfirmGroupRemoveTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                If result = System.Windows.Forms.DialogResult.Yes Then
                    Me.Groups.Remove(Me.LastContextMenuGroup)

                    ' After a removal, the visible group list and the child UI elements are marked
                    ' dirty so that layout and drawing are recalculated instead of reusing stale
                    ' results.
                    Me.VisibleGroupsManager.VisibleGroupsDirty = True

                    If Me.UIElement IsNot Nothing Then
                        Me.UIElement.DirtyChildElements(True)
                    End If
                End If
            End If ' outer-most if
        End Sub

        Protected Sub OnContextMenuRenameGroup(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Besides membership in Groups, this also requires the group to still report an owning
            ' ExplorerBar before editing starts.
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Not (Me.LastContextMenuGroup.ExplorerBar Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                Me.LastContextMenuGroup.Rename()
            End If
        End Sub

        Protected Sub OnContextMenuAddItem(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                ' The new item goes into the group that was right-clicked, not into the selected
                ' group, and is then scrolled into view.
                Dim item As UltraExplorerBarItem = Me.LastContextMenuGroup.Items.Add()
                If Not (item Is Nothing) Then
                    item.EnsureItemInView(True)
                End If
            End If
        End Sub

        Protected Sub OnContextMenuSmallImages(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                ' The sender is the clicked menu entry. Its Checked state was set from the group's
                ' resolved style by PrepareGroupContextMenuEntries just before the menu opened.
                Dim menuItem As MenuItem = TryCast(sender, MenuItem)

                ' Clicking the style that is already checked does nothing, so the group's
                ' Settings.Style is written only when the style actually changes.
                If (Not (menuItem Is Nothing)) AndAlso (Not menuItem.Checked) Then
                    Me.LastContextMenuGroup.Settings.Style = GroupStyle.SmallImages
                End If
            End If
        End Sub

        Protected Sub OnContextMenuSmallImagesWithText(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                Dim menuItem As MenuItem = TryCast(sender, MenuItem)

                ' Same pattern as OnContextMenuSmallImages: the style is written only if this
                ' entry was not already the checked one.
                If (Not (menuItem Is Nothing)) AndAlso (Not menuItem.Checked) Then
                    Me.LastContextMenuGroup.Settings.Style = GroupStyle.SmallImagesWithText
                End If
            End If
        End Sub

        Protected Sub OnContextMenuLargeImages(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                Dim menuItem As MenuItem = TryCast(sender, MenuItem)

                ' Same pattern: an already checked entry leaves Settings.Style untouched.
                If (Not (menuItem Is Nothing)) AndAlso (Not menuItem.Checked) Then
                    Me.LastContextMenuGroup.Settings.Style = GroupStyle.LargeImages
                End If
            End If
        End Sub

        Protected Sub OnContextMenuLargeImagesWithText(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                Dim menuItem As MenuItem = TryCast(sender, MenuItem)

                ' Same pattern: clicking the current style does nothing.
                If (Not (menuItem Is Nothing)) AndAlso (Not menuItem.Checked) Then
                    Me.LastContextMenuGroup.Settings.Style = GroupStyle.LargeImagesWithText
                End If
            End If
        End Sub

        Protected Sub OnContextMenuLargeImagesWithTextBelow(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuGroup Is Nothing) AndAlso Me.Groups.IndexOf(Me.LastContextMenuGroup) > -1 Then
                Dim menuItem As MenuItem = TryCast(sender, MenuItem)

                ' Same pattern: the style is set only when this entry was unchecked.
                If (Not (menuItem Is Nothing)) AndAlso (Not menuItem.Checked) Then
                    Me.LastContextMenuGroup.Settings.Style = GroupStyle.LargeImagesWithTextBelow
                End If
            End If
        End Sub

        Protected Sub OnContextMenuRemoveItem(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Items are checked only for Nothing and for a live ExplorerBar, not for membership in
            ' a collection. Removal goes through the item's own Group.
            If Not (Me.LastContextMenuItem Is Nothing) AndAlso Not (Me.LastContextMenuItem.ExplorerBar Is Nothing) Then
                Dim result As DialogResult = MessageBox.Show(Me, SR.GetString("ConfirmItemRemove", Me.LastContextMenuItem.Text), SR.GetString("ConfirmItemRemoveTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                If result = System.Windows.Forms.DialogResult.Yes Then
                    Me.LastContextMenuItem.Group.Items.Remove(Me.LastContextMenuItem)
                End If
            End If
        End Sub

        Protected Sub OnContextMenuRenameItem(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not (Me.LastContextMenuItem Is Nothing) AndAlso Not (Me.LastContextMenuItem.ExplorerBar Is Nothing) Then
                Me.LastContextMenuItem.Rename()
            End If
        End Sub

        ''' <summary>
        ''' Opens the same dialog as the quick customize menu's options entry.
        ''' </summary>
        Protected Sub OnNavigationContextMenuNavigationPaneOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.DisplayNavigationPaneOptionsDialog()
        End Sub

        Protected Sub OnNavigationContextMenuOpenInNewWindow(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Passes the group recorded by ShowNavigationContextMenu to the OpenInNewWindow event;
            ' no other action is taken here.
            Dim args As OpenInNewWindowEventArgs = New OpenInNewWindowEventArgs(Me.lastNavigationContextMenuGroup)
            Me.FireEvent(UltraExplorerBarEventIds.OpenInNewWindow, args)
        End Sub

        Protected Sub OnQuickCustomizeGroupClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The group is identified only by the MergeOrder tag that PopulateQuickCustomizeMenu
            ' gave the entry, so any other sender type is ignored.
            Dim menuItem As IGMenuItem = TryCast(sender, IGMenuItem)
            If menuItem Is Nothing Then
                Return
            End If

            ' A tag below GROUP_MENUITEM_ID_BASE does not come from the Add or Remove Buttons
            ' submenu and is rejected.
            If menuItem.MergeOrder < GROUP_MENUITEM_ID_BASE OrElse menuItem.MergeOrder > menuItem.MergeOrder + Me.Groups.Count Then
                Return
            End If

            ' Subtracting the base recovers the group's index in Groups. For example, a tag of
            ' GROUP_MENUITEM_ID_BASE + 2 toggles Groups(2).
            Me.ToggleGroupVisibility(Me.Groups(menuItem.MergeOrder - GROUP_MENUITEM_ID_BASE))
        End Sub

        Protected Sub OnQuickCustomizeNavigationPaneOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.DisplayNavigationPaneOptionsDialog()
        End Sub

        Protected Sub OnQuickCustomizeShowFewerButtons(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Showing fewer or more buttons applies only to the Outlook navigation pane layout.
            If Not Me.IsOutlookNavigationPaneStyle Then
                Return
            End If

            If Me.CanShowFewerNavigationButtons Then
                ' Caps the header count at one less than the number shown now. For example, 5
                ' visible headers set NavigationMaxGroupHeaders to 4.
                Me.NavigationMaxGroupHeaders = Me.Metrics.NavigationPane.NavigationGroupHeaderCount - 1
            End If
        End Sub

        Protected Sub OnQuickCustomizeShowMoreButtons(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not Me.IsOutlookNavigationPaneStyle Then
                Return
            End If

            If Me.CanShowMoreNavigationButtons Then
                ' Asks for one more header than the number currently laid out. For example, 4
                ' shown gives 5.
                Dim maxGroupHeaderCount As Integer = Me.Metrics.NavigationPane.NavigationGroupHeaderCount + 1

                ' When that many headers would cover every visible group, -1 is stored rather than
                ' the exact count. For example, with 5 visible groups and 4 shown, the value
                ' becomes -1, not 5.
                If maxGroupHeaderCount = Me.VisibleGroups.Count Then
                    Me.NavigationMaxGroupHeaders = -1
                Else
                    Me.NavigationMaxGroupHeaders = maxGroupHeaderCount
                End If
            End If
        End Sub

        Protected Sub OnQuickCustomizeBumpedGroupClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim menuItem As IGMenuItem = TryCast(sender, IGMenuItem)
            If menuItem Is Nothing Then
                Return
            End If

            ' A tag below BUMPED_GROUP_MENUITEM_ID_BASE belongs to some other entry and is
            ' rejected.
            If menuItem.MergeOrder < BUMPED_GROUP_MENUITEM_ID_BASE OrElse menuItem.MergeOrder > menuItem.MergeOrder + Me.VisibleGroups.Count Then
                Return
            End If

            ' The offset from the base is an index into the visible group list, not into Groups.
            ' This matches how PopulateQuickCustomizeMenu numbered the bumped entries.
            Dim group As UltraExplorerBarGroup = TryCast(Me.VisibleGroupsManager.VisibleGroups(menuItem.MergeOrder - BUMPED_GROUP_MENUITEM_ID_BASE), UltraExplorerBarGroup)

            ' A disabled group is not selected, even if its entry was somehow clicked.
            If (Not (group Is Nothing)) AndAlso group.EnabledResolved Then
                Me.SelectedGroup = group
            End If
        End Sub

        ''' <summary>
        ''' Menu for clicks that hit neither a group nor an item. It holds only an Add Group entry
        ''' and is created once, then cached.
        ''' </summary>
        Friend ReadOnly Property OtherContextMenu() As Win.IGControls.IGContextMenu
            Get
                If Me._otherContextMenu Is Nothing Then

                    Me._otherContextMenu = New Win.IGControls.IGContextMenu
                    Dim menuItem As MenuItem = Nothing

                    ' Groups
                    menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_AddGroup"), AddressOf OnContextMenuAddGroup)
                    menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.AddGroup)
                    Me._otherContextMenu.MenuItems.Add(menuItem)
                End If

                Return Me._otherContextMenu
            End Get
        End Property

        ''' <summary>
        ''' Fills a group menu in a fixed order: group commands, a separator, Add Item, a separator,
        ''' then the five group style entries. Each command entry carries the MergeOrder tag that
        ''' PrepareGroupContextMenuEntries uses to find it.
        ''' </summary>
        Private Sub PopulateGroupMenuWithStandardItems(ByVal contextMenu As ContextMenu)

            Dim menuItem As MenuItem = Nothing

            ' Groups
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_AddGroup"), AddressOf OnContextMenuAddGroup)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.AddGroup)
            contextMenu.MenuItems.Add(menuItem)
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_RemoveGroup"), AddressOf OnContextMenuRemoveGroup)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RemoveGroup)
            contextMenu.MenuItems.Add(menuItem)
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_RenameGroup"), AddressOf OnContextMenuRenameGroup)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RenameGroup)
            contextMenu.MenuItems.Add(menuItem)

            Dim seperatorMenuItem As MenuItem = Nothing
            ' A caption of "-" makes the entry draw as a separator. It is given no MergeOrder tag
            ' because nothing needs to find it later.
            seperatorMenuItem = New Win.IGControls.IGMenuItem("-")
            contextMenu.MenuItems.Add(seperatorMenuItem)

            ' Items
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_AddItem"), AddressOf OnContextMenuAddItem)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.AddItem)
            contextMenu.MenuItems.Add(menuItem)

            seperatorMenuItem = New Win.IGControls.IGMenuItem("-")
            contextMenu.MenuItems.Add(seperatorMenuItem)

            ' Small Images - Text below items - Settings for a group.
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_SmallImages"), AddressOf OnContextMenuSmallImages)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.SmallImages)
            contextMenu.MenuItems.Add(menuItem)

            ' Small Images with text to the right of items
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_SmallImagesWithText"), AddressOf OnContextMenuSmallImagesWithText)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.SmallImagesWithText)
            contextMenu.MenuItems.Add(menuItem)

            ' Displays only the group items.
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_LargeImages"), AddressOf OnContextMenuLargeImages)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImages)
            contextMenu.MenuItems.Add(menuItem)

            ' Displays the group items with a text in a row.
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_LargeImagesWithText"), AddressOf OnContextMenuLargeImagesWithText)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImagesWithText)
            contextMenu.MenuItems.Add(menuItem)

            ' Displays the group items with a text below the items.
            menuItem = New Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_LargeImagesWithTextBelow"), AddressOf OnContextMenuLargeImagesWithTextBelow)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImagesWithTextBelow)
            contextMenu.MenuItems.Add(menuItem)

        End Sub

        ''' <summary>
        ''' Sets Enabled and Checked on the standard entries for the group in LastContextMenuGroup,
        ''' so that field must be set before this runs. When it is Nothing, every matched entry ends
        ''' up disabled and unchecked. Entries are matched by MergeOrder, so entries added by other
        ''' code are left alone unless they share one of these tags.
        ''' </summary>
        Private Sub PrepareGroupContextMenuEntries(ByVal groupContextMenu As ContextMenu)

            For Each menuItem As MenuItem In groupContextMenu.MenuItems
                If menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RemoveGroup) Then
                    ' Removal is blocked while the group's header is being edited.
                    menuItem.Enabled = If(Me.LastContextMenuGroup Is Nothing, False, Not Me.LastContextMenuGroup.IsInEditMode)
                End If

                If menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RenameGroup) Then
                    ' Renaming also requires the group's resolved AllowEdit setting, so groups
                    ' that forbid editing show the entry greyed out.
                    menuItem.Enabled = If(Me.LastContextMenuGroup Is Nothing, False, (Me.LastContextMenuGroup.SettingsResolved.AllowEdit AndAlso Not Me.LastContextMenuGroup.IsInEditMode))
                End If

                If menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.AddItem) OrElse _
                   menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.SmallImages) OrElse _
                   menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.SmallImagesWithText) OrElse _
                   menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImages) OrElse _
                   menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImagesWithText) OrElse _
                   menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImagesWithTextBelow) Then

                    ' Add Item and the style entries are disabled for a group that hosts a control
                    ' rather than items.
                    menuItem.Enabled = If(Me.LastContextMenuGroup Is Nothing, False, Not Me.LastContextMenuGroup.IsControlContainer)
                End If

                ' Only the entry whose style equals the group's resolved style is checked. The
                ' style click handlers rely on this to skip a no-op change.
                If menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.SmallImages) Then
                    menuItem.Checked = If(Me.LastContextMenuGroup Is Nothing, False, (Me.LastContextMenuGroup.SettingsResolved.Style = GroupStyle.SmallImages))
                ElseIf menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.SmallImagesWithText) Then
                    menuItem.Checked = If(Me.LastContextMenuGroup Is Nothing, False, (Me.LastContextMenuGroup.SettingsResolved.Style = GroupStyle.SmallImagesWithText))
                ElseIf menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImages) Then
                    menuItem.Checked = If(Me.LastContextMenuGroup Is Nothing, False, (Me.LastContextMenuGroup.SettingsResolved.Style = GroupStyle.LargeImages))
                ElseIf menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImagesWithText) Then
                    menuItem.Checked = If(Me.LastContextMenuGroup Is Nothing, False, (Me.LastContextMenuGroup.SettingsResolved.Style = GroupStyle.LargeImagesWithText))
                ElseIf menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.LargeImagesWithTextBelow) Then
                    menuItem.Checked = If(Me.LastContextMenuGroup Is Nothing, False, (Me.LastContextMenuGroup.SettingsResolved.Style = GroupStyle.LargeImagesWithTextBelow))
                End If

            Next menuItem
        End Sub

        ''' <summary>
        ''' Builds the quick customize menu in this order: Show More and Show Fewer, Navigation Pane
        ''' Options when applicable, the Add or Remove Buttons submenu when it has any groups, then
        ''' a separator and the groups that fit neither as a header nor as an overflow button.
        ''' </summary>
        Private Sub PopulateQuickCustomizeMenu(ByVal contextMenu As Win.IGControls.IGContextMenu)

            Dim menuItem As Win.IGControls.IGMenuItem = Nothing

            ' Show More Buttons
            menuItem = New IGMenuItem(SR.GetString("NavigationQuickCustomizeMenu_ShowMoreButtons"), AddressOf OnQuickCustomizeShowMoreButtons)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.ShowMoreButtons)
            ' Enabled follows the same CanShow tests that the click handlers check again, so a
            ' disabled entry and a guarded handler agree.
            menuItem.Enabled = CanShowMoreNavigationButtons
            menuItem.Image = QuickCustomizeMenuShowMoreButtonsImage
            contextMenu.MenuItems.Add(menuItem)

            ' Show Fewer Buttons
            menuItem = New IGMenuItem(SR.GetString("NavigationQuickCustomizeMenu_ShowFewerButtons"), AddressOf OnQuickCustomizeShowFewerButtons)
            menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.ShowFewerButtons)
            menuItem.Enabled = CanShowFewerNavigationButtons
            menuItem.Image = QuickCustomizeMenuShowFewerButtonsImage
            contextMenu.MenuItems.Add(menuItem)

            ' Navigation pane options
            If Me.NavigationAllowGroupReorder OrElse Me.TotalGroupsThatAllowHiding > 0 Then
                menuItem = New IGMenuItem(SR.GetString("NavigationQuickCustomizeMenu_NavigationPaneOptions"), AddressOf OnQuickCustomizeNavigationPaneOptions)
                menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.NavigationPaneOptions)
                contextMenu.MenuItems.Add(menuItem)
            End If

            ' Add or remove buttons
            Dim addOrRemoveButtonsMenuItem As IGMenuItem = New IGMenuItem(SR.GetString("NavigationQuickCustomizeMenu_AddOrRemoveButtons"))
            addOrRemoveButtonsMenuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.AddOrRemoveButtons)
            Dim totalAddOrRemoveButtons As Integer = 0

            ' Populate the Add or Remove Buttons with the groups.
            For i As Integer = 0 To Me.Groups.Count - 1
                If Me.Groups(i).SettingsResolved.NavigationAllowHide Then
                    menuItem = New IGMenuItem(Me.Groups(i).Text, AddressOf OnQuickCustomizeGroupClicked)
                    ' Encodes the group's index in Groups into MergeOrder. For example, the third
                    ' group, i = 2, gets GROUP_MENUITEM_ID_BASE + 2, which
                    ' OnQuickCustomizeGroupClicked decodes back to Groups(2).
                    menuItem.MergeOrder = GROUP_MENUITEM_ID_BASE + i

                    Dim appearance As AppearanceData = New AppearanceData
                    Dim flags As AppearancePropFlags = AppearancePropFlags.Image
                    ' Only the Image property is requested through the flags, so the entry can
                    ' show the same picture as the group header.
                    Me.Groups(i).ResolveHeaderAppearance(appearance, flags, False, False, False, False, False, False)

                    Dim resolvedImage As Image = Nothing
                    ' A resolved header image is taken from the group's overflow button image
                    ' list; a group with no image gets DefaultNavigationOverflowButtonImage.
                    If appearance.Image IsNot Nothing Then
                        resolvedImage = TryCast(appearance.GetImage(Me.Groups(i).NavigationOverflowButtonImageList), Image)
                    Else
                        resolvedImage = DefaultNavigationOverflowButtonImage
                    End If

                    ' The check mark shows whether the group is currently visible, and clicking it
                    ' toggles that.
                    menuItem.Checked = Me.Groups(i).Visible
                    menuItem.Image = resolvedImage

                    addOrRemoveButtonsMenuItem.MenuItems.Add(menuItem)
                    totalAddOrRemoveButtons += 1
                End If
            Next

            ' Add Add or Remove Buttons to the Navigation pane, if applicable.
            If totalAddOrRemoveButtons > 0 Then
                contextMenu.MenuItems.Add(addOrRemoveButtonsMenuItem)
            End If

            ' Add menu items for bumped groups.
            ' Put the rest of the Visible groups that could not fit.
            Dim totalBumpedVisibleGroups As Integer = 0
            ' Starts at the first visible group after those laid out as headers. When every
            ' visible group fits as a header, this loop runs zero times.
            For i As Integer = Me.Metrics.NavigationPane.NavigationGroupHeaderCount To Me.VisibleGroups.Count - 1
                Dim group As UltraExplorerBarGroup = TryCast(Me.VisibleGroupsManager.VisibleGroups(i), UltraExplorerBarGroup)

                ' A group is listed only if it has neither an overflow button area nor a header
                ' area, which means it is not reachable anywhere in the pane.
                If group.VirtualRectNavigationOverflowButtonArea.IsEmpty Then
                    If group.VirtualRectNavigationGroupHeaderArea.IsEmpty Then
                        menuItem = New IGMenuItem(group.Text, AddressOf OnQuickCustomizeBumpedGroupClicked)
                        ' Encodes the index into the visible group list, which
                        ' OnQuickCustomizeBumpedGroupClicked decodes by subtracting the same base.
                        menuItem.MergeOrder = BUMPED_GROUP_MENUITEM_ID_BASE + i

                        Dim appearance As AppearanceData = New AppearanceData
                        Dim flags As AppearancePropFlags = AppearancePropFlags.Image
                        group.ResolveHeaderAppearance(appearance, flags, False, False, False, False, False, False)

                        Dim resolvedImage As Image = Nothing
                        If appearance.Image IsNot Nothing Then
                            resolvedImage = TryCast(appearance.GetImage(group.NavigationOverflowButtonImageList), Image)
                        Else
                            resolvedImage = DefaultNavigationOverflowButtonImage
                        End If

                        menuItem.Image = resolvedImage

                        ' The separator goes in once, before the first bumped group, and only if
                        ' earlier entries exist, so the menu never starts with a separator.
                        If totalBumpedVisibleGroups = 0 Then
                            If contextMenu.MenuItems.Count > 0 Then
                                contextMenu.MenuItems.Add(New IGMenuItem("-")) ' Add seperator
                            End If
                        End If

                        menuItem.Enabled = group.EnabledResolved
                        ' The check mark marks the currently selected group among the bumped ones.
                        menuItem.Checked = group Is Me.SelectedGroup
                        contextMenu.MenuItems.Add(menuItem)
                        totalBumpedVisibleGroups += 1
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Shared path for group header and group item area menus. The ContextMenuInitializing
        ''' handler may cancel the menu or swap in a different one through args.ContextMenu.
        ''' </summary>
        Private Sub ShowGroupContextMenuHelper(ByVal groupContextMenu As Win.IGControls.IGContextMenu, ByVal [group] As UltraExplorerBarGroup, ByVal clickArea As ClickArea)

            If Not Me.ShouldDisplayDefaultContextMenu Then
                Return
            End If

            ' Passed to the event arguments; true when a ContextMenu is assigned to the control
            ' and dummyContextMenuIsSet is false.
            Dim assignedDummy As Boolean = (Me.ContextMenu IsNot Nothing) AndAlso Not Me.dummyContextMenuIsSet

            Dim args As New CancelableContextMenuInitializingEventArgs(Me, groupContextMenu, clickArea, assignedDummy, [group], Nothing)
            Me.FireEvent(UltraExplorerBarEventIds.ContextMenuInitializing, args)

            If args.Cancel Then
                Return
            End If

            ' The group is recorded only after the event is not cancelled, and before preparation,
            ' because PrepareGroupContextMenuEntries and the later click handlers read
            ' LastContextMenuGroup. Clearing LastContextMenuItem keeps item handlers from acting
            ' on an older item.
            Me.LastContextMenuGroup = [group]
            Me.LastContextMenuItem = Nothing

            If args.ContextMenu IsNot Nothing Then

                ' Only the default menu is prepared. A menu supplied by an event handler keeps the
                ' Enabled and Checked states that handler gave it.
                If args.ContextMenu Is groupContextMenu Then
                    Me.PrepareGroupContextMenuEntries(args.ContextMenu)
                End If

                ' Check if there are any enabled menu items in the menu before showing it.
                Dim atLeastOneEnabledMenuItem As Boolean = False
                ' A menu in which every entry is disabled, or which has no entries, is not shown
                ' at all.
                For Each menuItem As MenuItem In args.ContextMenu.MenuItems
                    If menuItem.Enabled Then
                        atLeastOneEnabledMenuItem = True
                        Exit For
                    End If
                Next

                If atLeastOneEnabledMenuItem Then
                    Me.VerifyDefaultContextMenusStyle()
                    ' The mouse position is in screen coordinates, so it is converted to client
                    ' coordinates before Show is called.
                    args.ContextMenu.Show(Me, MyBase.PointToClient(System.Windows.Forms.Control.MousePosition))
                End If
            End If
        End Sub

        Friend Sub ShowGroupHeaderContextMenu(ByVal [group] As UltraExplorerBarGroup, ByVal clickArea As ClickArea)
            ' In the Outlook navigation pane layout, the navigation menu is used instead of the
            ' group menu, and clickArea is not used.
            If Me.IsOutlookNavigationPaneStyle Then
                Me.ShowNavigationContextMenu([group])

            Else
                Me.ShowGroupContextMenuHelper(Me.GroupHeaderContextMenu, [group], clickArea)
            End If

        End Sub

        ''' <summary>
        ''' Same routing as ShowGroupHeaderContextMenu, with the click area fixed to the group item
        ''' area.
        ''' </summary>
        Friend Sub ShowGroupItemAreaContextMenu(ByVal [group] As UltraExplorerBarGroup)
            If Me.IsOutlookNavigationPaneStyle Then
                Me.ShowNavigationContextMenu([group])

            Else
                Me.ShowGroupContextMenuHelper(Me.GroupItemAreaContextMenu, [group], ClickArea.GroupItemArea)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors ShowGroupContextMenuHelper for items: fire the event, honour a cancel or a
        ''' replaced menu, record the item, prepare the default menu, and show it only if some entry
        ''' is enabled.
        ''' </summary>
        Friend Sub ShowItemContextMenu(ByVal item As UltraExplorerBarItem)
            If Not Me.ShouldDisplayDefaultContextMenu Then Return

            Dim assignedDummy As Boolean = (Me.ContextMenu IsNot Nothing) AndAlso Not Me.dummyContextMenuIsSet

            Dim args As New CancelableContextMenuInitializingEventArgs(Me, Me.ItemContextMenu, ClickArea.Item, assignedDummy, Nothing, item)
            Me.FireEvent(UltraExplorerBarEventIds.ContextMenuInitializing, args)

            If args.Cancel Then
                Return
            End If

            ' LastContextMenuGroup is cleared so that group commands cannot act on a group from an
            ' earlier menu while an item menu is open.
            Me.LastContextMenuGroup = Nothing
            Me.LastContextMenuItem = item

            If args.ContextMenu Is Nothing Then
                Return
            End If

            ' Enabled states are updated only for the default item menu; a replacement menu is
            ' shown as the event handler left it.
            If args.ContextMenu Is Me.ItemContextMenu Then

                For Each menuItem As MenuItem In args.ContextMenu.MenuItems

                    If menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RemoveItem) Then
                        menuItem.Enabled = If(Me.LastContextMenuItem Is Nothing, False, Not Me.LastContextMenuItem.IsInEditMode)
                    End If

                    If menuItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RenameItem) Then
                        ' Renaming needs AllowEdit, an item that is not a separator, and no edit
                        ' already in progress.
                        menuItem.Enabled = If((Me.LastContextMenuItem Is Nothing), False, (Me.LastContextMenuItem.SettingsResolved.AllowEdit AndAlso (Me.LastContextMenuItem.SettingsResolved.Style <> ItemStyle.Separator) AndAlso Not Me.LastContextMenuItem.IsInEditMode))
                    End If

                Next
            End If

            ' Check if there are any enabled menu items in the menu before showing it.
            Dim atLeastOneEnabledMenuItem As Boolean = False
            For Each menuItem As MenuItem In args.ContextMenu.MenuItems
                If menuItem.Enabled Then
                    atLeastOneEnabledMenuItem = True
                    Exit For
                End If
            Next

            If atLeastOneEnabledMenuItem Then
                Me.VerifyDefaultContextMenusStyle()
                args.ContextMenu.Show(Me, MyBase.PointToClient(System.Windows.Forms.Control.MousePosition))
            End If
        End Sub

        ''' <summary>
        ''' Navigation pane counterpart. Unlike the other show paths, this one does not check for an
        ''' enabled entry before showing.
        ''' </summary>
        Friend Sub ShowNavigationContextMenu(ByVal [group] As UltraExplorerBarGroup)

            If Not Me.ShouldDisplayDefaultContextMenu Then
                Return
            End If

            Dim assignedDummy As Boolean = (Me.ContextMenu IsNot Nothing) AndAlso Not Me.dummyContextMenuIsSet

            Dim args As New CancelableNavigationContextMenuInitializingEventArgs(Me, Me.NavigationContextMenu, assignedDummy, [group])
            Me.FireEvent(UltraExplorerBarEventIds.NavigationContextMenuInitializing, args)

            ' Stops when the handler cancels or sets the menu to Nothing, and in that case does
            ' not record the group.
            If args.Cancel OrElse args.NavigationContextMenu Is Nothing Then
                Return
            End If

            ' Stored for OnNavigationContextMenuOpenInNewWindow, which passes it to the
            ' OpenInNewWindow event.
            Me.lastNavigationContextMenuGroup = [group]

            Me.VerifyDefaultContextMenusStyle()

            args.NavigationContextMenu.Show(Me, MyBase.PointToClient(System.Windows.Forms.Control.MousePosition))
        End Sub

        ''' <summary>
        ''' Menu for clicks outside any group or item. Neither LastContextMenuGroup nor
        ''' LastContextMenuItem is changed here.
        ''' </summary>
        Friend Sub ShowOtherContextMenu()
            If Not Me.ShouldDisplayDefaultContextMenu Then
                Return
            End If

            Dim assignedDummy As Boolean = (Me.ContextMenu IsNot Nothing) AndAlso Not Me.dummyContextMenuIsSet

            Dim args As New CancelableContextMenuInitializingEventArgs(Me, Me.OtherContextMenu, ClickArea.Other, assignedDummy, Nothing, Nothing)
            Me.FireEvent(UltraExplorerBarEventIds.ContextMenuInitializing, args)

            If args.Cancel OrElse args.ContextMenu Is Nothing Then
                Return
            End If

            ' Check if there are any enabled menu items in the menu before showing it.
            Dim atLeastOneEnabledMenuItem As Boolean = False
            ' The default menu has only Add Group, but a replacement menu could be empty or fully
            ' disabled, and then nothing is shown.
            For Each menuItem As MenuItem In args.ContextMenu.MenuItems
                If menuItem.Enabled Then
                    atLeastOneEnabledMenuItem = True
                    Exit For
                End If
            Next

            If atLeastOneEnabledMenuItem Then
                Me.VerifyDefaultContextMenusStyle()
                args.ContextMenu.Show(Me, MyBase.PointToClient(System.Windows.Forms.Control.MousePosition))
            End If
        End Sub

#End Region ' Event Handlers

#Region "ScrollHandler"

        ''' <summary>
        ''' Created on first access and cached, so callers receive the same ScrollEventHandler
        ''' instance, bound to OnScroll, every time.
        ''' </summary>
        Protected ReadOnly Property ScrollHandler() As System.Windows.Forms.ScrollEventHandler
            Get
                If Me._scrollHandler Is Nothing Then
                    Me._scrollHandler = New System.Windows.Forms.ScrollEventHandler(AddressOf OnScroll)
                End If
                Return Me._scrollHandler
            End Get
        End Property

#End Region ' ScrollHandler

    End Class

#End Region

End Namespace
