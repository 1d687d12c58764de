#Region " Imports "

Imports Microsoft.Win32
Imports System.ComponentModel
Imports Infragistics.Shared
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom

Imports WF = System.Windows.Forms
Imports Drawing = System.Drawing
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "Control Class"

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase
        Implements IUltraLicensedComponent
        Implements IImageListProvider
        Implements ISupportInitialize
        Implements Infragistics.Shared.Serialization.ICodeDomSerializableEX
        Implements Infragistics.Shared.Serialization.ICodeDomSerializable
        Implements ISelectionManager

#Region "Public Interface"

#Region "Methods"

        ''' <summary>
        ''' Resets the GroupHeaderContextMenu property
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetGroupHeaderContextMenu()
            Me._groupHeaderContextMenu = Nothing
        End Sub

        ''' <summary>
        ''' Resets the GroupItemAreaContextMenu property
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetGroupItemAreaContextMenu()
            Me._groupItemAreaContextMenu = Nothing
        End Sub

        ''' <summary>
        ''' Resets the ItemContextMenu property
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetItemContextMenu()
            Me._itemContextMenu = Nothing
        End Sub

        ''' <summary>
        ''' Resets the NavigationContextMenu property
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetNavigationContextMenu()
            Me._navigationContextMenu = Nothing
        End Sub

        ''' <summary>
        ''' Resets the OtherContextMenu property
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetOtherContextMenu()
            Me._otherContextMenu = Nothing
        End Sub


        ''' <summary>
        ''' Saves the layout to the specified file.
        ''' </summary>
        ''' <param name="stream">An open stream to save the layout to.</param>
        <Browsable(False)> _
        Public Sub SaveAsBinary(ByVal stream As System.IO.Stream)
            ' True selects the binary format, and False, in the Xml overloads, selects Xml.
            Me.SaveHelper(stream, True)
        End Sub

        ''' <summary>
        ''' Saves the layout to the specified file.
        ''' </summary>
        ''' <param name="filename">File name to save the layout to.</param>
        ''' <remarks>
        ''' To save the layout to an xml file, call the <see cref="SaveAsXml(String)">SaveAsXml</see> method.
        ''' </remarks>
        <Browsable(False)> _
        Public Sub SaveAsBinary(ByVal filename As String)
            ' The file is closed in Finally even when SaveHelper throws.
            Dim file As New System.IO.FileStream(filename, IO.FileMode.Create, IO.FileAccess.Write)
            Try
                Me.SaveHelper(file, True)
            Finally
                file.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Saves the layout to the specified Xml file as Xml.
        ''' </summary>
        ''' <param name="stream">An open stream to save the layout to.</param>
        <Browsable(False)> _
        Public Sub SaveAsXml(ByVal stream As System.IO.Stream)
            Me.SaveHelper(stream, False)
        End Sub

        ''' <summary>
        ''' Saves the layout to the specified file.
        ''' </summary>
        ''' <param name="filename">File name to save the layout to.</param>
        ''' <remarks>
        ''' To save the layout to a binary file, call the <see cref="SaveAsBinary(String)">SaveAsBinary</see> method.
        ''' </remarks>
        <Browsable(False)> _
        Public Sub SaveAsXml(ByVal filename As String)
            Dim file As New System.IO.FileStream(filename, IO.FileMode.Create, IO.FileAccess.Write)
            Try
                Me.SaveHelper(file, False)
            Finally
                file.Close()
            End Try
        End Sub


        ' 10/27/05 BR07448
        ' Added ResolveAppearance and ResolveNavigationOverflowButtonAreaAppearance methods so that
        ' the resolved appearance can be tweaked by the user.
        '
        ''' <summary>
        ''' Resolves appearance of the UltraExplorerBar respecting property levels and view styles.
        ''' </summary>
        ''' <param name="appearance">Appearance to resolve</param>
        ''' <param name="requestedProps">Specifies which appearance properties to resolve.</param>
        ''' <remarks>
        ''' <p class="body">The ResolveAppearance method can be used to obtain the appearance 
        ''' settings of the UltraExplorerBar with an <see cref="UltraExplorerBarViewStyle"/> taken into account. It allows 
        ''' you to emulate the appearance of the control in a specific view style regardless of 
        ''' the view style the control is currently being displayed in. Setting view style of 
        ''' the UltraExplorerBar via the <see cref="ViewStyle"/> property can quickly change
        ''' the appearance of the UltraExplorerBar without you having to resort to multitude
        ''' of property settings such as <see cref="Appearance"/> property settings. Note that the 
        ''' viewstyle does not override the appearance property settings. So if you have set 
        ''' some property of an appearance (e.g. BackColor), as long as that property is set (i.e 
        ''' it is not set to a default value). This method can aid you in writing a customized
        ''' draw handler based on the <see cref="UltraExplorerBar.DoubleBuffered">DoubleBufferPaint event</see>, where you can manually draw
        ''' the explorer bar using the resolved appearance from this method according to the current
        ''' view style. It can also be used to tweak the resolved appearance. Say you have an 
        ''' appearance of the explorer bar where you don't resolve the backcolor etc... (appearance
        ''' property setting is set to something other than UltraExplorerBar and you don't set any
        ''' of the appearance property to a color). Then you can manually resolve the appearance
        ''' and set the <b>BackColor</b> and <b>ForeColor</b> and other properties to some values based on the application state.</p>
        ''' </remarks>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The control's own Appearance is merged first. The view-style defaults below set a
            ' property only if it is still requested and not yet set, so explicit settings always
            ' win.
            Me.Appearance.MergeData(appearance, requestedProps)

            If Me.IsViewStyleExplorerBar Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, UltraExplorerBarUtility.GetThemedBackgroundGradient(Me))
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, UltraExplorerBarUtility.GetThemedBackgroundGradient2(Me))

                ' Each default clears its flag from requestedProps once applied. Later fallbacks
                ' in this method, and the caller, then leave that property alone, so the order of
                ' these blocks sets priority.
                If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
                End If
            ElseIf Me.IsViewStyleXP Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Drawing.SystemColors.ControlLightLight)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, Drawing.SystemColors.Control)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColorDisabled, Drawing.SystemColors.ControlLightLight)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColorDisabled2, Drawing.SystemColors.Control)

                If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
                End If
            ElseIf Me.IsViewStyleVisualStudio2005 Then
                Dim ct As VisualStudio2005ColorTable.VisualStudio2005Colors = VisualStudio2005ColorTable.Colors
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, ct.ToolboxItemAreaGradientLight)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, ct.ToolboxItemAreaGradientDark)

                If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
                End If
            End If

            ' This generic fallback runs after the view-style blocks. The control's BackColor is
            ' used only when no view style supplied a back color, as with Office2000 or Office2003
            ' here.
            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = Me.BackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If 0 <> (requestedProps And AppearancePropFlags.ForeColor) AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = Me.ForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BorderColor) AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then

                ' The border color falls back by view style. Styles other than XP and Office2003
                ' get WindowText.
                If Me.IsViewStyleXP Then
                    appearance.BorderColor = UltraExplorerBarUtility.XPHighlightLightColor
                ElseIf Me.IsViewStyleOffice2003 Then
                    appearance.BorderColor = Office2003Colors.OutlookNavPaneBorder
                Else
                    appearance.BorderColor = Drawing.SystemColors.WindowText
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BorderColor3DBase) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                appearance.BorderColor3DBase = Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BorderAlpha) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                appearance.BorderAlpha = Infragistics.Win.Alpha.Opaque
                requestedProps = requestedProps And Not AppearancePropFlags.BorderAlpha
            End If

        End Sub

        ''' <summary>
        ''' Resolves NavigationOverflowButtonAreaAppearance respecting property levels and view styles.
        ''' </summary>
        ''' <param name="appearance">Appearance to resolve.</param>
        ''' <param name="requestedProps">Specifies which appearance properties to resolve.</param>
        ''' <remarks>
        ''' <p class="body">The ResolveNavigationOverflowButtonAreaAppearance method can be used to obtain the appearance
        ''' settings of the <see cref="NavigationOverflowButtonAreaAppearance"/> of the UltraExplorerBar taken into account the <see cref="UltraExplorerBarViewStyle"/>. It allows
        ''' you to emulate the appearance of the control in a specific view style regardless of 
        ''' the view style the control is currently being displayed in. Setting view style of 
        ''' the UltraExplorerBar via the <see cref="ViewStyle"/> property can quickly change
        ''' the appearance of the UltraExplorerBar without you having to resort to multitude
        ''' of property settings such as <see cref="Appearance"/> property settings. Note that the 
        ''' viewstyle does not override the appearance property settings. So if you have set 
        ''' some property of an appearance (e.g. BackColor), as long as that property is set (i.e 
        ''' it is not set to a default value). This method can aid you in writing a customized
        ''' draw handler based on the <see cref="UltraExplorerBar.DoubleBuffered">DoubleBufferPaint event</see>, where you can manually draw
        ''' the explorer bar using the resolved appearance from this method according to the current
        ''' view style. It can also be used to tweak the resolved appearance. Say you have an 
        ''' appearance of the explorer bar where you don't resolve the backcolor etc... (appearance
        ''' property setting is set to something other than UltraExplorerBar and you don't set any
        ''' of the appearance property to a color). Then you can manually resolve the appearance
        ''' and set the <b>BackColor</b> and <b>ForeColor</b> and other properties to some values based on the application state. 
        ''' </p>
        ''' </remarks>
        Public Sub ResolveNavigationOverflowButtonAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Unlike ResolveAppearance, no final fallback to the control's colors happens here.
            ' Any property left unresolved stays in requestedProps for the caller.
            Me.NavigationOverflowButtonAreaAppearance.MergeData(appearance, requestedProps)

            ' ExplorerBar and Office2003 share the same gradient colors, but the gradient runs
            ' horizontally for ExplorerBar and vertically for Office2003. Only Office2003 also
            ' gets a border color.
            If Me.IsViewStyleExplorerBar OrElse Me.IsViewStyleOffice2003 Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Office2003Colors.OutlookNavPaneGroupHeaderGradientLight)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, Office2003Colors.OutlookNavPaneGroupHeaderGradientDark)

                If (0 <> (requestedProps And AppearancePropFlags.BackGradientStyle)) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    If Me.IsViewStyleExplorerBar Then
                        appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    Else
                        appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If

                If Me.IsViewStyleOffice2003 Then
                    UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BorderColor, Office2003Colors.OutlookNavPaneBorder)
                End If
            ElseIf Me.IsViewStyleXP Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Drawing.SystemColors.ControlLightLight)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, Drawing.SystemColors.Control)

                If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
                End If
            ElseIf Me.IsViewStyleOffice2000 Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Drawing.SystemColors.Control)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BorderColor, Drawing.SystemColors.ControlDarkDark)
            End If
        End Sub

        ''' <summary>
        ''' Resolves the appearance for the NavigationOverflowQuickCustomizeButtonUIElement.
        ''' </summary>
        ''' <param name="appearance">AppearanceData to contain the resolved appearance</param>
        ''' <param name="requestedProps">AppearanceProperties to resolve.</param>
        ''' <param name="isHotTracking">Specifies whether the element is hot tracked.</param>
        Public Sub ResolveNavigationOverflowQuickCustomizeButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isHotTracking As Boolean)
            ' No group is passed, and the explorer bar itself is passed, to the group's shared
            ' helper.
            UltraExplorerBarGroup.ResolveNavigationOverflowButtonAppearanceHelper(appearance, requestedProps, Nothing, isHotTracking, False, False, False, Me, Nothing)
        End Sub

        ''' <summary>
        ''' Resolves the appearance for the NavigationSplitterBarUIElement.
        ''' </summary>
        ''' <param name="appearance">AppearanceData to contain the resolved appearance</param>
        ''' <param name="requestedProps">AppearanceProperties to resolve.</param>
        ''' <remarks></remarks>
        Public Sub ResolveNavigationSplitterAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.NavigationSplitterAppearance.MergeData(appearance, requestedProps)

            ' The splitter gradient is vertical in ExplorerBar, Office2003 and XP styles. Only
            ' Office2003 and Office2000 set a border color.
            If Me.IsViewStyleExplorerBar OrElse Me.IsViewStyleOffice2003 Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Office2003Colors.OutlookNavPaneSplitterGradientLight)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, Office2003Colors.OutlookNavPaneSplitterGradientDark)

                If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
                End If


                If Me.IsViewStyleOffice2003 Then
                    UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BorderColor, Office2003Colors.OutlookNavPaneBorder)
                End If
            ElseIf Me.IsViewStyleXP Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Drawing.SystemColors.Control)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor2, Drawing.SystemColors.ControlDarkDark)

                If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
                End If
            ElseIf Me.IsViewStyleOffice2000 Then
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BackColor, Drawing.SystemColors.Control)
                UltraExplorerBarUtility.SetAppearanceColor(appearance, requestedProps, AppearancePropFlags.BorderColor, Drawing.SystemColors.ControlDarkDark)
            End If
        End Sub

#End Region

#End Region

#Region "Internal Interface"

        ''' <summary>
        ''' This counter only ever increments. Its value matters only when compared with a value
        ''' read earlier.
        ''' </summary>
        Friend Sub BumpItemHeightVersion()
            Me._itemHeightVersion += 1
        End Sub

        Friend Sub BumpItemPositionsVersion()
            Me.itemPositionsVersion += 1
        End Sub

        Friend Sub ConfigureScrollBar()
            If Me.NeedScrollBar Then
                If Me.scrollBar Is Nothing Then

                    Me._scrollBar = New ScrollBarInfo(Me, WF.Orientation.Vertical, Me.Appearances)
                    ' The handlers are attached once, when the scroll bar is created.
                    AddHandler Me.scrollBar.Scroll, Me.ScrollHandler
                    AddHandler Me.scrollBar.ValueChanged, Me.ScrollValueChangedHandler

                    ' We don't update the scrollbar metrics immediately here. We will update
                    ' the scroll metrics later after we have calculated the total scrollable
                    ' height so we don't want to recalculate the ui element rects twice.
                    '
                    Me.scrollBar.SmallChange = 1
                    ' Setting the flag makes the block below set the range of the new scroll bar
                    ' during this same call.
                    Me.ResetScrollbarMetrics()
                    ' This is called after the scroll bar exists, because SetScrollBarStyle does
                    ' nothing while scrollBar is Nothing.
                    Me.SetScrollBarStyle()
                    ' A ScrollBarLook set on the control replaces the scroll bar's own look only
                    ' when one has been assigned.
                    If Not Me._scrollBarLook Is Nothing Then
                        Me.scrollBar.ScrollBarLook = Me._scrollBarLook
                    End If
                ElseIf ScrollbarsSetting.Disabled = Me.Scrollbars Then
                    Me.scrollBar.Enabled = False
                Else
                    Me.scrollBar.Enabled = True
                End If

                ' Metrics are recomputed only after ResetScrollbarMetrics has set the flag. The
                ' flag is cleared once they are applied.
                If Me._resetScrollBarMetrics Then

                    ' 11/1/06 NAS 6.3 Fixed Group Headers, FixedGroupHeaderCount
                    '
                    Dim scrollAreaRect As Drawing.Rectangle = UltraExplorerBarUtility.RectMinusMargins(Me.ControlUIElement.RectInsideBorders, Me.MarginsResolved)

                    ' Height is floored at 0 so a collapsed control never passes a negative value.
                    Dim height As Integer = Math.Max(scrollAreaRect.Height, 0)

                    ' Don't reset the scroll position. We need to keep its current value.
                    '
                    Me.scrollBar.Initialize(0, _
                                            Math.Max(0, Me.VisibleGroupsManager.ScrollHeight - scrollAreaRect.Height), _
                                            SCROLLBAR_SMALL_CHANGE, height)

                    ' Verify the scroll position.
                    '
                    Me.scrollPosition = Math.Min(Me.scrollPosition, Me.scrollBar.Maximum)


                    ' Value is assigned after clamping, so it is always within 0 to Maximum.
                    ' Assigning it can raise ValueChanged, which is handled by
                    ' ScrollValueChangedHandler.
                    Me.scrollBar.Value = Me.scrollPosition
                    Me._resetScrollBarMetrics = False
                End If
            End If
        End Sub

        ' 10/25/05 BR07367
        ' Make code available to display the explorer bar designer dialog.
        '
        Friend Sub DisplayDesignerDialog(ByVal initialTab As Infragistics.Win.UltraWinExplorerBar.DesignerDialogTab)
            Try
                ' Designer dialog will set the properties on the explorer bar and that causes
                ' the PropertyGrid to refresh and reselect the object. Since we removed the
                ' ContainerControl from the Controls collection (in the OnDesignerModified ),
                ' the PropertyGrid deselect the container control. Therefore remove the container
                ' controls from the selected controls collection to avoid that from happening.
                '
                Me.RemoveContainerControlsFromSelection()

                ' The flag is True only while the modal dialog is open. Finally clears it on every
                ' exit path.
                Me._isDisplayingDesignerDialog = True

                Using dialog As New DesignerDialog(Me, initialTab)
                    dialog.ShowDialog(Me.FindForm())
                End Using
            Catch ex As Exception
                If Me Is Nothing Then
                    Throw ex
                End If
            Finally
                Me._isDisplayingDesignerDialog = False
            End Try
        End Sub

        Friend Sub ExitEditMode()
            ' The active group takes precedence. The active item exits edit mode only when no
            ' group is active.
            If Not Me.ActiveGroup Is Nothing Then
                Me.ExitEditMode(Me.ActiveGroup)
            ElseIf Not Me.ActiveItem Is Nothing Then
                Me.ExitEditMode(Me.ActiveItem)
            End If
        End Sub

        Friend Sub InternalSetSelectedGroup(ByVal group As UltraExplorerBarGroup)
            Me._selectedGroup = group
        End Sub

        Friend Sub LoadLayout()
            Using dialog As New LoadSaveDialog(Me, LoadSaveDialogType.Load)
                dialog.ShowDialog(Me)
            End Using
        End Sub

        Friend Sub OnDragSplitterBegin()
            ' Splitter dragging is tracked only in the Outlook navigation pane style. Other styles
            ' ignore the begin and end calls.
            If Not Me.IsOutlookNavigationPaneStyle Then Return

            Me._draggingSplitterBar = True
        End Sub

        Friend Sub OnDragSplitterEnd()
            If Not Me.IsOutlookNavigationPaneStyle Then Return

            Me._draggingSplitterBar = False
        End Sub

        ''' <summary>
        ''' Resizes the navigation pane's group header area as the splitter is dragged. It does
        ''' nothing outside the Outlook navigation pane style or when no group is visible. It
        ''' changes NavigationMaxGroupHeaders only once the mouse has moved a full header height
        ''' past the splitter.
        ''' </summary>
        Friend Sub OnDragSplitterMove(ByVal clientMousePosition As Drawing.Point)
            If Not Me.IsOutlookNavigationPaneStyle Then Return
            ' At least one visible group is required, because VisibleGroups(0) is read below.
            If Me.VisibleGroups.Count = 0 Then Return

            Dim mousePos As Drawing.Point = Me.PointToScreen(clientMousePosition)

            Dim splitterBarElement As NavigationSplitterBarUIElement = Me.NavigationSplitterBarUIElement
            If Not splitterBarElement Is Nothing Then
                Dim splitterScreenRect As Drawing.Rectangle = Me.RectangleToScreen(splitterBarElement.Rect)

                Dim incrementPending As Boolean = False
                Dim incrementingHeaderAreaCount As Boolean = False ' Or decrement

                ' if you drag down over the splitter bar then increment the num of
                ' groups in the navigation.
                '
                Dim rectInsideBorders As Drawing.Rectangle = UltraExplorerBarUtility.RectMinusMargins(Me.UIElement.RectInsideBorders, Me.MarginsResolved)

                ' Above the splitter, the drag must clear the splitter top by the height of the
                ' next group that would join the header area, at index NavigationGroupHeaderCount.
                ' When every visible group is already in the header area, nothing is pending.
                If mousePos.Y < splitterScreenRect.Top Then
                    incrementingHeaderAreaCount = False

                    ' If there are more visible groups than the navig count then allow to drag only
                    ' if there is enough space for any current group. If all the groups are in the
                    ' header ara then don't need to allow for current groups.
                    '
                    If Me.Metrics.NavigationPane.NavigationGroupHeaderCount < Me.VisibleGroupsManager.VisibleGroups.Count Then
                        Dim groupHeaderHeight As Integer = Me.Metrics.Header.GetHeight(Me.VisibleGroupsManager.VisibleGroups.Item(Me.Metrics.NavigationPane.NavigationGroupHeaderCount), rectInsideBorders.Width)
                        incrementPending = mousePos.Y < splitterScreenRect.Top - groupHeaderHeight
                    End If
                ElseIf mousePos.Y > splitterScreenRect.Bottom Then
                    incrementingHeaderAreaCount = True

                    If Me.Metrics.NavigationPane.NavigationGroupHeaderCount > 0 Then
                        Dim groupHeaderHeight As Integer = Me.Metrics.Header.GetHeight(Me.VisibleGroupsManager.VisibleGroups.Item(Me.Metrics.NavigationPane.NavigationGroupHeaderCount - 1), rectInsideBorders.Width)
                        incrementPending = mousePos.Y > splitterScreenRect.Bottom + groupHeaderHeight
                    End If
                End If

                ' The new count is worked out again from the mouse position, so one drag can add
                ' or remove several headers at once.
                If incrementPending Then
                    Dim numGroupsInHeader As Integer = 0

                    ' check how many the current group can fit in the current group.
                    '
                    Dim y As Integer = Math.Max(rectInsideBorders.Top + Me.NavigationCurrentGroupAreaMinHeight + Me.Metrics.NavigationPane.SplitterHeight, clientMousePosition.Y)

                    ' When dragging down, counting starts one first-header height higher. This
                    ' lets one more header fit than the mouse position alone would allow.
                    If incrementingHeaderAreaCount Then
                        y -= Me.Metrics.Header.GetHeight(Me.VisibleGroups(0), rectInsideBorders.Width)
                    End If

                    ' Groups are counted from index 0 in order, stopping at the first one that
                    ' would not fit. The header area is always a leading run of the visible
                    ' groups.
                    For i As Integer = 0 To Me.VisibleGroups.Count - 1
                        Dim heightOfGroup As Integer = Me.Metrics.Header.GetHeight(Me.VisibleGroups(i), rectInsideBorders.Width)

                        ' Make sure the last group fits in. This already accounts for the draw line.
                        '
                        If Me.IsViewStyleExplorerBar Then
                            heightOfGroup += 1
                        End If

                        ' Each header must fit together with the overflow button area below it,
                        ' inside the bottom of the margin-adjusted client rectangle.
                        If y + heightOfGroup + Me.Metrics.NavigationPane.NavigationOverflowButtonAreaHeight > rectInsideBorders.Bottom Then
                            Exit For
                        End If

                        numGroupsInHeader += 1
                        y += heightOfGroup
                    Next i

                    ' When every visible group fits, -1 is stored instead of the count.
                    If numGroupsInHeader = Me.VisibleGroups.Count Then
                        Me.NavigationMaxGroupHeaders = -1
                    Else
                        Me.NavigationMaxGroupHeaders = numGroupsInHeader
                    End If
                End If
            End If
        End Sub

        ' 10/31/05
        ' Moved the following code from OnDesignerModified into a method and
        ' call it also from this.InitializeSettings. The reason for this change
        ' is that we need links between the groups and the container control early
        ' on so the group collapsed state restoring works correctly.
        '
        Friend Sub ProcessOrphanedContainerControls()
            ' Look for orphaned container controls after all the groups have been de-serialized and
            ' hook them up to their respective groups and attach the container controls to the respective controls.
            '
            Dim controlsArray As Array = Array.CreateInstance(GetType(Object), New Integer() {Me.Controls.Count}, New Integer() {0})
            ' The controls are copied to an array first because the loop removes controls from
            ' Me.Controls. Iterating the live collection while removing would skip entries or
            ' fail.
            Me.Controls.CopyTo(controlsArray, 0)

            For Each control As WF.Control In controlsArray

                Dim container As UltraExplorerBarContainerControl = TryCast(control, UltraExplorerBarContainerControl)

                If Not container Is Nothing Then

                    ' See if a group is already referring to this container control.
                    '
                    Dim hasCorrespondingGroup As Boolean = False
                    For Each group As UltraExplorerBarGroup In Me.Groups
                        ' A container that a group already refers to is attached to that group,
                        ' and the search stops at the first match.
                        If group.ShouldSerializeContainer() AndAlso group.Container Is container Then
                            hasCorrespondingGroup = True
                            group.AttachContainerControl()
                            Exit For
                        End If
                    Next group

                    ' 2/11/05 - NAS 5.1 Multi-Sizable Container Control Support
                    ' Try to find the group to which this control should belong based on the names
                    ' of the group and the control (assuming it was switched to MultiContainer style),
                    ' by using UltraExplorerBarContainerControl.LastGroupIndex.
                    '
                    If Not hasCorrespondingGroup Then
                        Dim group As UltraExplorerBarGroup = Nothing

                        ' Fallback matching tries LastGroupKey first, then LastGroupIndex. A
                        ' candidate group is accepted only if it does not already serialize a
                        ' container of its own. This way an orphan never displaces a container
                        ' that is already assigned.
                        If container.LastGroupKey.Length > 0 AndAlso _
                            Me.Groups.Exists(container.LastGroupKey) AndAlso _
                            Not Me.Groups.Item(container.LastGroupKey).ShouldSerializeContainer() Then
                            group = Me.Groups.Item(container.LastGroupKey)
                        End If

                        ' The index is bounds-checked against Groups.Count, so a stale index from
                        ' a removed group is ignored.
                        If group Is Nothing AndAlso container.LastGroupIndex > -1 AndAlso container.LastGroupIndex < Me.Groups.Count AndAlso Not Me.Groups.Item(container.LastGroupIndex).ShouldSerializeContainer() Then
                            group = Me.Groups.Item(container.LastGroupIndex)
                        End If

                        If Not group Is Nothing Then
                            ' The group is switched to the ControlContainer style before it
                            ' receives the container. Only the local Settings.Style is changed,
                            ' and only if the resolved style differs.
                            If group.SettingsResolved.Style <> GroupStyle.ControlContainer Then
                                group.Settings.Style = GroupStyle.ControlContainer
                            End If
                            group.Container = container
                            hasCorrespondingGroup = True
                        End If
                    End If

                    ' If the there is no corresponding group for the control then remove it.
                    '
                    If Not hasCorrespondingGroup Then
                        ' Dispose of the child controls.
                        '
                        container.Initialize(Nothing, Nothing)

                        Dim host As IDesignerHost = Me.DesignerHost

                        ' The flag is set just for the removal and destroy calls. It is cleared in
                        ' Finally even if either call throws.
                        Me.IgnoreContainerControlRemoval = True

                        ' Clean up the container control if it wasn't parented and hence has
                        ' no corresponding group.
                        '
                        Try
                            Me.Controls.Remove(container)
                            ' DestroyComponent runs only when a designer host exists. Without one,
                            ' the container is only removed from Controls.
                            If Not host Is Nothing Then
                                host.DestroyComponent(container)
                            End If
                        Finally
                            Me.IgnoreContainerControlRemoval = False
                        End Try
                    End If
                End If
            Next control
        End Sub

        Friend Sub Reset(ByVal resetImagelists As Boolean)
            Me.ResetAcceptsFocus()
            Me.ResetAnimationEnabled()
            Me.ResetAnimationSpeed()
            Me.ResetAppearance()
            Me.ResetAppearances()
            Me.ResetBorderStyle()
            Me.ResetColumnCount()
            Me.ResetColumnSpacing()
            Me.ResetGroups()
            Me.ResetGroupSettings()
            Me.ResetGroupSpacing()
            ' Image lists are reset only when requested. Every other property listed is always
            ' reset.
            If resetImagelists Then
                Me.ResetImageListLarge()
                Me.ResetImageListSmall()
            End If
            Me.ResetImageSizeLarge()
            Me.ResetImageSizeSmall()
            Me.ResetImageTransparentColor()
            Me.ResetItemSettings()
            Me.ResetMargins()
            Me.ResetScrollbars()
            Me.ResetShowDefaultContextMenu()
            Me.ResetStateButtonCheckStyle()
            Me.ResetStyle()
            Me.ResetText()
            Me.ResetUseLargeGroupHeaderImages()
            Me.ResetViewStyle()
            Me.ResetNavigationOverflowButtonAreaAppearance()
            Me.ResetNavigationSplitterAppearance()
            Me.ResetNavigationMaxGroupHeaders()
            Me.ResetNavigationAllowGroupReorder()
            Me.ResetNavigationCurrentGroupAreaMinHeight()
        End Sub

        Friend Sub ResetScrollbarMetrics()
            Me._resetScrollBarMetrics = True
        End Sub

        Friend Sub SaveLayout()
            Using dialog As New LoadSaveDialog(Me, LoadSaveDialogType.Save)
                dialog.ShowDialog(Me)
            End Using
        End Sub

        ' Made this protected internal so it can be called from the UltraExplorerBarGroup class.
        '
        ''' <exclude/>
        Protected Friend Overridable Sub SerializationHelper(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Each property is written only when its ShouldSerialize method returns True. The
            ' string keys become part of every saved layout, so renaming a key changes what is
            ' written.
            If Me.ShouldSerializeAcceptsFocus() Then
                Utils.SerializeProperty(info, "AcceptsFocus", Me._acceptsFocus)
            End If
            If Me.ShouldSerializeAnimationEnabled() Then
                Utils.SerializeProperty(info, "AnimationEnabled", Me._animationEnabled)
            End If
            If Me.ShouldSerializeAnimationSpeed() Then
                Utils.SerializeProperty(info, "AnimationSpeed", Me._animationSpeed)
            End If
            If Me.ShouldSerializeAppearance() Then
                ' Appearance is written through appearanceHolder, not the Appearance property. The
                ' navigation splitter and overflow button area appearances are written the same
                ' way.
                Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
            End If
            If Me.ShouldSerializeAppearances() Then
                Utils.SerializeProperty(info, "Appearances", Me._appearances)
            End If

            If Me.ShouldSerializeBorderStyle() Then
                Utils.SerializeProperty(info, "BorderStyle", Me._borderStyle)
            End If
            If Me.ShouldSerializeColumnCount() Then
                Utils.SerializeProperty(info, "ColumnCount", Me._columnCount)
            End If
            If Me.ShouldSerializeColumnSpacing() Then
                Utils.SerializeProperty(info, "ColumnSpacing", Me._columnSpacing)
            End If
            If Me.ShouldSerializeGroups() Then
                Utils.SerializeProperty(info, "Groups", Me._groups)
            End If
            If Me.ShouldSerializeGroupSettings() Then
                Utils.SerializeProperty(info, "GroupSettings", Me._groupSettings)
            End If
            If Me.ShouldSerializeGroupSpacing() Then
                Utils.SerializeProperty(info, "GroupSpacing", Me._groupSpacing)
            End If
            If Me.ShouldSerializeImageSizeLarge() Then
                Utils.SerializeProperty(info, "ImageSizeLarge", Me._imageSizeLarge)
            End If
            If Me.ShouldSerializeImageSizeSmall() Then
                Utils.SerializeProperty(info, "ImageSizeSmall", Me._imageSizeSmall)
            End If
            If Me.ShouldSerializeImageTransparentColor() Then
                Utils.SerializeProperty(info, "ImageTransparentColor", Me._imageTransparentColor)
            End If
            If Me.ShouldSerializeItemSettings() Then
                Utils.SerializeProperty(info, "ItemSettings", Me._itemSettings)
            End If
            If Me.ShouldSerializeMargins() Then
                Utils.SerializeProperty(info, "Margins", Me._margins)
            End If

            ' 1/31/05 BR02111
            ' Serialize the new property.
            '
            If Me.ShouldSerializeNavigationAllowGroupReorder() Then
                Utils.SerializeProperty(info, "NavigationAllowGroupReorder", Me._navigationAllowGroupReorder)
            End If

            ' 7/22/04
            ' NAS 4.21 - Outlook Navigation Bar style
            '
            If Me.ShouldSerializeNavigationMaxGroupHeaders() Then
                Utils.SerializeProperty(info, "NavigationMaxGroupHeaders", Me._navigationMaxGroupHeaders)
            End If
            If Me.ShouldSerializeNavigationCurrentGroupAreaMinHeight() Then
                Utils.SerializeProperty(info, "NavigationCurrentGroupAreaMinHeight", Me._navigationCurrentGroupAreaMinHeight)
            End If
            ' 11/13/04 Scrunching header in NavPane
            '
            If Me.ShouldSerializeNavigationCurrentGroupAreaHeaderVisible() Then
                Utils.SerializeProperty(info, "NavigationCurrentGroupAreaHeaderVisible", Me._navigationCurrentGroupAreaHeaderVisible)
            End If

            ' 7/10/03 UWG2494
            '
            If Me.ShouldSerializeScrollBarLook() Then
                Utils.SerializeProperty(info, "ScrollBarLook", Me._scrollBarLook)
            End If

            ' 9/13/03 UWG2300
            '
            If Me.ShouldSerializeScrollbars() Then
                Utils.SerializeProperty(info, "Scrollbars", Me._scrollbars)
            End If

            If Me.ShouldSerializeShowDefaultContextMenu() Then
                Utils.SerializeProperty(info, "ShowDefaultContextMenu", Me._showDefaultContextMenu)
            End If
            If Me.ShouldSerializeStateButtonCheckStyle() Then
                Utils.SerializeProperty(info, "StateButtonCheckStyle", Me._stateButtonCheckStyle)
            End If
            If Me.ShouldSerializeStyle() Then
                Utils.SerializeProperty(info, "Style", Me._style)
            End If
            If Me.ShouldSerializeUseLargeGroupHeaderImages() Then
                Utils.SerializeProperty(info, "UseLargeGroupHeaderImages", Me._useLargeGroupHeaderImages)
            End If

            ' 8/8/02 - add new LargeNavigationOverflowButtonImages property
            If Me.ShouldSerializeUseLargeNavigationOverflowButtonImages() Then
                Utils.SerializeProperty(info, "UseLargeNavigationOverflowButtonImages", Me._useLargeNavigationOverflowButtonImages)
            End If
            If Me.ShouldSerializeViewStyle() Then
                Utils.SerializeProperty(info, "ViewStyle", Me._viewStyle)
            End If

            If Me.ShouldSerializeNavigationSplitterAppearance() Then
                Utils.SerializeProperty(info, "NavigationSplitterAppearance", Me.navigationSplitterAppearanceHolder)
            End If

            If Me.ShouldSerializeNavigationOverflowButtonAreaAppearance() Then
                Utils.SerializeProperty(info, "NavigationOverflowButtonAreaAppearance", Me.navigationOverflowButtonAreaAppearanceHolder)
            End If
        End Sub

        Friend Sub SetScrollBarStyle()
            If Me.scrollBar Is Nothing Then Return
            ' Themed scroll bar elements are transparent in the Office2000 view style and use the
            ' default alpha in all others. This can run before the scroll bar exists and is a
            ' no-op then.
            If Me.IsViewStyleOffice2000 Then
                Me.scrollBar.ScrollBarLook.Appearance.ThemedElementAlpha = Alpha.Transparent
            Else
                Me.scrollBar.ScrollBarLook.Appearance.ThemedElementAlpha = Alpha.Default
            End If
        End Sub

        Friend Sub ToggleGroupVisibility(ByVal group As UltraExplorerBarGroup)
            ' Toggle the visibility
            '
            group.Visible = Not group.Visible

            ' Select the next group that is visible if this one just got hidden.
            ' Unselect the group if there are no other visible groups.
            '
            If Me.IsListbarStyle OrElse _
                Me.IsToolboxStyle OrElse _
                Me.IsOutlookNavigationPaneStyle Then
                ' In these styles, hiding the selected group moves the selection to the nearest
                ' visible group. Later groups are searched first, then earlier ones, using
                ' VisibleResolved.
                If Not group.Visible AndAlso group.Selected Then
                    If Me.Groups.Count > group.Index + 1 Then
                        For i As Integer = group.Index + 1 To Me.Groups.Count - 1
                            If Me.Groups.Item(i).VisibleResolved Then
                                Me.SelectedGroup = Me.Groups.Item(i)
                                Exit Sub
                            End If
                        Next i
                    End If

                    If group.Index > 0 Then
                        For i As Integer = group.Index - 1 To 0 Step -1
                            If Me.Groups.Item(i).VisibleResolved Then
                                Me.SelectedGroup = Me.Groups.Item(i)
                                Exit Sub
                            End If
                        Next i
                    End If
                ElseIf group.Visible AndAlso (Me.SelectedGroup Is Nothing OrElse Not Me.SelectedGroup.VisibleResolved) Then
                    Me.SelectedGroup = group
                End If
            End If
        End Sub

        ' 6/23/03 UWG2065 UWG2080
        '
        ' Overload the VerifyScrollPosition to take the scroll position as a parameter.
        '
        Friend Sub VerifyScrollPosition()
            Dim verifiedPos As Integer = Me.VerifyScrollPosition(Me.scrollPosition)
            ' The field is written only when verification changed it.
            If Me.scrollPosition <> verifiedPos Then
                Me.scrollPosition = verifiedPos
            End If
        End Sub

        ' 6/23/03 UWG2065 UWG2080
        '
        ' Overload the VerifyScrollPosition to take the scroll position as a parameter.
        '
        Friend Function VerifyScrollPosition(ByVal scrollPosition As Integer) As Integer
            ' A position of 0 is always valid and is returned without measuring anything.
            If 0 = scrollPosition Then Return scrollPosition

            Dim verifiedPos As Integer = scrollPosition

            Dim scrollAreaRect As Drawing.Rectangle = UltraExplorerBarUtility.RectMinusMargins(Me.ControlUIElement.RectInsideBorders, Me.MarginsResolved)

            ' 11/1/06 NAS 6.3 Fixed Group Headers, FixedGroupHeaderCount
            '
            If Me.VisibleGroupsManager.ScrollHeight - verifiedPos < scrollAreaRect.Height Then
                verifiedPos = Me.VisibleGroupsManager.ScrollHeight - scrollAreaRect.Height
            End If

            ' Content shorter than the area gives a negative result, such as 150 - 200 = -50,
            ' which is clamped to 0.
            If verifiedPos < 0 Then
                verifiedPos = 0
            End If

            Return verifiedPos
        End Function

#Region "Items Check State Implementation"

        ' Added CheckItem method so it can be called from the UltraExplorerBarItem.
        '
        Friend Sub CheckItem(ByVal item As UltraExplorerBarItem, ByVal newValue As Boolean, ByVal allowCancel As Boolean)
            ' Items with no explorer bar or no group are ignored, and no events fire for them.
            If Nothing Is item.ExplorerBar OrElse Nothing Is item.Group Then Return

            ' ItemCheckStateChanging fires only when allowCancel is True. Cancelling leaves every
            ' check state untouched.
            If allowCancel Then
                Dim e As New CancelableItemEventArgs(item)
                Me.FireEvent(UltraExplorerBarEventIds.ItemCheckStateChanging, e)
                If e.Cancel Then Return
            End If

            ' The target item's state is set before the others are unchecked.
            item.InternalSetChecked(newValue)

            ' Iterate over all the items in the exclusive group (all the items 
            ' in the control or all the items in the group depending on the
            ' StateButtonCheckStyle and sync the check state.
            '
            Dim uncheckedItem As UltraExplorerBarItem = Nothing

            ' Exclusivity applies only when checking. Unchecking never checks another item, so
            ' zero checked items is a valid state.
            If newValue Then
                ' Any resolved style other than ExclusiveWithinControl is treated as exclusive
                ' within the item's own group.
                If Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinControl Then

                    ' Iterate over all the items in the explorer bar and uncheck all the items.
                    '
                    For Each g As UltraExplorerBarGroup In item.ExplorerBar.Groups
                        For Each i As UltraExplorerBarItem In g.Items
                            If i IsNot item AndAlso i.Checked Then
                                ' Only the last item unchecked here is remembered, and only that
                                ' item gets an ItemCheckStateChanged event below. None of the
                                ' unchecked items gets an ItemCheckStateChanging event.
                                uncheckedItem = i
                                i.InternalSetChecked(False)
                            End If
                        Next i
                    Next g
                Else    ' ExclusiveWithinGroup
                    ' In this case iterate over all the items in the parent group and 
                    ' uncheck all the other buttons.
                    '
                    For Each i As UltraExplorerBarItem In item.Group.Items
                        If i IsNot item AndAlso i.Checked Then
                            uncheckedItem = i
                            i.InternalSetChecked(False)
                        End If
                    Next i
                End If
            End If

            ' ItemCheckStateChanged fires for the target item first, then for the item that lost
            ' its check.
            Dim args As New ItemEventArgs(item)
            Me.FireEvent(UltraExplorerBarEventIds.ItemCheckStateChanged, args)
            item.NotifyPropChange(PropertyIds.Checked)

            If Not uncheckedItem Is Nothing Then
                args = New ItemEventArgs(uncheckedItem)
                Me.FireEvent(UltraExplorerBarEventIds.ItemCheckStateChanged, args)
                uncheckedItem.NotifyPropChange(PropertyIds.Checked)
            End If
        End Sub

        ' 1/14/03 - Export Optimization
        ' Moved this method from UltraExplorerBarGroup class.
        '
        Friend Function GetItemToUncheck(ByVal group As UltraExplorerBarGroup) As UltraExplorerBarItem
            ' Returns the first checked item in group and item order, or Nothing. With
            ' ExclusiveWithinControl the group argument is not used, and every group is searched.
            If Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinControl Then

                ' Look over all the items in the explorer bar for a checked item.
                '
                For Each g As UltraExplorerBarGroup In Me.Groups
                    For Each i As UltraExplorerBarItem In g.Items
                        If i.Checked Then
                            Return i
                        End If
                    Next i
                Next g
            Else    ' ExclusiveWithinGroup
                ' In this case look over all the items in the parent group.
                '
                For Each i As UltraExplorerBarItem In group.Items
                    If i.Checked Then
                        Return i
                    End If
                Next i
            End If

            Return Nothing
        End Function

        ' 1/14/03 - Export Optimization
        ' Moved this method from UltraExplorerBarGroup class.
        '
        Friend Sub UncheckAllItems()
            For Each g As UltraExplorerBarGroup In Me.Groups
                For Each i As UltraExplorerBarItem In g.Items
                    If i.Checked Then
                        ' allowCancel is False, so handlers cannot cancel this. newValue is False,
                        ' so no exclusivity scan runs.
                        Me.CheckItem(i, False, False)
                    End If
                Next i
            Next g
        End Sub

        ' 6/16/09 - TFS18555
        ' Created this method to quickly reset the item scroll position for all groups.
        Friend Sub ResetAllGroupItemScrollPositions()
            For Each group As UltraExplorerBarGroup In Me.Groups
                ' This resets item scrolling in every group, whether visible or not.
                group.ItemScrollPosition = 0
            Next group
        End Sub

        ' 2/23/12 - TFS102844
        ' Added a shortcut method to reset the GroupSettings.ImagePaddingSmall for all groups
        Friend Sub ResetAllGroupImagePaddingSmall()
            For Each group As UltraExplorerBarGroup In Me.Groups
                group.ResetImagePaddingSmall()
            Next group
        End Sub

#End Region

#End Region

    End Class

#End Region

End Namespace
