' Shared helpers that pick style-dependent defaults, resolve themed or system colors, measure item
' and header text, shrink rectangles and fill appearance data for the explorer bar. The measuring
' methods work in a chain: GetItemTextHeight gets the usable width from
' GetWidthAvailableForItemText and one line's size from GetSingleLineItemTextSize, and each of
' them borrows the control's cached Graphics and releases it before returning. The SetAppearance*
' methods follow one protocol with their callers: a property is written only when it is requested
' and not yet set, and its flag is then cleared from the ByRef request mask. Context-menu item
' types and merge-order numbers are converted both ways around UltraExplorerBar.MENUITEM_ID_BASE.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinExplorerBar

Namespace Infragistics.Win.UltraWinExplorerBar
    Friend Class UltraExplorerBarUtility

        ''' <summary>
        ''' Each known item type maps to MENUITEM_ID_BASE plus a fixed offset (1 to 11, then 14 and
        ''' 16), so RenameItem gives the base + 6; offsets 12, 13 and 15 are never produced, and any
        ''' other type returns the base itself. MergeOrderToContextMenuItemType reads a number back
        ''' by casting its difference from the base to the enum, so the two agree only while these
        ''' offsets match the enum's underlying values.
        ''' </summary>
        Friend Shared Function ContextMenuItemTypeToMergeOrder(ByVal contextMenuItemType As ContextMenuItemType) As Integer

            Select Case contextMenuItemType
                Case ContextMenuItemType.AddGroup : Return UltraExplorerBar.MENUITEM_ID_BASE + 1
                Case ContextMenuItemType.RemoveGroup : Return UltraExplorerBar.MENUITEM_ID_BASE + 2
                Case ContextMenuItemType.RenameGroup : Return UltraExplorerBar.MENUITEM_ID_BASE + 3
                Case ContextMenuItemType.AddItem : Return UltraExplorerBar.MENUITEM_ID_BASE + 4
                Case ContextMenuItemType.RemoveItem : Return UltraExplorerBar.MENUITEM_ID_BASE + 5
                Case ContextMenuItemType.RenameItem : Return UltraExplorerBar.MENUITEM_ID_BASE + 6
                Case ContextMenuItemType.SmallImages : Return UltraExplorerBar.MENUITEM_ID_BASE + 7
                Case ContextMenuItemType.SmallImagesWithText : Return UltraExplorerBar.MENUITEM_ID_BASE + 8
                Case ContextMenuItemType.LargeImages : Return UltraExplorerBar.MENUITEM_ID_BASE + 9
                Case ContextMenuItemType.LargeImagesWithText : Return UltraExplorerBar.MENUITEM_ID_BASE + 10
                Case ContextMenuItemType.LargeImagesWithTextBelow : Return UltraExplorerBar.MENUITEM_ID_BASE + 11
                Case ContextMenuItemType.NavigationPaneOptions : Return UltraExplorerBar.MENUITEM_ID_BASE + 14
                Case ContextMenuItemType.OpenInNewWindow : Return UltraExplorerBar.MENUITEM_ID_BASE + 16
                Case Else
                    Return UltraExplorerBar.MENUITEM_ID_BASE
            End Select
        End Function

        Friend Sub New()

        End Sub

        ''' <summary>
        ''' Subtracts amount from R, G and B, flooring each at 0 and keeping alpha: (100, 20, 200)
        ''' darkened by 30 becomes (70, 0, 170). Only the lower bound is clamped, so a negative
        ''' amount that pushes a component past 255 makes Color.FromArgb throw ArgumentException.
        ''' </summary>
        Friend Shared Function DarkenColor(ByVal color As Color, ByVal amount As Integer) As Color
            Return Color.FromArgb(CInt(color.A), Math.Max((color.R - amount), 0), Math.Max((color.G - amount), 0), Math.Max((color.B - amount), 0))
        End Function

        ''' <summary>
        ''' Listbar and OutlookNavigationPane highlight the image, both toolbox styles highlight the
        ''' whole item, and ExplorerBar, any unlisted style and an item with no owning control get
        ''' no highlight.
        ''' </summary>
        Friend Shared Function GetDefaultItemHotTrackStyle(ByVal item As UltraExplorerBarItem) As ItemHotTrackStyle
            If item.ExplorerBar Is Nothing Then Return ItemHotTrackStyle.NoHighlight

            Select Case item.ExplorerBar.Style
                Case UltraExplorerBarStyle.ExplorerBar
                    Return ItemHotTrackStyle.NoHighlight
                Case UltraExplorerBarStyle.Listbar
                    Return ItemHotTrackStyle.HighlightImage
                Case UltraExplorerBarStyle.Toolbox, UltraExplorerBarStyle.VisualStudio2005Toolbox
                    Return ItemHotTrackStyle.HighlightEntireItem
                Case UltraExplorerBarStyle.OutlookNavigationPane
                    Return ItemHotTrackStyle.HighlightImage
                Case Else
                    Return ItemHotTrackStyle.NoHighlight
            End Select
        End Function

        ''' <summary>
        ''' Toolbox styles default items to StateButton; every other style, and an item with no
        ''' owning control, gets Button. The overload taking the control uses the same table, so
        ''' both need to change together.
        ''' </summary>
        Friend Shared Function GetDefaultItemStyle(ByVal item As UltraExplorerBarItem) As ItemStyle
            If item.ExplorerBar Is Nothing Then Return ItemStyle.Button

            Select Case item.ExplorerBar.Style
                Case UltraExplorerBarStyle.ExplorerBar, UltraExplorerBarStyle.Listbar, UltraExplorerBarStyle.OutlookNavigationPane
                    Return ItemStyle.Button
                Case UltraExplorerBarStyle.Toolbox, UltraExplorerBarStyle.VisualStudio2005Toolbox
                    Return ItemStyle.StateButton
                Case Else
                    Return ItemStyle.Button
            End Select
        End Function

        Friend Shared Function GetDefaultItemStyle(ByVal explorerBar As UltraExplorerBar) As ItemStyle
            If explorerBar Is Nothing Then Return ItemStyle.Button

            Select Case explorerBar.Style
                Case UltraExplorerBarStyle.ExplorerBar, UltraExplorerBarStyle.Listbar, UltraExplorerBarStyle.OutlookNavigationPane
                    Return ItemStyle.Button
                Case UltraExplorerBarStyle.Toolbox, UltraExplorerBarStyle.VisualStudio2005Toolbox
                    Return ItemStyle.StateButton
                Case Else
                    Return ItemStyle.Button
            End Select
        End Function

        ''' <summary>
        ''' Only Listbar style defaults groups to LargeImagesWithTextBelow; every other style, and a
        ''' group with no owning control, gets SmallImagesWithText. A resolved
        ''' LargeImagesWithTextBelow is what makes GetWidthAvailableForItemText leave the image
        ''' width out.
        ''' </summary>
        Friend Shared Function GetDefaultGroupStyle(ByVal group As UltraExplorerBarGroup) As GroupStyle
            If group.ExplorerBar Is Nothing Then Return GroupStyle.SmallImagesWithText

            With group.ExplorerBar
                Select Case .Style
                    Case UltraExplorerBarStyle.Listbar
                        Return GroupStyle.LargeImagesWithTextBelow
                    Case UltraExplorerBarStyle.ExplorerBar, UltraExplorerBarStyle.Toolbox
                        Return GroupStyle.SmallImagesWithText
                    Case UltraExplorerBarStyle.OutlookNavigationPane
                        Return GroupStyle.SmallImagesWithText
                    Case UltraExplorerBarStyle.VisualStudio2005Toolbox
                        Return GroupStyle.SmallImagesWithText
                    Case Else
                        Return GroupStyle.SmallImagesWithText
                End Select
            End With

        End Function

        ''' <summary>
        ''' When the control is in Outlook navigation pane style and the group is selected, the
        ''' control's NavigationCurrentGroupAreaUIElement is returned in place of the group's own
        ''' UIElement.
        ''' </summary>
        Friend Shared Function GetGroupUIElement(ByVal group As UltraExplorerBarGroup) As GroupUIElement

            If group Is Nothing OrElse group.ExplorerBar Is Nothing Then Return Nothing

            With group.ExplorerBar
                If .IsOutlookNavigationPaneStyle AndAlso group.Selected Then
                    Return .NavigationCurrentGroupAreaUIElement
                End If
                Return group.UIElement
            End With

        End Function

        ''' <summary>
        ''' Every GetThemed* method follows this rule: while ThemesActive is set the color comes
        ''' from the XP Explorer theme, otherwise a fixed SystemColors value is used (ControlText
        ''' for header text, Window for fills and gradients, Control for the border). The control is
        ''' dereferenced without a check, so it must not be Nothing.
        ''' </summary>
        Friend Shared Function GetThemedActiveGroupHeaderColor(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.ActiveGroupHeaderColor
            End If
            Return SystemColors.ControlText
        End Function

        Friend Shared Function GetThemedActiveSpecialGroupHeaderColor(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.ActiveSpecialGroupHeaderColor
            End If
            Return SystemColors.ControlText
        End Function

        ''' <summary>
        ''' Both gradient stops fall back to SystemColors.Window, so without themes the two ends of
        ''' the background gradient are the same color.
        ''' </summary>
        Friend Shared Function GetThemedBackgroundGradient(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.BackgroundGradient
            End If
            Return SystemColors.Window
        End Function

        Friend Shared Function GetThemedBackgroundGradient2(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.BackgroundGradient2
            End If
            Return SystemColors.Window
        End Function

        Friend Shared Function GetThemedGroupBorderColor(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.GroupBorderColor
            End If
            Return SystemColors.Control
        End Function

        Friend Shared Function GetThemedGroupFillColor(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.GroupFillColor
            End If
            Return SystemColors.Window
        End Function

        Friend Shared Function GetThemedGroupHeaderColor(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.GroupHeaderColor
            End If
            Return SystemColors.ControlText
        End Function

        Friend Shared Function GetThemedSpecialGroupHeaderColor(ByVal explorerBar As UltraExplorerBar) As Color
            If explorerBar.ThemesActive Then
                Return XPThemes.Explorer.SpecialGroupHeaderColor
            End If
            Return SystemColors.ControlText
        End Function

        ''' <summary>
        ''' Adds amount to R, G and B, capping each at 255 and keeping alpha: (200, 240, 10)
        ''' lightened by 30 becomes (230, 255, 40). Only the upper bound is capped, so a negative
        ''' amount that drives a component below 0 makes Color.FromArgb throw ArgumentException.
        ''' </summary>
        Friend Shared Function LightenColor(ByVal color As Color, ByVal amount As Integer) As Color
            Return Color.FromArgb(CInt(color.A), Math.Min((color.R + amount), 255), Math.Min((color.G + amount), 255), Math.Min((color.B + amount), 255))
        End Function

        ''' <summary>
        ''' The difference from MENUITEM_ID_BASE is cast to the enum, and the cast does not reject
        ''' values that name no member, so the Select screens them out: only a difference equal to
        ''' one of the listed members comes back as that member, and every other number maps to
        ''' UnknownOrUserDefined.
        ''' </summary>
        Friend Shared Function MergeOrderToContextMenuItemType(ByVal mergeOrder As Integer) As ContextMenuItemType

            Dim cmit As ContextMenuItemType = CType(mergeOrder - UltraExplorerBar.MENUITEM_ID_BASE, ContextMenuItemType)
            Select Case cmit

                Case ContextMenuItemType.AddGroup : Return ContextMenuItemType.AddGroup
                Case ContextMenuItemType.RemoveGroup : Return ContextMenuItemType.RemoveGroup
                Case ContextMenuItemType.RenameGroup : Return ContextMenuItemType.RenameGroup
                Case ContextMenuItemType.AddItem : Return ContextMenuItemType.AddItem
                Case ContextMenuItemType.RemoveItem : Return ContextMenuItemType.RemoveItem
                Case ContextMenuItemType.RenameItem : Return ContextMenuItemType.RenameItem
                Case ContextMenuItemType.SmallImages : Return ContextMenuItemType.SmallImages
                Case ContextMenuItemType.SmallImagesWithText : Return ContextMenuItemType.SmallImagesWithText
                Case ContextMenuItemType.LargeImages : Return ContextMenuItemType.LargeImages
                Case ContextMenuItemType.LargeImagesWithText : Return ContextMenuItemType.LargeImagesWithText
                Case ContextMenuItemType.LargeImagesWithTextBelow : Return ContextMenuItemType.LargeImagesWithTextBelow
                Case ContextMenuItemType.NavigationPaneOptions : Return ContextMenuItemType.NavigationPaneOptions
                Case ContextMenuItemType.OpenInNewWindow : Return ContextMenuItemType.OpenInNewWindow
                Case Else
                    Return ContextMenuItemType.UnknownOrUserDefined
            End Select


        End Function

        ''' <summary>
        ''' The origin moves right and down by the left and top margins, and width and height lose
        ''' both opposite margins, floored at 0. For example (10, 10, 100, 50) with margins 5, 3, 5,
        ''' 3 (left, top, right, bottom) gives (15, 13, 90, 44); with 60 on both sides the width
        ''' becomes 0 while X still moves to 70.
        ''' </summary>
        Friend Shared Function RectMinusMargins(ByVal rect As Rectangle, ByVal margins As Margins) As Rectangle
            Return New Rectangle( _
                rect.Left + margins.Left, _
                rect.Top + margins.Top, _
                Math.Max(0, rect.Width - (margins.Left + margins.Right)), _
                Math.Max(0, rect.Height - (margins.Top + margins.Bottom)))
        End Function

        ''' <summary>
        ''' Same arithmetic as RectMinusMargins, taking a Windows Forms Padding.
        ''' </summary>
        Friend Shared Function RectMinusPadding(ByVal rect As Rectangle, ByVal padding As Padding) As Rectangle
            Return New Rectangle( _
                rect.Left + padding.Left, _
                rect.Top + padding.Top, _
                Math.Max(0, rect.Width - (padding.Left + padding.Right)), _
                Math.Max(0, rect.Height - (padding.Top + padding.Bottom)))
        End Function

        ''' <summary>
        ''' An explicit True in primaryBool wins, and a primary other than True or Default gives
        ''' False without looking further. Only a Default primary defers to secondaryBool, and
        ''' defaultBool is used only when both are Default: (Default, False, True) returns False,
        ''' (Default, Default, True) returns True.
        ''' </summary>
        Friend Shared Function ResolveDefaultableBoolean(ByVal primaryBool As DefaultableBoolean, ByVal secondaryBool As DefaultableBoolean, ByVal defaultBool As Boolean) As Boolean
            Select Case primaryBool
                Case DefaultableBoolean.True : Return True
                Case DefaultableBoolean.Default
                    Select Case secondaryBool
                        Case DefaultableBoolean.True
                            Return True
                        Case DefaultableBoolean.Default
                            Return defaultBool
                        Case Else
                            Return False
                    End Select
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' A value is written only when propertyToSet is in requestedProps and appData has not had
        ''' it set, so a value placed earlier in resolution is never overwritten. Clearing the flag
        ''' from the ByRef mask tells later steps the property is done. A flag other than TextHAlign
        ''' or ImageHAlign that passes both checks writes nothing but is still cleared.
        ''' </summary>
        Friend Shared Sub SetAppearanceHAlign(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal propertyToSet As AppearancePropFlags, ByVal hAlign As HAlign)
            If (requestedProps And propertyToSet) = 0 Then Exit Sub
            If appData.HasPropertyBeenSet(propertyToSet) Then Exit Sub

            ' the flag was requested and the appdata has not set that property before so do it now
            Select Case propertyToSet
                Case AppearancePropFlags.TextHAlign : appData.TextHAlign = hAlign
                Case AppearancePropFlags.ImageHAlign : appData.ImageHAlign = hAlign
            End Select

            ' remove flags for the out properties
            requestedProps = requestedProps And Not propertyToSet
        End Sub

        ''' <summary>
        ''' Same protocol as SetAppearanceHAlign for TextVAlign and ImageVAlign; any other flag is
        ''' cleared with no value written.
        ''' </summary>
        Friend Shared Sub SetAppearanceVAlign(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal propertyToSet As AppearancePropFlags, ByVal vAlign As VAlign)
            If (requestedProps And propertyToSet) = 0 Then Exit Sub
            If appData.HasPropertyBeenSet(propertyToSet) Then Exit Sub

            ' the flag was requested and the appdata has not set that property before so do it now
            Select Case propertyToSet
                Case AppearancePropFlags.TextVAlign : appData.TextVAlign = vAlign
                Case AppearancePropFlags.ImageVAlign : appData.ImageVAlign = vAlign
            End Select

            ' remove flags for the out properties
            requestedProps = requestedProps And Not propertyToSet
        End Sub

        ''' <summary>
        ''' Same protocol as SetAppearanceHAlign over the six alpha properties; a flag outside them
        ''' is cleared with no value written.
        ''' </summary>
        Friend Shared Sub SetAppearanceAlpha(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal propertyToSet As AppearancePropFlags, ByVal alpha As Alpha)
            If (requestedProps And propertyToSet) = 0 Then Exit Sub
            If appData.HasPropertyBeenSet(propertyToSet) Then Exit Sub

            ' the flag was requested and the appdata has not set that property before so do it now
            Select Case propertyToSet
                Case AppearancePropFlags.BackColorAlpha : appData.BackColorAlpha = alpha
                Case AppearancePropFlags.ForegroundAlpha : appData.ForegroundAlpha = alpha
                Case AppearancePropFlags.BorderAlpha : appData.BorderAlpha = alpha
                Case AppearancePropFlags.ImageAlpha : appData.ImageAlpha = alpha
                Case AppearancePropFlags.ImageBackgroundAlpha : appData.ImageBackgroundAlpha = alpha
                Case AppearancePropFlags.ThemedElementAlpha : appData.ThemedElementAlpha = alpha
            End Select

            ' remove flags for the out properties
            requestedProps = requestedProps And Not propertyToSet
        End Sub

        ''' <summary>
        ''' Same protocol as SetAppearanceHAlign over the eight color properties below; a flag
        ''' outside them is cleared with no value written.
        ''' </summary>
        Friend Shared Sub SetAppearanceColor(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal propertyToSet As AppearancePropFlags, ByVal color As Color)
            If (requestedProps And propertyToSet) = 0 Then Exit Sub
            If appData.HasPropertyBeenSet(propertyToSet) Then Exit Sub

            ' the flag was requested and the appdata has not set that property before so do it now
            Select Case propertyToSet
                Case AppearancePropFlags.BackColor : appData.BackColor = color
                Case AppearancePropFlags.BackColor2 : appData.BackColor2 = color
                Case AppearancePropFlags.BackColorDisabled : appData.BackColorDisabled = color
                Case AppearancePropFlags.BackColorDisabled2 : appData.BackColorDisabled2 = color
                Case AppearancePropFlags.BorderColor : appData.BorderColor = color
                Case AppearancePropFlags.BorderColor3DBase : appData.BorderColor3DBase = color
                Case AppearancePropFlags.ForeColor : appData.ForeColor = color
                Case AppearancePropFlags.ForeColorDisabled : appData.ForeColorDisabled = color
            End Select

            ' remove flags for the out properties
            requestedProps = requestedProps And Not propertyToSet
        End Sub

        ''' <summary>
        ''' Wrapping is considered only when MaxLines exceeds 1 and the single-line width, which
        ''' already includes its 4-pixel allowance, reaches the width GetWidthAvailableForItemText
        ''' leaves; the wrapped height is then capped at MaxLines lines. With a 15-pixel line,
        ''' MaxLines of 3 and text wrapping to 60 pixels the result is min(45, 60) = 45; wrapping to
        ''' 30 gives 30. No owning control gives 0.
        ''' </summary>
        Friend Shared Function GetItemTextHeight(ByVal item As UltraExplorerBarItem, ByVal itemAreaWidth As Integer, ByRef appData As AppearanceData) As Integer
            If item Is Nothing OrElse item.ExplorerBar Is Nothing Then
                Return 0
            End If

            Dim textSpaceWidth As Integer = GetWidthAvailableForItemText(item, appData)
            Dim font As Font = item.ExplorerBar.Font
            Dim autoDispose As Font = Nothing

            ' A font built from the appearance's font data belongs to this method and is disposed
            ' before returning; the control's own Font is only borrowed and is never disposed
            ' here.
            If appData.HasFontData Then
                autoDispose = appData.CreateFont(font)
                If autoDispose IsNot Nothing Then font = autoDispose
            End If

            Dim g As Graphics = DrawUtility.GetCachedGraphics(item.ExplorerBar)
            Dim singleLineSize As Size = GetSingleLineItemTextSize(item, appData)
            Dim totalHeight As Integer = 0
            Dim hasMultiline As Boolean = item.SettingsResolved.MaxLines > 1 AndAlso singleLineSize.Width >= textSpaceWidth

            ' Empty or Nothing text takes the single-line height even when MaxLines is above 1,
            ' which is the height GetSingleLineItemTextSize measures for its fixed sample string.
            If hasMultiline AndAlso item.Text IsNot Nothing AndAlso item.Text.Length > 0 Then
                Dim textSize As Size = DrawUtility.MeasureString(g, item.Text, font, textSpaceWidth).ToSize()
                totalHeight = Math.Min(singleLineSize.Height * item.SettingsResolved.MaxLines, textSize.Height)
            Else
                totalHeight = singleLineSize.Height
            End If

            DrawUtility.ReleaseCachedGraphics(g)

            If autoDispose IsNot Nothing Then autoDispose.Dispose()

            Return totalHeight
        End Function

        ''' <summary>
        ''' Empty or Nothing text is measured as the fixed string "Wj", so an item without text
        ''' still gets a line height. The width grows by 4, so a 50-pixel measurement returns 54,
        ''' while the height is returned as measured. An item with no owning control returns
        ''' Size.Empty.
        ''' </summary>
        Friend Shared Function GetSingleLineItemTextSize(ByVal item As UltraExplorerBarItem, ByRef appData As AppearanceData) As Size
            If item Is Nothing OrElse item.ExplorerBar Is Nothing Then
                Return Size.Empty
            End If
            Dim font As Font = item.ExplorerBar.Font
            Dim autoDispose As Font = Nothing

            If appData.HasFontData Then
                autoDispose = appData.CreateFont(font)
                If autoDispose IsNot Nothing Then font = autoDispose
            End If

            Dim g As Graphics = DrawUtility.GetCachedGraphics(item.ExplorerBar)

            Dim itemText As String = If(item.Text Is Nothing OrElse item.Text.Length = 0, "Wj", item.Text)
            Dim singleLineSize As Size = DrawUtility.MeasureString(g, itemText, font).ToSize()

            DrawUtility.ReleaseCachedGraphics(g)
            If autoDispose IsNot Nothing Then autoDispose.Dispose()

            ' always account for the 2-pixel margin
            Return New Size(singleLineSize.Width + 4, singleLineSize.Height)
        End Function

        ''' <summary>
        ''' Starts from the group's item area width and takes off the horizontal text padding and
        ''' the indent, then, unless the image is left out, the image width, its left and right
        ''' padding and the gap on the image's side: 150 - 4 - 10 - 16 - (2 + 2) - 3 leaves 113. The
        ''' result is not clamped and can be negative in a narrow area.
        ''' </summary>
        Friend Shared Function GetWidthAvailableForItemText(ByVal item As UltraExplorerBarItem, ByRef appData As AppearanceData) As Integer
            If item Is Nothing OrElse item.ExplorerBar Is Nothing Then Return 0

            Dim textSpaceWidth As Integer = item.Group.ItemAreaWidth

            ' we may need to take the image's width off
            Dim subtractTheImage As Boolean = True

            ' AndAlso binds tighter than OrElse, so the image is left out when text sits below
            ' large images, when the item neither uses the default image nor has an appearance
            ' image, or when the image is centered.
            If item.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithTextBelow OrElse (Not item.SettingsResolved.UseDefaultImage AndAlso appData.Image Is Nothing OrElse appData.ImageHAlign = HAlign.Center) Then
                subtractTheImage = False
            End If

            textSpaceWidth -= item.ExplorerBar.Metrics.Item.TextPaddingHorzTotal
            textSpaceWidth -= item.SettingsResolved.Indent

            If subtractTheImage Then

                ' NOTE: we're using the item's ImageSize, not the UIElement's....
                textSpaceWidth -= item.ImageSize.Width
                textSpaceWidth -= item.ImagePadding.Left + item.ImagePadding.Right

                ' The left gap is used for a left-aligned image and the right gap for any other
                ' alignment that reaches here.
                Dim paddingBetweenTextAndImage As Integer = If(appData.ImageHAlign = HAlign.Left, item.ExplorerBar.Metrics.Item.PaddingBetweenTextAndImage.Left, item.ExplorerBar.Metrics.Item.PaddingBetweenTextAndImage.Right)

                textSpaceWidth -= paddingBetweenTextAndImage
            End If

            Return textSpaceWidth
        End Function

        ''' <summary>
        ''' From startWidth, a left or right image removes its width plus image padding, the
        ''' expansion button is removed in explorer-bar style when the group shows it, and one
        ''' padding amount comes off last: 200 - (16 + 4) - (20 + 4) - 3 = 153. Like the item
        ''' version, the result can drop below 0.
        ''' </summary>
        Friend Shared Function GetWidthAvailableForHeaderText(ByVal group As UltraExplorerBarGroup, ByVal startWidth As Integer, ByRef appData As AppearanceData, ByVal isNavigationPaneHeader As Boolean) As Integer
            If group Is Nothing OrElse group.ExplorerBar Is Nothing Then Return 0

            Dim textSpaceWidth As Integer = startWidth

            ' we may need to take the image's width off
            If appData.Image IsNot Nothing Then
                If appData.ImageHAlign = HAlign.Left OrElse appData.ImageHAlign = HAlign.Right Then
                    textSpaceWidth -= (group.ExplorerBar.GroupHeaderImageSize.Width + group.ExplorerBar.Metrics.Header.ImagePaddingHorzTotal)
                End If
            End If

            If group.ExplorerBar.IsExplorerBarStyle AndAlso group.SettingsResolved.ShowExpansionIndicator Then
                textSpaceWidth -= (group.ExplorerBar.Metrics.Header.ExpandButtonSize.Width + group.ExplorerBar.Metrics.Header.ExpandButtonPaddingHorzTotal)
            End If

            ' The text padding total applies unless the appearance image is aligned left or right;
            ' such an image replaces it with the matching PaddingBetweenTextAndImage side rather
            ' than adding to it.
            Dim paddingBetweenTextAndImage As Integer = If(isNavigationPaneHeader, group.ExplorerBar.Metrics.Header.TextPaddingHorzTotalNavigationPaneHeader, group.ExplorerBar.Metrics.Header.TextPaddingHorzTotal)

            If Not appData.Image Is Nothing AndAlso appData.ImageHAlign = HAlign.Left Then
                paddingBetweenTextAndImage = group.ExplorerBar.Metrics.Header.PaddingBetweenTextAndImage.Left
            ElseIf Not appData.Image Is Nothing AndAlso appData.ImageHAlign = HAlign.Right Then
                paddingBetweenTextAndImage = group.ExplorerBar.Metrics.Header.PaddingBetweenTextAndImage.Right
            End If

            textSpaceWidth -= paddingBetweenTextAndImage

            Return textSpaceWidth
        End Function

        ''' <summary>
        ''' Any color other than Color.Transparent gives the element a one-entry color map that
        ''' turns that color transparent, replacing maps it already held; Color.Transparent leaves
        ''' the element's maps untouched.
        ''' </summary>
        Friend Shared Sub ApplyTransparentColor(ByVal imageElement As ImageUIElement, ByVal transparentColor As Color)
            If transparentColor <> Color.Transparent Then
                Dim maps(0) As System.Drawing.Imaging.ColorMap
                maps(0) = New System.Drawing.Imaging.ColorMap()
                maps(0).NewColor = Color.Transparent
                maps(0).OldColor = transparentColor
                imageElement.ColorMaps = maps
            End If
        End Sub


        ''' <summary>
        ''' Returns Nothing when the control has no parent or when FindForm throws. The assert lets
        ''' FindForm run when callers further up the stack lack the SafeTopLevelWindows permission,
        ''' and RevertAssert in Finally removes it on every exit, including the returns inside Try.
        ''' </summary>
        Friend Shared Function GetParentForm(ByVal control As Control) As Form
            If control Is Nothing OrElse control.Parent Is Nothing Then
                Return Nothing
            End If

            Try
                Dim uiPermission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
                uiPermission.Assert()
                Return control.FindForm()
            Catch
                Return Nothing
            Finally
                System.Security.CodeAccessPermission.RevertAssert()
            End Try
        End Function


        ''' <summary>
        ''' Scales the hue, brightness and saturation of the current system highlight color and
        ''' rebuilds a color with ColorFromHLS, brightness being passed as the lightness. It is
        ''' recomputed on each read, so it follows changes to the system highlight color.
        ''' </summary>
        Friend Shared ReadOnly Property XPHighlightLightColor() As Color
            Get
                Return Infragistics.Shared.XPItemColor.ColorFromHLS(SystemColors.Highlight.GetHue() * 0.87F, SystemColors.Highlight.GetBrightness() / 0.67F, SystemColors.Highlight.GetSaturation() * 0.167F)
            End Get
        End Property

        ''' <summary>
        ''' Masks ModifierKeys, so Control counts as down even while Shift or Alt are held with it;
        ''' the state is read live on each access.
        ''' </summary>
        Friend Shared ReadOnly Property IsControlKeyDown() As Boolean
            Get
                Return (Control.ModifierKeys And Keys.Control) = Keys.Control
            End Get
        End Property

    End Class
End Namespace
