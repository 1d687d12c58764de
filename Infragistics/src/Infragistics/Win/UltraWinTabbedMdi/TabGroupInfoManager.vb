#Region "Using directives"

Imports System.Drawing
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinTabbedMdi

''' <summary>
''' Keeps one TabGroupInfo per tab group, keyed by the group, and recalculates lazily: dirtying only
''' sets flags, and a group's rectangles are recomputed when a getter next reads them. Stored
''' rectangles are relative to the MDI client.
''' </summary>
Friend Class TabGroupInfoManager
#Region "Constants"

    ' <summary>
    ' The padding for the TabGroupControl.
    ' </summary>
    Friend Const DefaultTabGroupPadding As Integer = 2

    ' TabGroupControl Border Style
    Friend Const TabGroupControlBorderStyle As UIElementBorderStyle = UIElementBorderStyle.RaisedSoft


#End Region 'Constants

#Region "Member Variables"

    Private cachedMdiClientLocation As Point = System.Drawing.Point.Empty
    Private mdiClientLocationDirty As Boolean = True
    Private tabGroupCollectionDirty As Boolean = True
    Private tabGroupInfoTable As HybridDictionary = Nothing

    Private manager As UltraTabbedMdiManager = Nothing

#End Region 'Member Variables

#Region "Constructor"

    Friend Sub New(ByVal manager As UltraTabbedMdiManager)
        Me.manager = manager
    End Sub

#End Region 'Constructor

#Region "Private Properties"

    Private ReadOnly Property TabGroupInfos() As HybridDictionary
        Get
            If Me.tabGroupInfoTable Is Nothing Then
                ' HybridDictionary keeps a small list and switches to a hash table as it grows; 3
                ' is the initial size.
                Me.tabGroupInfoTable = New HybridDictionary(3)
            End If
            Return Me.tabGroupInfoTable
        End Get
    End Property ' TabGroupInfos

    Private ReadOnly Property MdiClientLocation() As Point
        Get
            If Me.mdiClientLocationDirty Then
                Me.cachedMdiClientLocation = Me.manager.MdiClientLocation
            End If
            Return Me.cachedMdiClientLocation
        End Get
    End Property ' MdiClientLocation

#End Region 'Private Properties

#Region "Private Methods"

    Private Sub VerifyMetrics()
        ' The flag is cleared before resyncing. The Else branch assumes every nested group already
        ' has an info in the table.
        If Me.tabGroupCollectionDirty Then
            Me.tabGroupCollectionDirty = False
            Me.ResyncTabGroupCollection()
            Me.RecalculateTabGroupInfos()
        Else
            For Each tabGroup As MdiTabGroup In Me.manager.TabGroups.GetNestedTabGroups(False)
                Debug.Assert(Not tabGroup Is Nothing) ' should never be nothing

                Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
                Debug.Assert(Not groupInfo Is Nothing)

                If groupInfo.Dirty Then
                    Me.RecalculateTabGroupInfo(tabGroup)
                End If
            Next tabGroup
        End If
    End Sub ' VerifyMetrics

    Private Sub VerifyTabGroupMetrics(ByVal tabGroup As MdiTabGroup)
        ' OrElse keeps a missing table from being created just for this test.
        ' ResyncTabGroupCollection rebuilds only when IsResyncNeeded finds a mismatch.
        If Me.tabGroupInfoTable Is Nothing OrElse _
            Not Me.TabGroupInfos.Contains(tabGroup) Then
            Me.ResyncTabGroupCollection()
        End If

        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Debug.Assert(Not groupInfo Is Nothing)

        If groupInfo.Dirty Then
            Me.RecalculateTabGroupInfo(tabGroup)
        End If
    End Sub ' VerifyTabGroupMetrics

    Private Function ResyncTabGroupCollection() As Boolean
        ' Returns False and leaves the table untouched when every group already has an info, so
        ' existing dirty flags and rectangles are kept.
        If Not Me.IsResyncNeeded Then
            Return False
        End If

        Dim oldInfos() As TabGroupInfo = Nothing

        If Not Me.tabGroupInfoTable Is Nothing AndAlso _
            0 < Me.tabGroupInfoTable.Count Then
            ReDim oldInfos(Me.TabGroupInfos.Count - 1)
            Me.TabGroupInfos.Values.CopyTo(oldInfos, 0)
            Me.TabGroupInfos.Clear()
        End If

        Dim index As Integer = 0
        For Each tabGroup As MdiTabGroup In Me.manager.TabGroups.GetNestedTabGroups(False)
            Debug.Assert(Not tabGroup Is Nothing)
            Dim groupInfo As TabGroupInfo = Nothing

            ' Old infos are reused by position, not matched to their former group, so each reused
            ' one must be marked dirty here. Until RecalculateTabGroupInfo runs, its rectangles
            ' may belong to another group. With 3 old infos and 4 groups, the first 3 are reused
            ' and the fourth is new (a new one starts dirty); surplus old infos are dropped.
            If Not oldInfos Is Nothing AndAlso _
                index < oldInfos.Length Then
                ' reuse the old info object and mark it as dirty
                groupInfo = oldInfos(index)
                groupInfo.Dirty = True

                index += 1
            Else
                groupInfo = New TabGroupInfo
            End If

            ' HybridDictionary.Add throws on a duplicate key, so GetNestedTabGroups(False) must
            ' yield each group once.
            Me.TabGroupInfos.Add(tabGroup, groupInfo)
        Next tabGroup

        Return True
    End Function ' ResyncTabGroupCollection

    Private Function IsResyncNeeded() As Boolean
        Dim tabGroupInfoCount As Integer = If(Me.tabGroupInfoTable Is Nothing, 0, Me.tabGroupInfoTable.Count)
        Dim tabGroupCount As Integer = If(Me.manager.HasTabGroups, Me.manager.TabGroups.Count, 0)

        ' A count mismatch means a resync. Equal counts still need the key check below, since a
        ' group may have been replaced by another.
        If tabGroupCount <> tabGroupInfoCount Then
            Return True
        End If

        For Each tabGroup As MdiTabGroup In Me.manager.TabGroups.GetNestedTabGroups(False)
            Debug.Assert(Not tabGroup Is Nothing)
            If Not Me.TabGroupInfos.Contains(tabGroup) Then
                Return True
            End If
        Next tabGroup

        Return False
    End Function ' IsResyncNeeded

    Private Sub RecalculateTabGroupInfos()
        For Each tabGroup As MdiTabGroup In Me.manager.TabGroups.GetNestedTabGroups(False)
            Debug.Assert(Not tabGroup Is Nothing) ' should never be nothing

            Me.RecalculateTabGroupInfo(tabGroup)
        Next tabGroup
    End Sub ' RecalculateTabGroupInfos

    ''' <summary>
    ''' Lays out one group: its full area first, then the splitter and tab strip cut from a copy of
    ''' it, leaving the form rectangle. Clears Dirty when done.
    ''' </summary>
    Private Sub RecalculateTabGroupInfo(ByVal tabGroup As MdiTabGroup)
        Debug.Assert(Not tabGroup Is Nothing)
        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Debug.Assert(Not groupInfo Is Nothing)

        Dim isVerticalTabGroup As Boolean = Me.IsInVerticalGroup(tabGroup)
        Dim commonExtent As Integer = Me.manager.CalculateCommonExtent(tabGroup.Parent)
        Dim tabsOrientation As TabOrientation = tabGroup.SettingsResolved.TabOrientation
        Dim isVerticalOrientation As Boolean = IsVerticalTabOrientation(tabsOrientation)
        ' A group that holds child groups gets a row height of 0, so its strip takes no space. For
        ' left/right tabs the strip's thickness is the tab area width; otherwise it is the height.
        Dim tabRowHeight As Integer = If(tabGroup.HasTabGroups = False, If(isVerticalOrientation, tabGroup.TabManager.TabAreaSize.Width, tabGroup.TabManager.TabAreaSize.Height), 0)
        Dim tabGroupExtent As Integer = tabGroup.Extent

        ' Get its relative origin
        Dim relativeOrigin As Point = Me.GetRelativeTabGroupOrigin(tabGroup)

        ' Unconstrained rectangle
        Dim extentSize As Size = If(isVerticalTabGroup, New Size(tabGroupExtent, commonExtent), New Size(commonExtent, tabGroupExtent))
        ' Full area at the relative origin, before anything is cut. A vertical group with extent
        ' 200 and common extent 600 gets Size(200, 600). This is stored as TabGroupArea, while
        ' remainingTabGroupArea is cut down from a copy.
        Dim tabGroupArea As New Rectangle(relativeOrigin, extentSize)

        ' We need a splitter if the control needs to be resizable, there is more than one
        ' tabGroup in the parent collection, and
        ' the maximized tab group property is empty.
        Dim splitterNeeded As Boolean = Me.NeedsSplitter(tabGroup)
        Dim splitterWidth As Integer = If(splitterNeeded, manager.SplitterWidth, 0)

        ' initialize out parameters for use in the Calc methods
        Dim formRect As Rectangle
        Dim splitterRect As Rectangle = Rectangle.Empty
        Dim tabGroupControlRect As Rectangle

        ' set a temp rect that will be used to define the area for
        ' the splitter and the tab group.
        Dim remainingTabGroupArea As Rectangle = tabGroupArea
        ' CalcSplitterRect always takes the splitter from the right (vertical group) or bottom
        ' (horizontal group) of whatever area is left, so this order decides what the splitter
        ' spans. For a vertical group with BottomLeft tabs and no nesting, the strip is cut first
        ' across the full width, and the splitter is then cut only from the area above it.
        Dim splitterFirst As Boolean = AllocateSplitterRectBeforeTabGroup(tabsOrientation, isVerticalTabGroup, Me.manager)

        ' Depending on the orientation, the splitter rect is calculated either
        ' before or after the tab group control rect.
        Dim tabGroupControlSize As Size
        Dim tabGroupMinimumSize As Size
        If isVerticalTabGroup Then
            If splitterNeeded Then
                If splitterFirst Then
                    splitterRect = Me.CalcSplitterRect(splitterWidth, remainingTabGroupArea, _
                        isVerticalTabGroup)
                End If
            End If

            tabGroupControlSize = Me.CalcTabGroupControlSize(tabRowHeight, _
                remainingTabGroupArea.Width, remainingTabGroupArea.Height, _
                tabsOrientation, isVerticalTabGroup)

            tabGroupControlRect = Me.CalcTabGroupControlRectangle(tabsOrientation, _
                tabGroupControlSize, remainingTabGroupArea)
            If splitterNeeded AndAlso splitterFirst = False Then
                splitterRect = Me.CalcSplitterRect(splitterWidth, remainingTabGroupArea, _
                    isVerticalTabGroup)
            End If
        Else
            If splitterNeeded Then
                If splitterFirst Then
                    splitterRect = Me.CalcSplitterRect(splitterWidth, remainingTabGroupArea, _
                        isVerticalTabGroup)
                End If
            End If

            tabGroupMinimumSize = Me.CalcTabGroupControlSize(tabRowHeight, _
                remainingTabGroupArea.Height, remainingTabGroupArea.Width, _
                tabsOrientation, isVerticalTabGroup)

            ' Border widths come off the size. CalcTabGroupControlRectangle uses only the
            ' thickness across the strip, and the length comes from the remaining area.
            tabGroupMinimumSize = Me.RemoveTabGroupBorder(tabGroup, tabGroupMinimumSize)

            tabGroupControlRect = Me.CalcTabGroupControlRectangle(tabsOrientation, _
                tabGroupMinimumSize, remainingTabGroupArea)
            If splitterNeeded AndAlso splitterFirst = False Then
                splitterRect = Me.CalcSplitterRect(splitterWidth, remainingTabGroupArea, _
                    isVerticalTabGroup)
            End If
        End If

        ' Whatever is left after the splitter and strip are cut is the form rectangle, still
        ' relative to the MDI client.
        formRect = remainingTabGroupArea

        ' Set the tabGroupInfo fields for positioning the tabGroups and their TabGroupControls
        groupInfo.FormRectangle = formRect
        groupInfo.SplitterRectangle = splitterRect
        groupInfo.TabGroupControlRectangle = tabGroupControlRect

        groupInfo.TabGroupArea = tabGroupArea

        ' Once a tabGroupInfo is recalculated, don't need to recalculate until it is dirtied again.
        groupInfo.Dirty = False
    End Sub ' RecalculateTabGroupInfo

    ''' <summary>
    ''' With nested groups allowed or present, the splitter always comes first. Otherwise it comes
    ''' first when the strip and the splitter run parallel: top/bottom tabs in a horizontal group,
    ''' or left/right tabs in a vertical group.
    ''' </summary>
    Private Shared Function AllocateSplitterRectBeforeTabGroup(ByVal tabsOrientation As TabOrientation, ByVal isVerticalGroup As Boolean, ByVal manager As UltraTabbedMdiManager) As Boolean
        If manager.AllowNestedTabGroupsResolved OrElse manager.HasNestedTabGroups Then
            Return True
        End If
        Select Case tabsOrientation
            Case TabOrientation.TopLeft, TabOrientation.TopRight, _
                 TabOrientation.BottomLeft, TabOrientation.BottomRight
                Return Not isVerticalGroup
            Case TabOrientation.LeftTop, TabOrientation.LeftBottom, _
                 TabOrientation.RightTop, TabOrientation.RightBottom
                Return isVerticalGroup
        End Select
        ' We should never get here.
        Debug.Assert(False, "Invalid TabOrientation enum value in AllocateSplitterRectBeforeTabGroup")
        Return Not isVerticalGroup
    End Function ' AllocateSplitterRectBeforeTabGroup

    Private Function GetRelativeTabGroupOrigin(ByVal tabGroup As MdiTabGroup) As Point
        ' Get relative origin of tabGroup.
        Dim relativeOrigin As Point = Point.Empty
        Dim curGroup As MdiTabGroup = tabGroup
        ' Walks from the group up to the root, adding at each level the extents of the siblings
        ' before the current group. For the third of three vertical siblings, with the first two
        ' at extents 200 and 150, X grows by 350 at that level. Extents include each sibling's
        ' splitter, since the splitter is cut from the group's own area. The body runs before the
        ' test, so tabGroup must not be Nothing.
        Do

            Dim isVerticalTabGroup As Boolean = Me.IsInVerticalGroup(curGroup)
            ' Relies on curGroup being found in its ParentCollection; otherwise the extents of all
            ' its siblings are added.
            For Each siblingGroup As MdiTabGroup In curGroup.ParentCollection
                If siblingGroup Is curGroup Then
                    Exit For
                End If

                If isVerticalTabGroup Then
                    relativeOrigin.X += siblingGroup.Extent
                Else
                    relativeOrigin.Y += siblingGroup.Extent
                End If
            Next siblingGroup

            curGroup = curGroup.Parent
        Loop While Not curGroup Is Nothing

        Return relativeOrigin
    End Function ' GetRelativeTabGroupOrigin

    Private Function GetActualTabGroupOrigin(ByVal relativeOrigin As Point) As Point
        Dim result As Point = Me.MdiClientLocation
        result.Offset(relativeOrigin.X, relativeOrigin.Y)
        Return result
    End Function

    ' <summary>
    ' Returns the size of the TabGroupControl.
    ' </summary>
    Private Function CalcTabGroupControlSize(ByVal tabRowHeight As Integer, ByVal tabGroupExtent As Integer, ByVal commonExtent As Integer, ByVal tabsOrientation As TabOrientation, ByVal isVerticalTabGroup As Boolean) As Size
        ' The strip is tabRowHeight thick and takes its length from one of the two extents.
        ' Parameter names match the vertical-group call; the horizontal branch passes height and
        ' width in swapped places. Either way the length is the remaining area's width for
        ' top/bottom tabs and its height for left/right tabs.
        Select Case tabsOrientation
            Case TabOrientation.TopLeft, TabOrientation.TopRight, _
                TabOrientation.BottomLeft, TabOrientation.BottomRight
                Return If(isVerticalTabGroup, New Size(tabGroupExtent, tabRowHeight), New Size(commonExtent, tabRowHeight))
            Case TabOrientation.LeftTop, TabOrientation.LeftBottom, _
                TabOrientation.RightTop, TabOrientation.RightBottom
                Return If(isVerticalTabGroup, New Size(tabRowHeight, commonExtent), New Size(tabRowHeight, tabGroupExtent))
            Case Else
                ' We should never get here.
                Debug.Assert(False, "Invalid TabOrientation enum value in CalcTabGroupControlSize")
                Return If(isVerticalTabGroup, New Size(tabGroupExtent, tabRowHeight), New Size(commonExtent, tabRowHeight))
        End Select
    End Function ' CalcTabGroupControlSize

    ' <summary>
    ' Returns the rectangle of the tabGroupControl. Note: this updates
    ' the tabGroupArea by removing that portion of tabGroupControl from it.
    ' </summary>
    Private Function CalcTabGroupControlRectangle(ByVal tabsOrientation As TabOrientation, ByVal tabGroupControlSize As Size, ByRef tabGroupArea As Rectangle) As Rectangle
        ' The strip spans the full width or height of the area along the edge the orientation
        ' names, and the area shrinks by the strip's thickness. For area (0,0,300,400), TopLeft
        ' tabs and height 25, the strip is (0,0,300,25) and (0,25,300,375) is left. Unknown values
        ' fall back to the bottom layout.
        Dim previousTabGroupArea As Rectangle = tabGroupArea
        Select Case tabsOrientation
            Case TabOrientation.TopLeft, TabOrientation.TopRight
                tabGroupArea.Y += tabGroupControlSize.Height
                tabGroupArea.Height -= tabGroupControlSize.Height
                Return New Rectangle(previousTabGroupArea.Left, previousTabGroupArea.Top, previousTabGroupArea.Width, tabGroupControlSize.Height)
            Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                tabGroupArea.Height -= tabGroupControlSize.Height
                Return New Rectangle(previousTabGroupArea.Left, previousTabGroupArea.Bottom - tabGroupControlSize.Height, previousTabGroupArea.Width, tabGroupControlSize.Height)

            Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                tabGroupArea.X += tabGroupControlSize.Width
                tabGroupArea.Width -= tabGroupControlSize.Width
                Return New Rectangle(previousTabGroupArea.Left, previousTabGroupArea.Top, tabGroupControlSize.Width, previousTabGroupArea.Height)
            Case TabOrientation.RightTop, TabOrientation.RightBottom
                tabGroupArea.Width -= tabGroupControlSize.Width
                Return New Rectangle(previousTabGroupArea.Right - tabGroupControlSize.Width, previousTabGroupArea.Top, tabGroupControlSize.Width, previousTabGroupArea.Height)

            Case Else
                Debug.Assert(False, "Invalid TabOrientation enum in CalcTabGroupControlRectangle")
                tabGroupArea.Height -= tabGroupControlSize.Height
                Return New Rectangle(previousTabGroupArea.Left, previousTabGroupArea.Bottom - tabGroupControlSize.Height, previousTabGroupArea.Width, tabGroupControlSize.Height)
        End Select
    End Function ' CalcTabGroupControlRectangle

    Private Function CalcSplitterRect(ByVal splitterWidth As Integer, ByRef tabGroupArea As Rectangle, ByVal isVerticalTabGroup As Boolean) As Rectangle
        ' A zero splitter width, or an area already zero thick along the stacking axis, yields
        ' Rectangle.Empty and leaves the area unchanged.
        If splitterWidth = 0 Then
            Return Rectangle.Empty
        End If

        Dim previousTabGroupArea As Rectangle = tabGroupArea

        ' Get the Rectangle for the Splitter, update tabGroupArea.
        If isVerticalTabGroup Then
            If tabGroupArea.Width = 0 Then
                Return Rectangle.Empty
            End If

            ' For area (0,0,300,400) and splitter width 4, the splitter is (296,0,4,400) and the
            ' area keeps width 296.
            tabGroupArea.Width -= splitterWidth
            Return New Rectangle(previousTabGroupArea.Right - splitterWidth, previousTabGroupArea.Top, splitterWidth, previousTabGroupArea.Height)
        Else
            If tabGroupArea.Height = 0 Then
                Return Rectangle.Empty
            End If

            tabGroupArea.Height -= splitterWidth
            Return New Rectangle(previousTabGroupArea.Left, previousTabGroupArea.Bottom - splitterWidth, previousTabGroupArea.Width, splitterWidth)
        End If
    End Function ' CalcSplitterRect

    Private Function IsInVerticalGroup(ByVal tabGroup As MdiTabGroup) As Boolean
        ' When there are no tabgroups, tabGroup is nothing but is still vertical if orientation is Vertical
        Dim groupOrientation As System.Windows.Forms.Orientation = If(tabGroup Is Nothing, manager.Orientation, tabGroup.ParentOrientation)

        ' Vertical means sibling extents run along X, so a group's extent is its width and the
        ' common extent its height.
        Return groupOrientation = System.Windows.Forms.Orientation.Vertical
    End Function

#End Region 'Private Methods

#Region "Methods"

#Region "Internal Methods"

    ' <summary>
    ' This method will force a recalculation of the cached mdi client location 
    ' when it is needed.
    ' </summary>
    Friend Sub DirtyMdiClientLocation()
        Me.mdiClientLocationDirty = True
    End Sub ' DirtyMdiClientLocation

    ' <summary>
    ' This method will force a recalculation of the tab group extent 
    ' when it is needed.
    ' </summary>
    Friend Sub DirtyTabGroupExtent()
        Me.DirtyAllTabGroups()
    End Sub ' DirtyTabGroupExtent

    ' <summary>
    ' This method will force a recalculation of the all tab groups
    ' when the next metrics are requested.
    ' </summary>
    Friend Sub DirtyAllTabGroups()
        Me.tabGroupCollectionDirty = True
        ' Reading TabGroupInfos creates the empty table if there is none, so after the first call
        ' DirtyTabGroup no longer returns early.
        For Each groupInfo As TabGroupInfo In Me.TabGroupInfos.Values
            groupInfo.Dirty = True
        Next groupInfo
    End Sub ' DirtyAllTabGroups

    ' <summary>
    ' This method will force a recalculation of the specified tab group
    ' when the next metrics are requested.
    ' RULE: We forcibly dirty all tab groups below the specified tab group
    '       in the hierarchy tree
    ' </summary>
    Friend Sub DirtyTabGroup(ByVal tabGroup As MdiTabGroup)
        ' We take our cue to lazily initialize the tabGroupInfos from DirtyAllTabGroups
        If Me.tabGroupInfoTable Is Nothing Then
            Return
        End If

        ' A tab group that is not in the collection could otherwise exist 
        ' if a tab group is moved within the same group of nested tab
        ' groups.
        '
        If Not Me.tabGroupInfoTable.Contains(tabGroup) Then
            ' A group missing from the table means the table no longer matches the groups. No
            ' entry is added here; every info and the collection flag are dirtied, and
            ' ResyncTabGroupCollection rebuilds the table.
            Me.DirtyAllTabGroups()
            Return
        End If

        ' Dirty just this tab group's info
        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Debug.Assert(Not groupInfo Is Nothing)
        groupInfo.Dirty = True

        ' RULE: We forcibly dirty all tab groups below the specified tab group
        '       in the hierarchy tree
        If tabGroup.HasTabGroups Then
            ' A child's origin is summed through its parents' positions, so a child is dirtied
            ' along with its parent.
            For Each childTabGroup As MdiTabGroup In tabGroup.TabGroups
                Me.DirtyTabGroup(childTabGroup)
            Next childTabGroup
        End If
    End Sub ' DirtyTabGroup

    ' <summary>
    ' This method will return the max available size of a tab group control.
    '	This is the MdiClient Height or Width mius the splitter width.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function CalcMaxAvailableTabGroupSize(ByVal tabGroup As MdiTabGroup) As Size
        Return Me.CalcMaxAvailableTabGroupSize(tabGroup, Me.manager.CalculateCommonExtent(tabGroup.Parent))
    End Function ' CalcMaxAvailableTabGroupSize

    ' <summary>
    ' This method will return the max available size of a tab group control.
    '	This is the MdiClient Height or Width mius the splitter width.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <param name="commonExtent"></param>
    ' <returns></returns>
    Friend Function CalcMaxAvailableTabGroupSize(ByVal tabGroup As MdiTabGroup, ByVal commonExtent As Integer) As Size
        Dim tabGroupExtent As Integer = tabGroup.Extent
        Dim tabsOrientation As TabOrientation = tabGroup.SettingsResolved.TabOrientation

        ' Unconstrained rectangle
        Dim isVerticalTabGroup As Boolean = Me.IsInVerticalGroup(tabGroup)
        Dim tabGroupMaxSize As Size = If(isVerticalTabGroup, New Size(tabGroupExtent, commonExtent), New Size(commonExtent, tabGroupExtent))

        ' The splitter is taken off only when it is allocated before the tab group. For a vertical
        ' group with extent 200, common extent 600 and splitter width 4, this gives Size(196, 600)
        ' before borders. Math.Max keeps the reduced side at 0 or more.
        If Me.NeedsSplitter(tabGroup) AndAlso _
            TabGroupInfoManager.AllocateSplitterRectBeforeTabGroup(tabsOrientation, isVerticalTabGroup, Me.manager) Then
            Dim splitterWidth As Integer = manager.SplitterWidth
            If isVerticalTabGroup Then
                tabGroupMaxSize.Width = Math.Max(0, tabGroupMaxSize.Width - splitterWidth)
            Else
                tabGroupMaxSize.Height = Math.Max(0, tabGroupMaxSize.Height - splitterWidth)
            End If
        End If

        tabGroupMaxSize = Me.RemoveTabGroupBorder(tabGroup, tabGroupMaxSize)

        Return tabGroupMaxSize
    End Function ' CalcMaxAvailableTabGroupSize

    ' Removes the custom border from the given 
    ' tab group size.
    '
    Private Function RemoveTabGroupBorder(ByVal tabGroup As MdiTabGroup, ByVal tabGroupSize As Size) As Size
        Dim side As Border3DSide = Me.GetTabGroupBorderSide(tabGroup)

        Dim widths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths( _
            TabGroupInfoManager.TabGroupControlBorderStyle, side)

        tabGroupSize.Width -= widths.Left + widths.Right
        tabGroupSize.Height -= widths.Top + widths.Bottom

        Return tabGroupSize
    End Function

    ' <summary>
    ' A splitter is needed when the maximized tab group is not assigned
    ' 	and there is more than one tabgroup in the parent collection.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function NeedsSplitter(ByVal tabGroup As MdiTabGroup) As Boolean
        ' A splitter isn't needed if the SplitterWidth is 0
        If Me.manager.SplitterWidth = 0 Then
            Return False
        End If

        ' A splitter isn't needed if there are no tab groups
        If Not Me.manager.HasTabGroups Then
            Return False
        End If


        If manager.MaximizedTabGroup IsNot Nothing AndAlso _
            manager.MaximizedTabGroupDisplayStyle = MaximizedMdiTabGroupDisplayStyle.ShowMaximizedGroupOnly Then
            Return False
        End If

        ' Every group except the last in its parent collection gets a splitter; a lone group is
        ' also the last. This reads as (Item Is tabGroup) = False, and the parent collection must
        ' be set and non-empty.
        Return tabGroup.ParentCollection.Item(tabGroup.ParentCollection.Count - 1) Is tabGroup = False
    End Function ' NeedsSplitter

    ' <summary>
    ' Returns a Rectangle defining the location and size
    ' of the TabGroup control in client coords.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function GetTabGroupControlRectangle(ByVal tabGroup As MdiTabGroup) As Rectangle
        Me.VerifyTabGroupMetrics(tabGroup)

        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Dim rect As Rectangle = groupInfo.TabGroupControlRectangle
        rect.Offset(Me.MdiClientLocation)
        Return rect
    End Function ' GetTabGroupControlRectangle

    ' <summary>
    ' Returns a Rectangle defining the location and size
    ' of the Splittercontrol in client coords.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function GetSplitterControlRectangle(ByVal tabGroup As MdiTabGroup) As Rectangle
        Me.VerifyTabGroupMetrics(tabGroup)

        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Dim rect As Rectangle = groupInfo.SplitterRectangle
        rect.Offset(Me.MdiClientLocation)

        Return rect
    End Function ' GetSplitterControlRectangle

    ' <summary>
    ' Returns the relative client location of the Mdi form.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function GetFormPosition(ByVal tabGroup As MdiTabGroup) As Rectangle
        ' Unlike the other getters, this returns the rectangle relative to the MDI client, without
        ' adding MdiClientLocation.
        Me.VerifyTabGroupMetrics(tabGroup)
        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Return groupInfo.FormRectangle
    End Function ' GetFormPosition

    Friend Shared Function IsVerticalTabOrientation(ByVal tabsOrientation As TabOrientation) As Boolean
        Select Case tabsOrientation
            Case TabOrientation.LeftTop, _
                TabOrientation.LeftBottom, _
                TabOrientation.RightTop, _
                TabOrientation.RightBottom

                Return True
        End Select

        Return False
    End Function

    ' <summary>
    ' Returns a Rectangle defining the location and size
    ' of the FormContainer area in client coords.
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function GetTabGroupArea(ByVal tabGroup As MdiTabGroup) As Rectangle
        Me.VerifyTabGroupMetrics(tabGroup)
        Dim groupInfo As TabGroupInfo = TryCast(Me.TabGroupInfos(tabGroup), TabGroupInfo)
        Dim rect As Rectangle = groupInfo.TabGroupArea
        rect.Offset(Me.MdiClientLocation)
        Return rect
    End Function ' GetTabGroupArea

    ' <summary>
    ' The rectangle of the tab group control is all client area - the splitter.
    ' 	So unless the splitter is allocated before the tab group area, there will be a 1px
    ' 	wide border on the left edge of the group
    ' </summary>
    ' <param name="tabGroup"></param>
    ' <returns></returns>
    Friend Function GetTabGroupBorderSide(ByVal tabGroup As MdiTabGroup) As Border3DSide
        ' No border if tabGroup is not set
        If tabGroup Is Nothing Then
            Return CType(0, Border3DSide)
        End If

        Dim tabsOrientation As TabOrientation = tabGroup.SettingsResolved.TabOrientation
        Dim isVerticalGroup As Boolean = Me.IsInVerticalGroup(tabGroup)
        Dim splitterNeeded As Boolean = Me.NeedsSplitter(tabGroup)
        ' When the splitter is cut before the strip, no border side is returned.
        If splitterNeeded AndAlso _
            TabGroupInfoManager.AllocateSplitterRectBeforeTabGroup(tabsOrientation, isVerticalGroup, Me.manager) Then
            Return CType(0, Border3DSide)
        End If

        ' Don't show a border if the active tab group is maximized
        If manager.IsActiveTabGroupMaximized Then
            Return CType(0, Border3DSide)
        End If

        ' If this is the last group in the parent collection, there is no border
        Dim parentCollection As MdiTabGroupsCollection = tabGroup.ParentCollection
        If parentCollection Is Nothing OrElse parentCollection.Count = 0 OrElse parentCollection.Item(parentCollection.Count - 1) Is tabGroup Then
            Return CType(0, Border3DSide)
        End If

        Dim isVerticalOrientation As Boolean = Utilities.IsVerticalTabOrientation(tabsOrientation)
        ' Right for a vertical group with top/bottom tabs, Bottom for a horizontal group with
        ' left/right tabs. Without nesting, these are the cases where the splitter is cut after
        ' the strip; the other two combinations get no border.
        If isVerticalGroup AndAlso isVerticalOrientation = False Then
            Return Border3DSide.Right
        ElseIf isVerticalOrientation AndAlso isVerticalGroup = False Then
            Return Border3DSide.Bottom
        End If

        Return CType(0, Border3DSide)
    End Function

    ' The drop rect should only include the active client rect - not any
    ' screen area.
    Friend Function GetTabGroupDropRect(ByVal tabGroup As MdiTabGroup) As Rectangle
        ' GetFormPosition is relative, so it is offset here to match GetSplitterControlRectangle,
        ' which already adds the location.
        Dim r As Rectangle = Me.GetFormPosition(tabGroup)

        r.Offset(Me.MdiClientLocation)

        If Not Me.NeedsSplitter(tabGroup) Then
            Return r
        End If

        ' Without a splitter, the drop area is the form rectangle alone. With an empty form
        ' rectangle it is the splitter alone, and the union is used only when the splitter is cut
        ' after the strip.
        If r.IsEmpty Then
            Return Me.GetSplitterControlRectangle(tabGroup)
        End If

        ' when allocating the splitter rect before the tab group area we
        ' can't include the tabgroup's areas since the form will overlap 
        ' part of the splitter rect
        '
        If TabGroupInfoManager.AllocateSplitterRectBeforeTabGroup(tabGroup.SettingsResolved.TabOrientation, Me.IsInVerticalGroup(tabGroup), manager) Then
            Return r
        End If

        Return Rectangle.Union(r, Me.GetSplitterControlRectangle(tabGroup))
    End Function

    ' We could just use the form position but we want to be sure to represent
    ' the maximize form in order to avoid a flash when maximizing/restoring a form.
    '
    Friend Function GetTabGroupFormRect(ByVal tabGroup As MdiTabGroup) As Rectangle

        Dim r As Rectangle = Me.GetFormPosition(tabGroup)

        r.Offset(Me.MdiClientLocation)

        Return r
    End Function

    ''' <summary>
    ''' Drops infos for groups that are gone, but only when IsResyncNeeded reports a mismatch.
    ''' </summary>
    Friend Sub RemoveUnusedTabGroups()
        Me.ResyncTabGroupCollection()
    End Sub

#End Region 'Internal Methods

#End Region 'Methods

End Class ' TabGroupInfoManager

''' <summary>
''' Cached rectangles for one group, all relative to the MDI client location. A new instance starts
''' dirty with empty rectangles, so the getters recalculate it before first use.
''' </summary>
Friend Class TabGroupInfo
#Region "Member Variables"

    Private dirtyValue As Boolean = True
    Private tabGroupAreaValue As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty
    Private tabGroupControlRect As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty
    Private splitterRect As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty
    Private formRect As System.Drawing.Rectangle = System.Drawing.Rectangle.Empty

    Friend Sub New()
    End Sub ' TabGroupInfo

#End Region 'Member Variables

#Region "Properties"

#Region "Internal Properties"

    ' <summary>
    ' This is the area occupied by the tab group and the splitter
    ' (not the area containing the form)
    ' </summary>
    Friend Property TabGroupArea() As System.Drawing.Rectangle
        Get
            Return Me.tabGroupAreaValue
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            Me.tabGroupAreaValue = Value
        End Set
    End Property ' TabGroupArea

    ' <summary>
    ' This is the Rectangle for the TabGroupControl.
    ' </summary>
    Friend Property TabGroupControlRectangle() As System.Drawing.Rectangle
        Get
            Return Me.tabGroupControlRect
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            Me.tabGroupControlRect = Value
        End Set
    End Property ' TabGroupControlRectangle

    ' <summary>
    ' This is the Rectangle for the splitter.
    ' </summary>
    Friend Property SplitterRectangle() As System.Drawing.Rectangle
        Get
            Return Me.splitterRect
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            Me.splitterRect = Value
        End Set
    End Property ' SplitterRectangle

    ' <summary>
    ' This is the Rectangle for the form.
    ' </summary>
    Friend Property FormRectangle() As System.Drawing.Rectangle
        Get
            Return Me.formRect
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            Me.formRect = Value
        End Set
    End Property ' FormRectangle


    Friend Property Dirty() As Boolean
        Get
            Return Me.dirtyValue
        End Get
        Set(ByVal Value As Boolean)
            Me.dirtyValue = Value
        End Set
    End Property
#End Region 'Internal Properties

#End Region 'Properties

End Class 'TabGroupInfo

End Namespace
