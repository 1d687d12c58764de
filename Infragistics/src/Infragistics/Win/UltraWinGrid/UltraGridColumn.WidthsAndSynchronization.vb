#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Shared

#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn
        Inherits KeyedSubObjectBase

#Region "Public Properties"

#Region "VertScrollBar"

        ''' <summary>
        ''' Resets the VertScrollBar value to its default.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetVertScrollBar()
            Me.VertScrollBar = False
        End Sub

#End Region ' VertScrollBar

#Region "MinWidth"

        ''' <summary>
        ''' Gets or sets the minimum width to which the column can be resized.
        ''' </summary>
        ''' <seealso cref="MaxWidth"></seealso>
        <LocalizedDescription("LD_AppearanceCache_P_MinWidth")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property MinWidth() As Integer
            Get
                Return Me.GetMinWidth()
            End Get
            Set(ByVal Value As Integer)
                If Me._minWidth <> Value Then
                    ' A MaxWidth of 0 means unlimited, so the minimum is validated only against a
                    ' nonzero maximum.
                    If Value > Me.MaxWidth AndAlso Me.MaxWidth <> 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_86"))
                    End If

                    If Me.Width < Value Then
                        ' The new minimum is stored before Width is assigned, so anything reading
                        ' MinWidth during that assignment already sees it.
                        Me._minWidth = Value

                        ' A positive _width is grown to the new minimum. Otherwise the group, if
                        ' any, redistributes its column widths.
                        If Me._width > 0 AndAlso Me._width < Me._minWidth Then
                            Me.Width = Me._minWidth
                        ElseIf Not Me.Group Is Nothing Then
                            Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                        End If

                        If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                            ' The minimum feeds the synchronized-column width ranges, so those
                            ' lists are rebuilt.
                            Me.Band.Layout.SynchronizedColListsDirty = True
                            Me.Band.Layout.DirtyGridElement()
                        End If
                    End If

                    Me._minWidth = Value

                    Me.NotifyPropChange(PropertyIds.MinWidth, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if MinWidth is to be serialized.
        ''' </summary>
        ''' <remarks>
        ''' <para>This method is intended for internal use only.</para>
        ''' </remarks>
        Protected Function ShouldSerializeMinWidth() As Boolean
            ' 0 is the default and means no minimum, so it is not serialized.
            Return Me._minWidth <> 0
        End Function

        ''' <summary>
        ''' Resets the minWidth value to its default.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMinWidth()
            Me.MinWidth = 0
        End Sub

#End Region ' MinWidth

#Region "MaxWidth"

        ''' <summary>
        ''' Gets or sets the maximum width to which the column can be resized.
        ''' </summary>
        ''' <seealso cref="MinWidth"></seealso>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_AppearanceCache_P_MaxWidth")> _
        Public Property MaxWidth() As Integer
            Get
                Return Me._maxWidth
            End Get
            Set(ByVal Value As Integer)

                If Me._maxWidth <> Value Then
                    ' A value of 0 removes the limit and is always accepted; otherwise it must not
                    ' be below the minimum.
                    If Value <> 0 AndAlso Value < Me.MinWidth Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_87"))
                    End If

                    ' Only a positive new maximum below the current width forces a shrink.
                    If Me.Width > Value AndAlso Value > 0 Then
                        Me._maxWidth = Value

                        If Me._width > 0 AndAlso Me._width > Me._maxWidth Then
                            Me.Width = Me._maxWidth
                        ElseIf Not Me.Group Is Nothing Then
                            Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                        End If

                        If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                            Me.Band.Layout.SynchronizedColListsDirty = True
                            Me.Band.Layout.DirtyGridElement()
                        End If
                    End If

                    Me._maxWidth = Value

                    Me.NotifyPropChange(PropertyIds.MaxWidth, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if MaxWidth is to be serialized.
        ''' </summary>
        ''' <remarks>
        ''' <para>This method is intended for internal use only.</para>            
        ''' </remarks>
        Protected Function ShouldSerializeMaxWidth() As Boolean
            ' 0 is the default and means no maximum, so it is not serialized.
            Return Me._maxWidth <> 0
        End Function

        ''' <summary>
        ''' Resets the maxWidth value to its default.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxWidth()
            Me.MaxWidth = 0
        End Sub

#End Region ' End Region MaxWidth

#Region "CellMultiLine"

        ''' <summary>
        ''' Gets or sets a value indicating if the cell is multi line or not. 
        ''' </summary>
        <LocalizedDescription("LD_AppearanceCache_P_CellMultiLine")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property CellMultiLine() As DefaultableBoolean
            Get
                Return Me._cellMultiLine
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Rejects values cast to DefaultableBoolean that match no defined member.
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_88"))
                End If

                If Me._cellMultiLine <> Value Then
                    Me._cellMultiLine = Value
                    Me.NotifyPropChange(PropertyIds.CellMultiLine, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets whether the cell is multi line
        ''' after the Default value has been resolved
        ''' within the heirarchy. 
        ''' </summary>
        ''' <remarks>
        ''' <para class="note">
        ''' <b>Note:</b> This property is intended for internal use only.
        ''' </para>
        ''' </remarks>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public ReadOnly Property CellMultiLineResolved() As DefaultableBoolean
            Get
                ' Default defers to the band; _band must not be Nothing here.
                If Me._cellMultiLine = DefaultableBoolean.Default Then
                    Return Me._band.CellMultiLineResolved
                Else
                    Return Me._cellMultiLine
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns true if CellMultiLine is to be serialized
        ''' </summary>
        ''' <remarks>
        ''' <para>This method is intended for internal use only.</para>
        ''' </remarks>
        Protected Function ShouldSerializeCellMultiLine() As Boolean
            Return Me._cellMultiLine <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Resets the CellMultiLine value to its default.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCellMultiLine()
            Me.CellMultiLine = DefaultableBoolean.Default
        End Sub

#End Region ' CellMultiLine

#End Region ' Public Properties

#Region "Event Handlers"

        ''' <summary>
        ''' Notifies the level that a property on a sub object has been changed. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b> This method is intended for Internal Use only.
        ''' </p>
        ''' </remarks>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)

            ' The layout is initialized in the InitializeFrom() method.
            '
            If Me.Layout Is Nothing Then
                Return
            End If

            ' handle prop changes from the header
            '
            If propChange.Source Is Me.Header Then

                ' If the font data changed, then reset all cached font heights.
                ' 
                If Not propChange.FindPropId(AppearancePropIds.FontData) Is Nothing Then

                    ' Header font changes affect measured header heights band-wide, so the band's
                    ' cached heights are cleared too.
                    Me._band.ClearCachedHeaderFontHeights()
                    Me.ClearFontCache()

                ElseIf TypeOf propChange.PropId Is PropertyIds Then

                    Select Case DirectCast(propChange.PropId, PropertyIds)

                        Case PropertyIds.UseFixedHeaders
                            ' handled by the header class
                            Exit Select

                        Case PropertyIds.Caption
                            ' Clear the font cach since measurements of each ui element with computed
                            ' font height ie. max(headers, cellvalue, cellbutton, cell) will change,
                            ' ie...the widest...with the caption change
                            '
                            Me.ClearFontCache()

                            ' A caption change can alter column widths, so the synchronized lists
                            ' are rebuilt at once rather than on next use.
                            Me.Layout.SynchronizedColListsDirty = True
                            Me.Layout.ValidateSynchronizedColLists()

                            Exit Select

                        Case PropertyIds.Fixed, PropertyIds.ExclusiveColScrollRegion, _
                                PropertyIds.FixedHeaderIndicator

                            If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                                Me.Band.Layout.SynchronizedColListsDirty = True

                                ' This property change can occur during initialize. Just mark 
                                ' the col scroll regions collection to be dirty rather than 
                                ' dirtying it via calling DirtyMetrics method which takes long.
                                ' 
                                Me._band.Layout.GetColScrollRegions(False).DirtyMetrics()
                            End If
                            Exit Select

                    End Select

                End If

                Me.NotifyPropChange(PropertyIds.Header, propChange)
                Return

            End If

            ' handle prop changes from the value list
            '
            If propChange.Source Is Me.ValueList Then
                Me.NotifyPropChange(PropertyIds.ValueList, propChange)
                Return
            End If

            ' Handle prop change from the cell appearance.
            ' 
            If Me.HasCellAppearance AndAlso propChange.Source Is Me._cellAppearanceHolder.RootAppearance Then

                ' dirty the appearance cache version for all
                ' appearances that may be effected.
                '
                Me.Layout.BumpCellChildElementsCacheVersion()

                Me._band.ClearCachedHeaderFontHeights()
                Me.ClearFontCache()

                Me.NotifyPropChange(PropertyIds.CellAppearance, propChange)
                Return
            End If

            If Me.HasCellButtonAppearance AndAlso propChange.Source Is Me._cellButtonAppearanceHolder.RootAppearance Then

                Me.Layout.BumpCellChildElementsCacheVersion()
                Me.NotifyPropChange(PropertyIds.CellButtonAppearance, propChange)
                Return
            End If

            If Me.HasMaskLiteralsAppearance AndAlso propChange.Source Is Me._maskLiteralsAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance, propChange)
                Return
            End If

            If Me.HasRowLayoutColumnInfo AndAlso propChange.Source Is Me.RowLayoutColumnInfo Then
                ' We need to dirty the cached options info when the preferred size cache is
                ' dirtied. 
                '
                If Not Me.Band Is Nothing Then
                    ' Row-layout column info changes invalidate the band's cached row-layout
                    ' options.
                    Me.Band.DirtyRowLayoutCachedInfo()
                End If

                Me.NotifyPropChange(PropertyIds.RowLayoutColumnInfo, propChange)
                Return
            End If

            If Me.HasMergedCellAppearance AndAlso propChange.Source Is Me._mergedCellAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)

                Me.NotifyPropChange(PropertyIds.MergedCellAppearance, propChange)
                Return
            End If

            If Me.HasFormulaErrorAppearance AndAlso propChange.Source Is Me._formulaErrorAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)

                Me.NotifyPropChange(PropertyIds.FormulaErrorAppearance, propChange)
                Return
            End If

            If Me.HasFilterCellAppearance AndAlso propChange.Source Is Me._filterCellAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)

                Me.NotifyPropChange(PropertyIds.FilterCellAppearance, propChange)
                Return
            End If

            If Me.HasFilterOperatorAppearance AndAlso propChange.Source Is Me._filterOperatorAppearanceHolder.RootAppearance Then
                Me.Layout.DirtyDataAreaElement(False, True, True)

                Me.NotifyPropChange(PropertyIds.FilterOperatorAppearance, propChange)
            End If

        End Sub

#End Region ' Event Handlers

#Region "Internal Methods & Properties"

        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
            ' Headers merge the header appearance; everything else merges the cell appearance when
            ' present.
            If context.ObjectType Is GetType(HeaderBase) Then
                If Not Me.Header Is Nothing Then
                    Me._header.Appearance.MergeData(appData, context.UnresolvedProps)
                End If
            ElseIf Me.HasCellAppearance Then
                Me._cellAppearanceHolder.Appearance.MergeData(appData, context.UnresolvedProps)
            End If

            ' Stops once every property is resolved.
            If context.UnresolvedProps = 0 Then Return

            If context.ObjectType Is GetType(HeaderBase) Then
                Me.Band.ResolveAppearance(appData, context)
                ' Header colors still unresolved after the band fall back to system control
                ' colors.
                Me.Band.Layout.ResolveColors(appData, context, _
                    SystemColors.Control, SystemColors.WindowFrame, SystemColors.WindowText, False)
            ElseIf Not Me.Group Is Nothing Then
                Me.Group.ResolveAppearance(appData, context)
            ElseIf context.ObjectType Is GetType(UltraGridCell) AndAlso _
                context.UnresolvedProps <> 0 AndAlso context.IsCellOnly Then
                Me.Band.ResolveAppearance(appData, context)
            End If
        End Sub

        ''' <summary>
        ''' Returns the UltraGridLayout instance this object is associated with. This could return Nothing if this object is not parented to
        ''' a layout.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                If Not Me._band Is Nothing Then
                    Return Me._band.Layout
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Resolves the cell style in this order: an allocated cell's own style, the cell's editor,
        ''' the column's own style, a value list, the data type, and finally Edit.
        ''' </summary>
        Friend Function GetStyleResolved(ByVal row As UltraGridRow) As ColumnStyle

            ' if there is as valid object in the cell cache then return the resolved style
            ' from there. 
            '
            If Not row Is Nothing Then

                Dim cell As UltraGridCell = row.GetCellIfAllocated(Me)

                If Not cell Is Nothing Then

                    ' if the cells style is not default then return it
                    '
                    If Not cell.Style = ColumnStyle.Default Then
                        Return cell.Style
                    End If

                    ' With an editor on the cell, a drop-down is shown only when the cell has a
                    ' value list or the resolved editor supports one. A DropDownList or
                    ' DropDownValidate column style is kept in that case.
                    If Not cell.Editor Is Nothing OrElse Not cell.EditorControl Is Nothing Then
                        ' now determine whether the cell can drop down
                        '
                        Dim canDropDown As Boolean = cell.ValueList IsNot Nothing OrElse (Not cell.EditorResolved Is Nothing AndAlso cell.EditorResolved.SupportsDropDown)

                        Dim ecStyle As ColumnStyle = ColumnStyle.Edit

                        If canDropDown Then

                            If ColumnStyle.DropDownList = Me._style OrElse ColumnStyle.DropDownValidate = Me._style Then
                                ecStyle = Me._style
                            Else
                                ecStyle = ColumnStyle.DropDown
                            End If
                        End If

                        Return ecStyle
                    End If
                End If
            End If

            ' if the column's style property doesn't default then return it
            '
            If Me._style > 0 Then

                ' The column's explicit style applies only to data rows, or when no row is given.
                If row Is Nothing OrElse row.IsDataRow Then
                    Return Me._style
                End If
            End If

            ' try and get a valuelist to this column
            '
            Dim list As IValueList

            list = Me.GetValueList(row)

            ' if there is a list then return the style appropriately
            '
            If Not list Is Nothing Then

                Dim vl As ValueList = TryCast(list, ValueList)

                If Not vl Is Nothing Then
                    ' A picture-style value list can't be typed into, so it resolves to
                    ' DropDownList.
                    If vl.DisplayStyle = ValueListDisplayStyle.Picture Then
                        Return ColumnStyle.DropDownList
                    Else
                        Return ColumnStyle.DropDown
                    End If
                Else
                    Return ColumnStyle.DropDown
                End If
            End If

            ' Columns with an active formula skip the calendar and checkbox defaults and resolve
            ' to Edit.
            If Not Me.HasActiveFormula Then
                ' if there was no list and the type was a date time then return dropdown style
                '
                If GetType(System.DateTime) Is Me.DataType Then
                    Return ColumnStyle.DropDownCalendar
                End If

                ' if there was no list and the type was a bool return checkbox style
                '
                If GetType(System.Boolean) Is Me.DataType Then
                    Return ColumnStyle.CheckBox
                End If
            End If

            Return ColumnStyle.Edit
        End Function

        Friend Sub BumpGroupByHierarchyVersion()
            ' The band's version is bumped as well; Band must not be Nothing, but Layout may be.
            Me.Band.BumpGroupByHierarchyVersion()

            Me._groupByHierarchyVersion += 1

            If Not Me.Layout Is Nothing Then
                Me.Layout.BumpGrandVerifyVersion()
            End If
        End Sub

        Friend ReadOnly Property GroupByHierarchyVersion() As Integer
            Get
                Return Me._groupByHierarchyVersion
            End Get
        End Property

        Friend Function GetDisplayLevel() As Integer
            ' Clamps the level to the displayed levels. For example, level 3 with 2 levels gives
            ' 1.
            If Me._band.ActualColDisplayLevels > 1 Then
                Return Math.Min(Me.Level, Me._band.ActualColDisplayLevels - 1)
            Else
                Return 0
            End If
        End Function

        Friend Property FirstItem() As Boolean
            Get
                Return Me.Header.FirstItem
            End Get
            Set(ByVal Value As Boolean)
                Me.Header.FirstItem = Value
            End Set
        End Property

        Friend Property LastItem() As Boolean
            Get
                Return Me.Header.LastItem
            End Get
            Set(ByVal Value As Boolean)
                Me.Header.LastItem = Value
            End Set
        End Property

        Friend Property FirstItemInLevel() As Boolean
            Get
                Return Me._firstItemInLevel
            End Get
            Set(ByVal Value As Boolean)
                Me._firstItemInLevel = Value
            End Set
        End Property

        Friend Property LastItemInLevel() As Boolean
            Get
                Return Me._lastItemInLevel
            End Get
            Set(ByVal Value As Boolean)
                Me._lastItemInLevel = Value
            End Set
        End Property

        Friend Property RelativeOrigin() As Integer
            Get
                Return Me._relativeOrigin
            End Get
            Set(ByVal Value As Integer)
                Me._relativeOrigin = Value
            End Set
        End Property

        Friend Sub SetWidthDuringDrag(ByVal nNewWidth As Integer)
            Me._widthDuringDrag = nNewWidth
        End Sub

        Friend Function GetActualWidth() As Integer
            Return Me.GetActualWidth(False)
        End Function

        Friend Function GetActualWidth(ByVal bIgnoreDraggingWidth As Boolean) As Integer
            If Me.Hidden Then
                Return 0
            End If

            ' A positive drag width overrides the stored width while a resize drag is in progress,
            ' unless the caller asks to ignore it.
            If Me._widthDuringDrag > 0 AndAlso Not bIgnoreDraggingWidth Then
                Return Me._widthDuringDrag
            End If

            Return Me.Width
        End Function

        Friend ReadOnly Property OverallWidth() As Integer
            Get
                Dim retVal As Integer = _
                    Me.GetActualWidth(False)

                If Me.FirstItem Then
                    ' The first item also covers the row selector area.
                    retVal += Me._band.RowSelectorExtent
                End If

                ' A hidden column with no row selector width reports 0.
                If retVal < 1 Then
                    Return 0
                End If

                '-----------------------------------------------------------------
                ' if we're the last column in our level to be printed and there is
                ' more than one level, adjust our overall origin so the headers 
                ' align. When there is one level this distance is zero
                '
                If Not Me._group Is Nothing AndAlso _
                    Me.LastItemInLevel AndAlso Me._band.LevelCount > 1 Then

                    ' In a multi-level group, the last column of a level spans to the group's
                    ' right edge. For example, a group width of 300 and a RelativeOrigin of 180
                    ' give 120.
                    retVal = Me._group.OverallWidth - Me.RelativeOrigin
                End If

                Return retVal
            End Get
        End Property

        Friend Sub InternalAdjustLevel(ByVal nLevel As Short)
            Me.Level = nLevel
        End Sub

        Friend Function CanInitializeFrom(ByVal source As UltraGridColumn) As Boolean

            If source Is Nothing Then
                Return False
            End If

            ' Unbound columns without keys on both sides are matched by their unbound position.
            ' All others are matched by a case-insensitive key compare in the current culture.
            If Not Me.IsBound AndAlso _
                (Me.Key Is Nothing OrElse Me.Key.Length = 0) AndAlso _
                (source.Key Is Nothing OrElse source.Key.Length = 0) Then

                Return source.UnboundRelativePosition = Me.UnboundRelativePosition
            End If

            If 0 = String.Compare(Me.Key, source.Key, True, CultureInfo.CurrentCulture) Then
                Return True
            End If

            Return False
        End Function

        Friend Function Clone(ByVal posChanged As PosChanged) As UltraGridColumn
            ' Cloning a clone is refused; only the original column may hold CloneData.
            If Not Me._cloneData Is Nothing Then
                Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_89"))
            End If

            ' MemberwiseClone copies fields shallowly. The editor owner infos are cleared and the
            ' header is cloned and re-pointed, so the clone shares neither with this column.
            Dim column As UltraGridColumn = CType(MyBase.MemberwiseClone(), UltraGridColumn)

            column._editorOwnerInfo = Nothing
            column._filterOperandEditorOwnerInfo = Nothing
            column._filterOperatorEditorOwnerInfo = Nothing

            column._header = Me.Header.Clone()
            column._header.InitColumn(column)

            ' CloneData snapshots the position and size that event handlers may change and that
            ' are then applied back.
            column._cloneData = New ColumnCloneData()
            column.CloneData.posChanged = posChanged
            column.CloneData.clonedFromCol = Me
            column.CloneData.width = Me.Width
            column.CloneData.visiblePosition = Me.Header.VisiblePosition
            column.CloneData.group = Me.Group
            column.CloneData.level = Me.Level

            Return column
        End Function

        Friend Function IsColumnStyleEditButton(ByVal row As UltraGridRow) As Boolean
            Return ColumnStyle.EditButton = Me.GetStyleResolved(row)
        End Function

        Friend Function IsColumnStyleButton(ByVal row As UltraGridRow) As Boolean
            Return ColumnStyle.Button = Me.GetStyleResolved(row)
        End Function

        Friend ReadOnly Property IsCellMultiLine() As Boolean
            Get
                ' Only an explicit or band-resolved True counts as multi-line.
                If Me._cellMultiLine = DefaultableBoolean.Default Then
                    Return Me._band.CellMultiLineResolved = DefaultableBoolean.True
                Else
                    Return Me._cellMultiLine = DefaultableBoolean.True
                End If
            End Get
        End Property

        Friend Sub CalculateHeaderRect(ByRef rcHeader As Rectangle, ByRef prcFixedHeaders As Rectangle)

            rcHeader.X = 0
            rcHeader.Y = 0

            rcHeader.Height = Me.Band.GetColumnHeaderHeight()

            ' The last column in a level is stretched to the group's right edge so the headers of
            ' all levels end together.
            If Not Me.Group Is Nothing AndAlso Me.LastItemInLevel Then
                Dim rect As Rectangle = New Rectangle(0, 0, 0, 0)
                Me.Group.CalculateHeaderRect(rect, prcFixedHeaders)

                Dim relativeOrigin As Integer = Me.RelativeOrigin
                rcHeader.Width = rect.Width - relativeOrigin
            Else
                rcHeader.Width = Me.OverallWidth
            End If

            Dim levels As Short = CShort(Me.Band.LevelCount)

            If levels > 1 AndAlso Me.Band.GroupsDisplayed AndAlso Me.Band.ColHeadersVisibleResolved Then
                Dim level As Integer = Me.Level
                ' Splits the header height evenly across levels. For example, with a height of 61
                ' and 3 levels each level gets 20 and level 1 starts at Y 20. The last level keeps
                ' the remainder, 61 - 40 = 21, so integer division never leaves a gap.
                Dim nLevelTopAndHeight As Integer = rcHeader.Bottom \ levels

                rcHeader.Y = nLevelTopAndHeight * level

                rcHeader.Height -= nLevelTopAndHeight * level

                If level < levels - 1 Then
                    rcHeader.Height = nLevelTopAndHeight
                End If
            End If

            ' Adjust the rectangle if the header placement is inside the
            ' fixed header area
            '
            Me.AlignHeaderInFixedHeaderArea(rcHeader, prcFixedHeaders)
        End Sub

        Private Sub AlignHeaderInFixedHeaderArea(ByRef headerRect As Rectangle, ByRef fixedHeaders As Rectangle)
            Dim totalHeight As Integer = _
                Me.Band.GetTotalHeaderHeight()

            If fixedHeaders.Height > totalHeight Then
                ' When the fixed header area is taller than the band's headers, the header is
                ' pushed down by the difference so that it is aligned to the bottom of that area.
                headerRect.Offset(0, fixedHeaders.Height - totalHeight)
            End If
        End Sub

        Friend ReadOnly Property ActivationResolved() As Activation
            Get
                Dim grid As UltraGridBase = Me.Band.Layout.Grid

                ' calculate a default activation level
                '
                Dim defActivation As Activation = CType(IIf(grid.Enabled OrElse grid.DesignMode, IIf(DefaultableBoolean.True = Me.Band.AllowUpdateResolved, Activation.AllowEdit, Activation.NoEdit), Activation.Disabled), UltraWinGrid.Activation)

                ' return the greater of the default activation 
                ' and the CellActivation
                '
                Return CType(Math.Max(CInt(Me.CellActivation), CInt(defActivation)), Activation)
            End Get
        End Property

        Friend Function IsWidthFixed(ByVal byMouse As Boolean, _
                                     ByVal duringGroupResize As Boolean, ByVal fixedColumn As UltraGridColumn) As Boolean

            ' don't try to set any values for a column if the grid designer is loaded
            '
            If Not Me.Band.Layout.Grid Is Nothing Then
                If Me.Band.Layout.Grid.DesignMode Then
                    Return False
                End If
            End If

            ' A hidden column cannot be resized.
            '
            If Me.Hidden Then
                Return True
            End If

            ' If the user is dragging the resize handle of the column with the mouse,
            ' then we have to disallow sizing that column.
            '
            If Me Is fixedColumn Then
                Return True
            End If

            If byMouse AndAlso UltraWinGrid.AllowColSizing.None = Me.Band.AllowColSizingResolved Then
                Return True
            End If

            ' If we are resizing via the mouse a column with a locked width is fixed.
            '
            If byMouse Then
                If Me.LockedWidth Then
                    Return True
                End If
            End If

            Return False
        End Function

        Friend Sub GetColumnWidthRange(ByVal byMouse As Boolean, ByVal adjustGroupWidthAlso As Boolean, ByRef minWidth As Integer, ByRef maxWidth As Integer)

            ' A fixed column reports its current actual width as both limits.
            If Me.IsWidthFixed(byMouse, False, Nothing) Then
                minWidth = Me.GetActualWidth()
                maxWidth = minWidth
            Else
                If Not Me.Group Is Nothing Then
                    ' Grouped columns pass the caller's incoming values to the group as a starting
                    ' range.
                    Dim iMinWidth As Integer = minWidth
                    Dim iMaxWidth As Integer = maxWidth

                    Me.Group.GetColumnWidthRange(byMouse, adjustGroupWidthAlso, Me, iMinWidth, iMaxWidth)

                    minWidth = iMinWidth
                    maxWidth = iMaxWidth
                Else
                    minWidth = Me.MinWidthActual
                    maxWidth = Me.MaxWidthActual
                End If
            End If

        End Sub

        Friend Sub SynchColsOnWidthChange(ByVal deltaWidth As Integer, _
                                          ByVal includeSameBandColumns As Boolean)

            Dim column As UltraGridColumn

            If deltaWidth <> 0 Then

                ' Iterate each synchronized column
                '
                column = Me.GetSynchronizedCol(NavigateType.First)

                Do While Not column Is Nothing
                    ' Dont adjust ourselves
                    '
                    If Not Me Is column Then

                        ' Only include the column if its not from the same band
                        ' or if the includeSameBand flags is set.
                        '
                        If includeSameBandColumns OrElse Not Me.Band Is column.Band Then
                            ' Use the actual width while synching. Note that setting the
                            ' width sets both the extent and the origin of the column.
                            '
                            column._width = column.GetActualWidth() + deltaWidth

                            ' Only the minimum is enforced on linked columns. For example, width
                            ' 100, delta -90 and MinWidthActual 22 give 22; no maximum is applied
                            ' here.
                            column._width = Math.Max(column._width, column.MinWidthActual)

                            column._hasWidthSet = True
                            ' Only a column already sized by synchronization has its synchronized
                            ' width kept in step.
                            If column.synchronizedWidth <> 0 Then
                                column.synchronizedWidth = column._width
                            End If
                        End If
                    End If

                    column = column.GetSynchronizedCol(NavigateType.Next)

                Loop

            End If

        End Sub

        Friend ReadOnly Property Origin() As Integer
            Get
                Dim preRowAreaWidth As Integer = 0
                If Me.Header.FirstItem Then
                    preRowAreaWidth = Me.Header.Band.RowSelectorExtent
                End If

                ' Reported without the row selector area that a first item's header includes.
                Return Me._header.Origin - preRowAreaWidth
            End Get
        End Property

        ' See PositionInfo for details.
        ' 
        Friend Sub Synchronize()
            ' The isSynchronized flag set by AdjustOriginDuringColSynch stops a column from being
            ' synchronized twice in one pass. Hidden columns are never synchronized.
            If Me.isSynchronized OrElse Me.Hidden Then
                Return
            End If

            ' The origin must be set before the right-edge range is computed from it.
            Me.AdjustOriginDuringColSynch()

            ' A column with no linked neighbors needs only its origin.
            If Me.NextLinkedListItem Is Nothing AndAlso Me.PrevLinkedListItem Is Nothing Then
                Return
            End If

            ' Get the sync group bounds now.
            Dim rightMostCurr As Integer = 0, rightMostMin As Integer = 0, leftMostMax As Integer = 0
            Me.GetSynchedColsRightCoordRange(rightMostCurr, rightMostMin, leftMostMax)

            ' Iterate over all the synchronized columns and make sure they are not less
            ' than the right most minimum.
            Dim column As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)
            ' The target right edge is the current widest edge, capped by the smallest maximum and
            ' then raised to the largest minimum, so the minimum wins on conflict. For example,
            ' current 300, max 250 and min 260 give 260.
            Dim desiredRight As Integer = rightMostCurr
            If leftMostMax > 0 Then
                desiredRight = Math.Min(desiredRight, leftMostMax)
            End If
            desiredRight = Math.Max(desiredRight, rightMostMin)
            Do While Not column Is Nothing
                ' Each member is widened or narrowed by the distance between its own right edge
                ' and the target.
                Dim currRight As Integer = (column.Header.OverallOrigin + column.Header.Extent)
                column.AdjustWidthDuringColSynch(desiredRight - currRight)
                column = column.GetSynchronizedCol(NavigateType.Next)
            Loop
        End Sub

        Friend Sub AdjustOriginDuringColSynch()
            ' set flag to indicate that columns from the synchonized column 
            ' list will be 'adjusted' until its flag is reset in tile.
            '
            Me.isSynchronized = True

            Dim headers As HeadersCollection = Me.Band.OrderedHeaders

            ' adjust all the headers till we hit our group or ourselves
            '
            If Not headers Is Nothing Then

                ' Headers ahead of this column, or ahead of its group, are synchronized first so
                ' that this column's origin is computed from settled positions.
                For i As Integer = 0 To headers.Count - 1

                    Dim header As HeaderBase = headers(i)

                    ' Don't synch hidden headers.
                    '
                    If Not header.Hidden Then
                        If header.IsGroup Then
                            If Object.ReferenceEquals(header, Me.Group.Header) Then
                                Exit For
                            End If
                        ElseIf Object.ReferenceEquals(header, Me.Header) Then
                            Exit For
                        End If

                        header.Synchronize()
                    End If
                Next
            End If

            ' now we're at the group or past the fixed header area
            ' 
            ' if we are at the group then there's nothing left to do
            '
            If Not Me.Group Is Nothing Then
                ' A grouped column's origin is placed by its group, so nothing more is set here.
                Return
            End If

            ' set the origin and tell the band to adjust all remaining columns
            ' For fixed headers, the position is set at the start of tile.
            '
            If Me.Header.ExclusiveColScrollRegion Is Nothing Then
                ' Headers in an exclusive scroll region are positioned elsewhere, so only the
                ' shared-region origin is set here.
                Me._header.SetOrigin(Me._relativeOrigin + Me.Band.OriginAdjustmentDuringColSynch)
            End If

        End Sub

        Friend Sub GetResizeRange(ByRef minWidth As Integer, ByRef maxWidth As Integer)

            minWidth = Me.MinWidthActual
            maxWidth = Me.MaxWidthActual

            ' See PositionInfo for details.
            ' 
            If Me.NextLinkedListItem Is Nothing AndAlso Me.PrevLinkedListItem Is Nothing Then
                Return
            End If

            Dim rightMostCurr As Integer = 0, rightMostMin As Integer = 0, leftMostMax As Integer = 0
            Me.GetSynchedColsRightCoordRange(rightMostCurr, rightMostMin, leftMostMax)

            Dim currExtent As Integer = Me.Header.OverallExtent
            Dim currRight As Integer = Me.Header.OverallOrigin + currExtent
            ' currRight is computed before this subtraction, so it still includes the pre-row
            ' area; only the width range excludes it.
            If Me.FirstItem AndAlso Me.Group Is Nothing Then
                currExtent -= Me.Band.PreRowAreaExtent
            End If

            ' Converts the group's right-edge range into a width range for this column. For
            ' example, extent 80, right edge 200 and rightMostMin 150 give a minimum width of 30.
            minWidth = currExtent - (currRight - rightMostMin)

            ' leftMostMax of 0 means unbounded, so MaxWidthActual from above is kept.
            If leftMostMax > 0 Then
                ' For example, extent 80, right edge 200 and leftMostMax 260 give 140. The maximum
                ' is never below the current extent, so a resize can't be forced to shrink.
                maxWidth = currExtent + leftMostMax - currRight
                maxWidth = Math.Max(currExtent, maxWidth)
            End If
        End Sub

        ''' <summary>
        ''' Computes, across this column's synchronized group, the current right edge and the
        ''' allowed range for that edge. rightMostMin is the largest minimum right edge of any
        ''' member; leftMostMax is the smallest maximum right edge, or 0 when no member has a
        ''' maximum or locked width.
        ''' </summary>
        Private Sub GetSynchedColsRightCoordRange(ByRef rightMostCurr As Integer, _
            ByRef rightMostMin As Integer, ByRef leftMostMax As Integer)
            ' See PositionInfo for details.
            ' 
            Dim firstCol As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)
            Dim pos As Integer = Me.Band.GetSyncPosition(Me)

            ' Calculate the current right coordinate of the column.
            '
            Dim orgn As Integer = Me.Header.OverallOrigin
            Dim selExtent As Integer = Me.Header.RowSelectorExtent
            orgn += selExtent
            rightMostCurr = orgn + Me.Extent

            ' Calculate the minimum possible right coordinate and the maximum 
            ' possible right coordinate of this column.
            Dim rightMostCurrLock As Boolean
            ' A locked width pins this column's right edge, so its min and max edges both equal
            ' the current edge. Design mode ignores the lock.
            If Me.LockedWidth AndAlso Not Me.Layout.Grid.DesignMode Then
                rightMostMin = rightMostCurr
                leftMostMax = rightMostCurr
                rightMostCurrLock = True
            Else
                rightMostMin = (orgn + Me.MinWidthActual)
                leftMostMax = (orgn + Me.MaxWidthActual)
                ' A MaxWidthActual of 0 means no maximum. The flag stays False, and the orgn + 0
                ' value left in leftMostMax is replaced by a later member or cleared to 0 at the
                ' end.
                rightMostCurrLock = (0 <> Me.MaxWidthActual)
            End If

            Dim synchroCol As UltraGridColumn = firstCol
            Do While Not synchroCol Is Nothing
                If Not Me Is synchroCol Then
                    ' Each member's origin is brought up to date before its OverallOrigin is read.
                    synchroCol.AdjustOriginDuringColSynch()

                    '   Calculate the minimum possible right coordinate and the maximum
                    '   possible right coordinate of the currently enumerated column.
                    '
                    orgn = synchroCol.Header.OverallOrigin
                    orgn += synchroCol.Header.RowSelectorExtent
                    Dim colRightMostMin As Integer = (orgn + synchroCol.MinWidthActual)
                    Dim colRightMostCurr As Integer = (orgn + synchroCol.Extent)
                    If synchroCol.LockedWidth Then
                        '   If the column's width is locked then the maximum is set to the
                        '   current right coordinate of the synchroCol.
                        '
                        colRightMostMin = colRightMostCurr
                        ' The first member with a real maximum replaces leftMostMax outright;
                        ' later ones can only lower it. For example, limits of 250 and 230 give
                        ' 230.
                        If rightMostCurrLock Then
                            leftMostMax = Math.Min(leftMostMax, colRightMostCurr)
                        Else
                            leftMostMax = colRightMostCurr
                            rightMostCurrLock = True
                        End If
                    ElseIf synchroCol.MaxWidthActual <> 0 Then
                        Dim colLeftMost As Integer = orgn + synchroCol.MaxWidthActual
                        '   The maximum possible coordinate is set to the min( "leftMostMax",
                        '   "colLeftMost" ) if a maximum has already been set. The variable
                        '   "rightMostCurrLock = True" indicates that there is a fixed maximum.
                        '
                        If rightMostCurrLock Then
                            leftMostMax = Math.Min(leftMostMax, colLeftMost)
                        Else
                            leftMostMax = colLeftMost
                            rightMostCurrLock = True
                        End If
                    End If

                    '   store the "rightMostMin" and "rightMostCurr" variables
                    '
                    rightMostMin = Math.Max(rightMostMin, colRightMostMin)
                    rightMostCurr = Math.Max(rightMostCurr, colRightMostCurr)

                End If
                synchroCol = synchroCol.GetSynchronizedCol(NavigateType.Next)
            Loop
            ' Callers treat a leftMostMax of 0 as "no upper bound".
            If Not rightMostCurrLock Then
                leftMostMax = 0
            End If

        End Sub

        Friend Sub InsertAfterLinkedList(ByVal existing As UltraGridColumn)
            ' Unlinking first keeps a column in at most one list. existing must not be Nothing.
            Me.RemoveFromLinkedList()

            Me._prevLinkedColumn = existing
            Me._nextLinkedColumn = existing._nextLinkedColumn
            existing._nextLinkedColumn = Me

            If Not Me._nextLinkedColumn Is Nothing Then
                Me._nextLinkedColumn._prevLinkedColumn = Me
            End If
        End Sub

        Friend Sub RemoveFromSynchronizedColList()
            Me.RemoveFromLinkedList()

            ' Clearing synchronizedWidth marks the column as no longer sized by synchronization.
            Me.synchronizedWidth = 0
        End Sub

        Private Sub RemoveFromLinkedList()
            ' Splices the neighbors together before clearing this column's links, so the remaining
            ' list stays connected.
            If Not Me._nextLinkedColumn Is Nothing Then
                Me._nextLinkedColumn._prevLinkedColumn = Me._prevLinkedColumn
            End If

            If Not Me._prevLinkedColumn Is Nothing Then
                Me._prevLinkedColumn._nextLinkedColumn = Me._nextLinkedColumn
            End If

            Me._nextLinkedColumn = Nothing
            Me._prevLinkedColumn = Nothing
        End Sub

        Friend ReadOnly Property NextLinkedListItem() As UltraGridColumn
            Get
                Return Me._nextLinkedColumn
            End Get
        End Property

        Friend ReadOnly Property PrevLinkedListItem() As UltraGridColumn
            Get
                Return Me._prevLinkedColumn
            End Get
        End Property

        Friend Sub AdjustWidthDuringColSynch(ByVal adjustment As Integer)
            ' An adjustment of 0 leaves synchronizedWidth alone, but the region or band is still
            ' notified below.
            If adjustment <> 0 Then
                Me.synchronizedWidth = Me.GetActualWidth() + adjustment
            End If

            ' Grouped columns leave scroll-region or band width adjustment to their group.
            If Me.Group Is Nothing Then
                If Not (Me.Header.ExclusiveColScrollRegion Is Nothing) Then
                    Me.Header.ExclusiveColScrollRegion.AdjustWidthDuringColSynch(Me.Header, adjustment)
                Else
                    Me.Band.AdjustWidthDuringColSynch(adjustment)
                End If
            End If
        End Sub

        Friend ReadOnly Property MaxWidthActual() As Integer
            Get
                Return Me.MaxWidth
            End Get
        End Property

        Friend ReadOnly Property MinWidthActual() As Integer
            Get
                ' An explicit MinWidth wins. Otherwise, styles that draw a button or glyph get at
                ' least a scroll-bar width. For example, a 17 pixel scroll bar with a cell spacing
                ' of 2 gives 21.
                If Me.MinWidth > 0 Then
                    Return Me.MinWidth
                End If

                Dim minColWidth As Integer
                Select Case Me.GetStyleResolved(Nothing)
                    Case ColumnStyle.EditButton, _
                         ColumnStyle.CheckBox, _
                         ColumnStyle.TriStateCheckBox, _
                         ColumnStyle.DropDown, _
                         ColumnStyle.DropDownList, _
                         ColumnStyle.DropDownValidate, _
                         ColumnStyle.DropDownCalendar
                        minColWidth = SystemInformation.VerticalScrollBarWidth
                    Case Else
                        minColWidth = MinColWidthSetting
                End Select

                ' Negative cell spacing counts as 0; spacing is added on both sides.
                minColWidth += 2 * Math.Max(0, Me.Band.CellSpacingResolved)

                Return Math.Max(Me.MinWidth, minColWidth)
            End Get
        End Property

#End Region ' Internal Methods & Properties

#Region "Public Methods"

        ''' <summary>
        ''' Returns the column in the same band related to this column.
        ''' </summary>
        ''' <param name="relation">Identifies the related column.</param>
        ''' <remarks>Returns the column in the same band that is above, below, before or after this column.</remarks>
        Public Function GetRelatedVisibleColumn(ByVal relation As VisibleRelation) As UltraGridColumn
            Dim band As UltraGridBand = Me._band

            ' A column not attached to a band has no related column.
            If band Is Nothing Then
                Return Nothing
            End If

            Dim navType As NavigateType = UltraGridBand.MapToNavigateType(relation)
            Return band.GetRelatedVisibleCol(Me, navType, True)
        End Function

#End Region ' Public Methods

#Region "Internal Methods & Properties"

        Friend Function GetSynchronizedCol() As UltraGridColumn
            Return Me.GetSynchronizedCol(NavigateType.Next)
        End Function 'GetSynchronizedCol

        ''' <summary>
        ''' Returns Nothing for layouts other than display, print or export, so callers can't walk
        ''' synchronized columns there.
        ''' </summary>
        Friend Function GetSynchronizedCol(ByVal navType As NavigateType) As UltraGridColumn
            ' The synchronized column list is maintained by the grid. For Ctrl+ArrowKey
            ' navigation it also needs to be maintained by the print and export layouts
            ' when we print or export the grid.
            '
            If Not Me.Layout.IsDisplayLayout AndAlso Not Me.Layout.IsPrintLayout AndAlso Not Me.Layout.IsExportLayout Then
                Return Nothing
            End If

            ' In case the synchronized column list is dirty, then revalidate
            ' it.
            '
            Me.Layout.ValidateSynchronizedColLists()

            Dim retCol As UltraGridColumn = Nothing

            Select Case navType
                Case NavigateType.First, NavigateType.Topmost

                    ' Get the one that is to the left. Then call it again with First
                    ' to get the leftmost one.
                    '
                    retCol = Me.PrevLinkedListItem
                    If Not retCol Is Nothing Then
                        retCol = retCol.GetSynchronizedCol(navType)
                    Else
                        retCol = Me
                    End If

                Case NavigateType.Last, NavigateType.Bottommost

                    ' Get the one that is to the right. Then call it again with Last
                    ' to get the rightmost one.
                    '
                    retCol = Me.NextLinkedListItem
                    If Not retCol Is Nothing Then
                        retCol = retCol.GetSynchronizedCol(navType)
                    Else
                        retCol = Me
                    End If

                Case NavigateType.Next, NavigateType.Below

                    retCol = Me.NextLinkedListItem

                Case NavigateType.Prev, NavigateType.Above

                    retCol = Me.PrevLinkedListItem

            End Select

            Return retCol
        End Function 'GetSynchronizedCol

        Friend Sub SetWidth(ByVal newWidth As Integer, ByVal byMouse As Boolean, _
                            ByVal fireEvents As Boolean, _
                            ByVal adjustAllColsInGroup As Boolean, ByVal adjustGroupWidthAlso As Boolean, _
                            ByVal syncOtherColumns As Boolean)
            Me.SetWidth(newWidth, byMouse, fireEvents, adjustAllColsInGroup, adjustGroupWidthAlso, syncOtherColumns, False)
        End Sub

        Friend Sub SetWidth(ByVal newWidth As Integer, ByVal byMouse As Boolean, _
                            ByVal fireEvents As Boolean, _
                            ByVal adjustAllColsInGroup As Boolean, ByVal adjustGroupWidthAlso As Boolean, _
                            ByVal syncOtherColumns As Boolean, ByVal enforceColumnMinWidthMaxWidth As Boolean)

            Dim minWidth As Integer = 0, maxWidth As Integer = 0

            If enforceColumnMinWidthMaxWidth Then
                minWidth = Me.MinWidthActual
                maxWidth = Me.MaxWidthActual
            Else
                Me.GetColumnWidthRange(byMouse, adjustGroupWidthAlso, minWidth, maxWidth)
            End If

            ' The minimum is applied first. The maximum applies only when it is positive and not
            ' below the minimum, so a maximum of 0 means no upper limit.
            newWidth = Math.Max(newWidth, minWidth)

            If maxWidth > 0 AndAlso maxWidth >= minWidth Then
                newWidth = Math.Min(newWidth, maxWidth)
            End If

            ' Compared with Width, not the dragging width, so a value equal to the stored width
            ' neither fires events nor notifies.
            If newWidth = Me.Width Then
                Return
            End If

            Dim oldWidth As Integer = Me.GetActualWidth()

            Dim grid As UltraGridBase = Me.Band.Layout.Grid

            ' if we should fire events then use a clone to pass to the event and
            ' to perform the operation on with other columns
            '
            If fireEvents AndAlso Not grid Is Nothing Then
                Dim ch As ColumnHeader() = New ColumnHeader(0) {}

                Dim column As UltraGridColumn = Nothing

                If ch Is Nothing Then
                    Throw New OutOfMemoryException(SR.GetString("LE_Exception_90"))
                End If

                ' The clone carries the proposed width to the Before event handlers. This column
                ' is unchanged until the event completes without cancel.
                column = Me.Clone(PosChanged.Sized)

                If column Is Nothing Then
                    Throw New OutOfMemoryException(SR.GetString("LE_Exception_91"))
                End If

                If column.CloneData Is Nothing Then
                    Throw New OutOfMemoryException(SR.GetString("LE_Exception_92"))
                End If

                ' set its new width before calling any events
                '
                column.CloneData.width = newWidth

                ' set the params for the events
                '
                ch(0) = column.Header

                ' Marks the header as being inside BeforeColPosChanged for the duration of the
                ' handlers.
                Me.Header.SetInBeforePosChanged(True)

                ' fire the before event
                '
                Dim beforeArgs As BeforeColPosChangedEventArgs = _
                    New BeforeColPosChangedEventArgs(PosChanged.Sized, ch)

                grid.FireCommonEvent(CommonEventIds.BeforeColPosChanged, beforeArgs)

                Dim canceled As Boolean = beforeArgs.Cancel

                Me.Header.SetInBeforePosChanged(False)

                ' Return if the BeforeEvent was canceled
                '
                If canceled Then Return

                ' apply the new width 
                '
                Me._width = column.CloneData.width

                ' Set the HasWidthSet property to true before trying to synchronize
                ' other columns.
                '
                Me._hasWidthSet = True

                ' if we are syncing with other columns then do that now
                '
                If syncOtherColumns Then

                    If Not Me.NextLinkedListItem Is Nothing OrElse _
                        Not Me.PrevLinkedListItem Is Nothing Then

                        ' In the event path, linked columns in the same band are adjusted as well.
                        ' The non-event path below passes False and skips them.
                        Me.SynchColsOnWidthChange(Me._width - oldWidth, True)

                        ' synchronizedWidth is refreshed only when already nonzero; 0 marks a
                        ' column not sized by synchronization.
                        If Me.synchronizedWidth <> 0 Then
                            Me.synchronizedWidth = Me._width
                        End If

                    ElseIf Not Me.Group Is Nothing Then
                        If adjustAllColsInGroup Then
                            Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                        End If
                    End If
                End If

                Me.NotifyPropChange(PropertyIds.Width)

                ' fire the AfterColPosChanged event to notify the developer of the change
                '
                ch(0) = Me.Header

                ' The After event receives the real header, not the clone's.
                grid.FireCommonEvent(CommonEventIds.AfterColPosChanged, _
                    New AfterColPosChangedEventArgs(PosChanged.Sized, ch))
            Else
                Me._width = newWidth

                ' Set the HasWidthSet property to true before trying to synchronize
                ' other columns.
                '
                Me._hasWidthSet = True
                ' In this path synchronizedWidth is refreshed before linked columns are adjusted;
                ' in the event path it is refreshed after.
                If Me.synchronizedWidth <> 0 Then
                    Me.synchronizedWidth = Me._width
                End If

                ' if we are syncing with other columns then do that now
                '
                If syncOtherColumns AndAlso _
                    (Not Me.NextLinkedListItem Is Nothing OrElse _
                    Not Me.PrevLinkedListItem Is Nothing) Then

                    Me.SynchColsOnWidthChange(Me._width - oldWidth, False)

                ElseIf Not Me.Group Is Nothing Then
                    If adjustAllColsInGroup Then
                        Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                    End If
                End If

                Me.NotifyPropChange(PropertyIds.Width)
            End If
        End Sub

        ''' <summary>
        ''' Determines wether Width was set or was defaulted.
        ''' </summary>
        ''' <remarks>
        ''' <para class="note">
        ''' <B>Note:</B> This property is intended for internal use only.
        ''' </para>
        ''' </remarks>
        <Browsable(False)> _
        Friend Property HasWidthSet() As Boolean
            Get
                Return Me._hasWidthSet
            End Get
            Set(ByVal Value As Boolean)
                Me._hasWidthSet = Value
            End Set
        End Property

        ' Saved layouts preserve whether a column is in a block with other columns or
        ' in a group, so that group customization is not lost after a layout is reloaded.
        ' PositionInfo is where this information is stored to from the various hosting
        ' environments.
        ' 
        Friend ReadOnly Property PositionInfo() As PositionInfo
            Get
                Dim info As New PositionInfo()
                info.Level = CShort(Me.Level)
                info.Group = Me.Group

                ' We need to save the current visible position.
                info.VisiblePos = CShort(Me.InternalGetVisiblePosition())

                Return info
            End Get
        End Property

        Friend Function SetPositionInfo(ByVal posInfo As PositionInfo) As Boolean
            ' Positions can be set only on a clone; this returns False for a live column.
            If Me.CloneData Is Nothing Then
                Return False
            End If

            Me.CloneData.visiblePosition = posInfo.VisiblePos
            Me.CloneData.level = posInfo.Level
            Me._cloneData.group = posInfo.Group

            Return True
        End Function

#End Region ' Internal Methods & Properties

    End Class 'UltraGridColumn

End Namespace
