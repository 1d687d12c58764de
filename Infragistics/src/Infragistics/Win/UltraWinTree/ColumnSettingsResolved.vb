' Resolves each display and behaviour setting of one tree column by checking, in order, the column
' itself, the column set it belongs to, and the tree control's column settings, then falling back
' to a fixed default. Every property reads through the single column passed to the constructor, so
' results always reflect the current state of those three sources and nothing is cached. The Can…
' properties build on the sizing resolvers, and the size properties call each other:
' PreferredCellSize calls PreferredLabelSize and MinimumCellSize, and both preferred sizes use
' GetSynchronizedColumnWidth when the label sits above or below the cell. Appearance resolution
' fills one AppearanceData from the most specific source to the most general and ends with
' hard-coded defaults. The *UltimateDefaults helpers remove each property they fill from
' requestedProps.
#Region "Using directives"
Imports Infragistics.Shared
Imports Infragistics.Win.Layout
Imports Infragistics.Shared.Resources
#End Region

Namespace Infragistics.Win.UltraWinTree

	''' <summary>
	''' Contains the default constant values for an UltraTreeNodeColumn.
	''' </summary>
	Friend Class ColumnSettingsResolved

		''' <summary>
		''' Keeps the column whose settings are resolved; every member below reads through this
		''' reference, so it must not be Nothing.
		''' </summary>
		Friend Sub New(ByVal column As UltraTreeNodeColumn)
			Me.column = column
		End Sub

		''' <summary>
		''' The column set is the middle level of the chain, between the column's own values and the
		''' control-wide ColumnSettings; callers here always test it for Nothing first.
		''' </summary>
		Friend ReadOnly Property ColumnSet() As UltraTreeColumnSet
			Get
				Return Me.column.ColumnSet
			End Get
		End Property

        ''' <summary>
        ''' Returns Nothing when the column is not attached to a tree control, so every resolver
        ''' reads the control-level value only after checking for Nothing.
        ''' </summary>
        Friend ReadOnly Property ColumnSettings() As UltraTreeColumnSettings
            Get
                If Me.column.Control Is Nothing Then
                    Return Nothing
                Else
                    Return Me.column.Control.ColumnSettings
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for a column that is not on a control; Editor and BorderStyleCell check
        ''' for this before using it.
        ''' </summary>
        Friend ReadOnly Property Control() As Infragistics.Win.UltraWinTree.UltraTree
            Get
                Return Me.column.Control
            End Get
        End Property

        ''' <summary>
        ''' The first value that is not Default wins, in the order column layout info, column set,
        ''' control settings; if all are Default the result is None, so cells cannot be resized.
        ''' Example: column Default and set Vertical gives Vertical, so CanResizeCellVertical is
        ''' True and CanResizeCellHorizontal is False.
        ''' </summary>
        Friend ReadOnly Property AllowCellSizing() As LayoutSizing
            Get
                Dim colResolved As LayoutSizing = Me.column.LayoutInfo.AllowCellSizing
                ' Assigning Nothing to an enum variable in Visual Basic gives the enum's zero
                ' value, so a missing set or settings object yields that value rather than an
                ' error.
                Dim setResolved As LayoutSizing = If(Me.ColumnSet Is Nothing, Nothing, Me.ColumnSet.AllowCellSizing)
                Dim settingsResolved As LayoutSizing = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.AllowCellSizing)

                If colResolved <> LayoutSizing.Default Then Return colResolved
                If setResolved <> LayoutSizing.Default Then Return setResolved
                If settingsResolved <> LayoutSizing.Default Then Return settingsResolved
                Return LayoutSizing.None
            End Get
        End Property

        ''' <summary>
        ''' Resolves in the same column, set, settings order as AllowCellSizing, but the fallback is
        ''' Horizontal, so with nothing set a header can be widened but not made taller.
        ''' </summary>
        Friend ReadOnly Property AllowLabelSizing() As LayoutSizing
            Get
                Dim colResolved As LayoutSizing = Me.column.LayoutInfo.AllowLabelSizing
                Dim setResolved As LayoutSizing = If(Me.ColumnSet Is Nothing, Nothing, Me.ColumnSet.AllowLabelSizing)
                Dim settingsResolved As LayoutSizing = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.AllowLabelSizing)

                If colResolved <> LayoutSizing.Default Then Return colResolved
                If setResolved <> LayoutSizing.Default Then Return setResolved
                If settingsResolved <> LayoutSizing.Default Then Return settingsResolved
                Return LayoutSizing.Horizontal
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the column's header content can be resized vertically
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowLabelSizing</b>
        ''' is set to <b>Both</b> or <b>Vertical</b>
        ''' </value>
        Friend ReadOnly Property CanResizeHeaderVertical() As Boolean
            Get
                Select Case Me.AllowLabelSizing
                    Case LayoutSizing.Both, LayoutSizing.Vertical
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the column's header content can be resized horizontally
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowLabelSizing</b>
        ''' is set to <b>Both</b> or <b>Horizontal</b>
        ''' </value>
        Friend ReadOnly Property CanResizeHeaderHorizontal() As Boolean
            Get
                Select Case Me.AllowLabelSizing
                    Case LayoutSizing.Both, LayoutSizing.Horizontal
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the column's header can be resized horizontally
        ''' based upon the value of the  <see cref="UltraTreeColumnSet.AllowLabelSpanSizing"/>
        ''' and <see cref="UltraTreeColumnSettings.AllowLabelSpanSizing"/> properties
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowLabelSpanSizing</b>
        ''' is set to <b>AllowAll</b> or <b>AllowSpanXChange</b>
        ''' </value>
        Friend ReadOnly Property CanSpanResizeHeaderHorizontal() As Boolean
            Get
                ' Span sizing is resolved only from the column set and control settings; the
                ' column's own layout info is not consulted (see AllowLabelSpanSizing).
                Dim sizing As GridBagLayoutAllowSpanSizing = Me.AllowLabelSpanSizing
                Return sizing = GridBagLayoutAllowSpanSizing.AllowAll OrElse sizing = GridBagLayoutAllowSpanSizing.AllowSpanXChange
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the column's header can be resized vertically
        ''' based upon the value of the  <see cref="UltraTreeColumnSet.AllowLabelSpanSizing"/>
        ''' and <see cref="UltraTreeColumnSettings.AllowLabelSpanSizing"/> properties
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowLabelSpanSizing</b>
        ''' is set to <b>AllowAll</b> or <b>AllowSpanYChange</b>
        ''' </value>
        Friend ReadOnly Property CanSpanResizeHeaderVertical() As Boolean
            Get
                Dim sizing As GridBagLayoutAllowSpanSizing = Me.AllowLabelSpanSizing
                Return sizing = GridBagLayoutAllowSpanSizing.AllowAll OrElse sizing = GridBagLayoutAllowSpanSizing.AllowSpanYChange
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the cell can be resized horizontally
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowCellSizing</b>
        ''' is set to <b>Both</b> or <b>Horizontal</b>
        ''' </value>
        Friend ReadOnly Property CanResizeCellHorizontal() As Boolean
            Get
                Select Case Me.AllowCellSizing
                    Case LayoutSizing.Both, LayoutSizing.Horizontal
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the cell can be resized vertically
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowCellSizing</b>
        ''' is set to <b>Both</b> or <b>Vertical</b>
        ''' </value>
        Friend ReadOnly Property CanResizeCellVertical() As Boolean
            Get
                Select Case Me.AllowCellSizing
                    Case LayoutSizing.Both, LayoutSizing.Vertical
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the cell can be resized horizontally
        ''' based upon the value of the <see cref="UltraTreeColumnSet.AllowCellSpanSizing"/>
        ''' and <see cref="UltraTreeColumnSettings.AllowCellSpanSizing"/> properties
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowCellSpanSizing</b>
        ''' is set to <b>AllowAll</b> or <b>AllowSpanXChange</b>
        ''' </value>
        Friend ReadOnly Property CanSpanResizeCellHorizontal() As Boolean
            Get
                Dim sizing As GridBagLayoutAllowSpanSizing = Me.AllowCellSpanSizing
                Return sizing = GridBagLayoutAllowSpanSizing.AllowAll OrElse sizing = GridBagLayoutAllowSpanSizing.AllowSpanXChange
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether the cell can be resized vertically
        ''' based upon the value of the <see cref="UltraTreeColumnSet.AllowCellSpanSizing"/>
        ''' and <see cref="UltraTreeColumnSettings.AllowCellSpanSizing"/> properties
        ''' </summary>
        ''' <value>Returns a value of true if <b>AllowCellSpanSizing</b>
        ''' is set to <b>AllowAll</b> or <b>AllowSpanYChange</b>
        ''' </value>
        Friend ReadOnly Property CanSpanResizeCellVertical() As Boolean
            Get
                Dim sizing As GridBagLayoutAllowSpanSizing = Me.AllowCellSpanSizing
                Return sizing = GridBagLayoutAllowSpanSizing.AllowAll OrElse sizing = GridBagLayoutAllowSpanSizing.AllowSpanYChange
            End Get
        End Property

        ''' <summary>
        ''' Any level that says None stops the walk with False; a level set to any value other than
        ''' None or Default stops it with True. Example: column Default, set Default, settings None
        ''' gives False, while column Default with the set at any explicit non-None value gives True
        ''' without looking at the settings.
        ''' </summary>
        Friend ReadOnly Property AllowMoving() As Boolean
            Get
                Dim colResolved As Layout.GridBagLayoutAllowMoving = Me.column.AllowMoving
                Dim setResolved As Layout.GridBagLayoutAllowMoving = If(Me.ColumnSet Is Nothing, Nothing, Me.ColumnSet.AllowColMoving)
                Dim settingsResolved As Layout.GridBagLayoutAllowMoving = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.AllowColMoving)

                ' Nested selects walk column, then set, then settings, and only go deeper while
                ' the current level is Default.
                Select Case colResolved
                    Case Layout.GridBagLayoutAllowMoving.None
                        Return False
                    Case Layout.GridBagLayoutAllowMoving.Default
                        Select Case setResolved
                            Case Layout.GridBagLayoutAllowMoving.None
                                Return False
                            Case Layout.GridBagLayoutAllowMoving.Default
                                Select Case settingsResolved
                                    Case Layout.GridBagLayoutAllowMoving.None
                                        Return False
                                    Case Layout.GridBagLayoutAllowMoving.Default
                                        Return True
                                End Select
                        End Select
                End Select

                ' Reached when the first non-Default level holds a value other than None, so
                ' moving is allowed.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Uses the same walk as AllowMoving over DefaultableBoolean values: the first False gives
        ''' False, the first True gives True, and all Default gives True, so sorting is on unless
        ''' something turns it off.
        ''' </summary>
        Friend ReadOnly Property AllowSorting() As Boolean
            Get
                Dim colResolved As Infragistics.Win.DefaultableBoolean = Me.column.AllowSorting
                Dim setResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSet Is Nothing, Nothing, Me.ColumnSet.AllowSorting)
                Dim settingsResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.AllowSorting)

                Select Case colResolved
                    Case Infragistics.Win.DefaultableBoolean.False
                        Return False
                    Case Infragistics.Win.DefaultableBoolean.Default
                        Select Case setResolved
                            Case Infragistics.Win.DefaultableBoolean.False
                                Return False
                            Case Infragistics.Win.DefaultableBoolean.Default
                                Select Case settingsResolved
                                    Case Infragistics.Win.DefaultableBoolean.False
                                        Return False
                                    Case Infragistics.Win.DefaultableBoolean.Default
                                        Return True
                                End Select
                        End Select
                End Select

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Only the column itself is consulted here. An explicit True or False is returned as is;
        ''' Default allows the indicator only when the column's DataType is String, so an Integer
        ''' column with Default shows none.
        ''' </summary>
        Friend ReadOnly Property CanShowExpansionIndicator() As Boolean
            Get

                Dim colResolved As Infragistics.Win.DefaultableBoolean = Me.column.CanShowExpansionIndicator

                If colResolved = Win.DefaultableBoolean.False Then
                    Return False
                Else
                    If colResolved = Win.DefaultableBoolean.Default Then
                        Return Me.column.DataType Is GetType(String)
                    Else
                        Return True
                    End If
                End If

            End Get
        End Property

        ''' <summary>
        ''' Walks column, set, settings. The first False gives False, the first True gives True, and
        ''' all three Default also gives False, so text wraps only when some level asks for it.
        ''' </summary>
        Friend ReadOnly Property CellWrapText() As Boolean
            Get
                Dim colResolved As Infragistics.Win.DefaultableBoolean = Me.column.CellWrapText
                Dim setResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSet Is Nothing, Nothing, Me.ColumnSet.CellWrapText)
                Dim settingsResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.CellWrapText)

                Select Case colResolved
                    Case Infragistics.Win.DefaultableBoolean.False
                        Return False
                    Case Infragistics.Win.DefaultableBoolean.Default
                        Select Case setResolved
                            Case Infragistics.Win.DefaultableBoolean.False
                                Return False
                            Case Infragistics.Win.DefaultableBoolean.Default
                                Select Case settingsResolved
                                    Case Infragistics.Win.DefaultableBoolean.False
                                        Return False
                                    Case Infragistics.Win.DefaultableBoolean.Default
                                        ' All three levels left at Default means no wrapping,
                                        ' unlike AllowSorting where all Default means True.
                                        Return False
                                End Select
                        End Select
                End Select

                Return True
            End Get
        End Property

        ''' <summary>
        ''' The label is hidden only when the resolved position is None.
        ''' </summary>
        Friend ReadOnly Property LabelVisible() As Boolean
            Get
                Return Me.column.SettingsResolved.LabelPosition <> NodeLayoutLabelPosition.None
            End Get
        End Property

        ''' <summary>
        ''' The cell is hidden only when the resolved position is LabelOnly; any other position,
        ''' None included, leaves the cell visible.
        ''' </summary>
        Friend ReadOnly Property CellVisible() As Boolean
            Get
                Return Me.column.SettingsResolved.LabelPosition <> NodeLayoutLabelPosition.LabelOnly
            End Get
        End Property

        ''' <summary>
        ''' Header wrapping is read only from the control-level ColumnSettings. It is True only for
        ''' an explicit True; Default, False, or no control all give False. PreferredLabelSize and
        ''' GetSynchronizedColumnWidth use this to choose their width rule.
        ''' </summary>
        Friend ReadOnly Property HeaderWrapText() As Boolean
            Get
                Dim settingsResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.ColumnHeaderWrapText)
                If settingsResolved = Infragistics.Win.DefaultableBoolean.False Then
                    Return False
                Else
                    If settingsResolved = Infragistics.Win.DefaultableBoolean.Default Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' The editor comes from the first source that has one: the column's own Editor, then an
        ''' editor provided by the column's EditorControl, then the control's DefaultCellEditor.
        ''' </summary>
        Friend ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Dim columnEditor As EmbeddableEditorBase = Me.column.Editor
                Dim providesEditor As IProvidesEmbeddableEditor = TryCast(Me.column.EditorControl, IProvidesEmbeddableEditor)
                ' TryCast yields Nothing when EditorControl is absent or does not implement
                ' IProvidesEmbeddableEditor, so that branch is simply skipped.
                Dim resolvedEditor As EmbeddableEditorBase = If(columnEditor IsNot Nothing, columnEditor, If(providesEditor IsNot Nothing, providesEditor.Editor, Nothing))

                If resolvedEditor IsNot Nothing Then Return resolvedEditor
                ' Without a control there is no default cell editor, so the result is Nothing.
                If Me.Control Is Nothing Then Return Nothing
                Return Me.Control.DefaultCellEditor
            End Get
        End Property

        ''' <summary>
        ''' Format and FormatProvider come straight from the column; neither the set nor the control
        ''' level is consulted.
        ''' </summary>
        Friend ReadOnly Property Format() As String
            Get
                Return Me.column.Format
            End Get
        End Property

        Friend ReadOnly Property FormatProvider() As System.IFormatProvider
            Get
                Return Me.column.FormatProvider
            End Get
        End Property

        ''' <summary>
        ''' Returns the first non-empty null text from column, set, settings; a missing set or
        ''' settings object counts as an empty string. Example: column "" and set "(none)" gives
        ''' "(none)".
        ''' </summary>
        Friend ReadOnly Property NullText() As String
            Get
                Dim colResolved As String = Me.column.NullText
                Dim setResolved As String = (If(Me.ColumnSet IsNot Nothing, Me.ColumnSet.NullText, String.Empty))
                Dim settingsResolved As String = (If(Me.ColumnSettings IsNot Nothing, Me.ColumnSettings.NullText, String.Empty))

                ' Both Nothing and a zero-length string are treated as not set, so an empty column
                ' value never hides a set-level value.
                If Not colResolved Is Nothing AndAlso colResolved.Length > 0 Then Return colResolved
                If Not setResolved Is Nothing AndAlso setResolved.Length > 0 Then Return setResolved
                If Not settingsResolved Is Nothing AndAlso settingsResolved.Length > 0 Then Return settingsResolved
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Indicators are first ruled out when the resolved SortType is None. Otherwise the column,
        ''' set, settings walk gives False at the first False, True at the first True, and True when
        ''' all are Default.
        ''' </summary>
        Friend ReadOnly Property ShowSortIndicators() As Boolean
            Get
                ' Because SortType turns Default into Ascending, this early exit fires only when
                ' the column's SortType is explicitly None.
                If (Me.SortType = SortType.None) Then Return False

                Dim colResolved As Infragistics.Win.DefaultableBoolean = Me.column.ShowSortIndicators
                Dim setResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSet Is Nothing, Nothing, Me.ColumnSet.ShowSortIndicators)
                Dim settingsResolved As Infragistics.Win.DefaultableBoolean = If(Me.ColumnSettings Is Nothing, Nothing, Me.ColumnSettings.ShowSortIndicators)

                Select Case colResolved
                    Case Infragistics.Win.DefaultableBoolean.False
                        Return False
                    Case Infragistics.Win.DefaultableBoolean.Default
                        Select Case setResolved
                            Case Infragistics.Win.DefaultableBoolean.False
                                Return False
                            Case Infragistics.Win.DefaultableBoolean.Default
                                Select Case settingsResolved
                                    Case Infragistics.Win.DefaultableBoolean.False
                                        Return False
                                    Case Infragistics.Win.DefaultableBoolean.Default
                                        Return True
                                End Select
                        End Select
                End Select

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Only the column is consulted; Default becomes defaultSortType, which is Ascending.
        ''' </summary>
        Friend ReadOnly Property SortType() As SortType
            Get
                Dim colResolved As SortType = Me.column.SortType
                If colResolved <> SortType.Default Then
                    Return colResolved
                Else
                    Return defaultSortType
                End If
            End Get
        End Property

        ''' <summary>
        ''' A chaptered column is never reported as visible, whatever its own Visible flag holds;
        ''' VisibleIndex depends on this.
        ''' </summary>
        Public Overloads ReadOnly Property Visible() As Boolean
            Get
                If Me.column.IsChaptered Then
                    Return False
                End If
                Return Me.column.Visible
            End Get
        End Property

        ''' <summary>
        ''' The column's layout info wins unless it is Default. Then the column set's resolved
        ''' position is returned, and without a set the result is Top.
        ''' </summary>
        Friend ReadOnly Property LabelPosition() As NodeLayoutLabelPosition
            Get
                Dim columnResolved As NodeLayoutLabelPosition = Me.column.LayoutInfo.LabelPosition
                If columnResolved <> NodeLayoutLabelPosition.Default Then Return columnResolved

                ' Return the inherited value
                '
                If Not Me.ColumnSet Is Nothing Then
                    ' Delegates to the set's own resolver, so the set's own defaults apply as
                    ' well.
                    Return Me.ColumnSet.SettingsResolved.LabelPosition

                    ' Use the class default value
                    '
                Else
                    Return NodeLayoutLabelPosition.Top

                End If
            End Get
        End Property

        ''' <summary>
        ''' For Top and Bottom, both PreferredCellSize and PreferredLabelSize take their width from
        ''' GetSynchronizedColumnWidth; Left, Right and other positions size the label and the cell
        ''' independently.
        ''' </summary>
        Friend ReadOnly Property LabelDeterminesWidth() As Boolean
            Get
                Dim columnResolved As NodeLayoutLabelPosition = Me.LabelPosition
                Select Case columnResolved
                    Case NodeLayoutLabelPosition.Top, NodeLayoutLabelPosition.Bottom
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Caption text is the column's Text when it has characters, otherwise the column Key, and
        ''' an empty string when the Key is Nothing.
        ''' </summary>
        Friend ReadOnly Property Text() As String
            Get
                Dim column As String = Me.column.Text

                If (column.Length > 0) Then
                    Return column
                End If

                Dim key As String = Me.column.Key

                If (key Is Nothing) Then Return String.Empty
                Return key
            End Get
        End Property

        ''' <summary>
        ''' Starts from the column's preferred cell size and replaces each zero dimension with a
        ''' default. It then raises each dimension to MinimumCellSize, so an explicit size below the
        ''' minimum is ignored. Example: preferred width 40 with a minimum cell width of 60 gives
        ''' 60.
        ''' </summary>
        Friend ReadOnly Property PreferredCellSize() As Size
            Get
                Dim set1 As Infragistics.Win.UltraWinTree.UltraTreeColumnSet = Me.ColumnSet
                Dim cell As Size = Me.column.LayoutInfo.PreferredCellSize
                Dim label As Size = Me.PreferredLabelSize

                Dim width As Integer = cell.Width
                Dim height As Integer = cell.Height

                Dim labelSetsWidth As Boolean = Me.LabelDeterminesWidth
                ' When the label sits above or below the cell, the cell width is the label-based
                ' width plus the label's left and right insets, and any preferred cell width is
                ' ignored.
                If labelSetsWidth Then
                    Dim insets As Infragistics.Win.Layout.Insets = Me.column.LayoutInfo.LabelInsets
                    width = Me.GetSynchronizedColumnWidth(insets.Left + insets.Right)
                Else
                    ' A preferred width of zero means unset and becomes defaultCellWidth, 100.
                    If width = 0 Then width = ColumnSettingsResolved.defaultCellWidth
                End If

                ' A zero height becomes the height of one line of cell text as measured by the
                ' column's metrics.
                If height = 0 Then height = Me.column.Metrics.CellMetrics.CellTextHeight

                ' Enforced last, so it applies to the synchronized width and to the defaults too.
                Dim minSize As Size = Me.MinimumCellSize

                width = Math.Max(width, minSize.Width)
                height = Math.Max(height, minSize.Height)

                Return New Size(width, height)
            End Get
        End Property

        ''' <summary>
        ''' Builds the header label size from the layout info's preferred label size. Zero
        ''' dimensions are filled from header metrics or from defaultHeaderWidth, and auto-fit may
        ''' then override the width. With the label above or below the cell, the width is first
        ''' synchronized through GetSynchronizedColumnWidth using the cell insets.
        ''' </summary>
        Friend ReadOnly Property PreferredLabelSize() As System.Drawing.Size
            Get
                Dim set1 As Infragistics.Win.UltraWinTree.UltraTreeColumnSet = Me.ColumnSet
                Dim cell As Size = Me.column.LayoutInfo.PreferredCellSize
                Dim headersInSeparateArea As Boolean = If(set1 Is Nothing, False, set1.SettingsResolved.HeadersInSeparateArea)

                Dim label As Size = Me.column.LayoutInfo.PreferredLabelSize
                Dim wrapHeaderText As Boolean = Me.HeaderWrapText
                Dim labelSetsWidth As Boolean = Me.LabelDeterminesWidth

                Dim width As Integer = label.Width
                Dim height As Integer = label.Height
                Dim defaultHeaderSize As Size = Me.column.Metrics.HeaderMetrics.DefaultHeaderSize

                ' This path adds the cell's left and right insets, the mirror of
                ' PreferredCellSize, which adds the label insets.
                If labelSetsWidth Then
                    Dim insets As Infragistics.Win.Layout.Insets = Me.column.LayoutInfo.CellInsets
                    width = Me.GetSynchronizedColumnWidth(insets.Left + insets.Right)
                End If

                ' A wrapping header starts from the fixed 100 pixel width; otherwise it uses the
                ' width the header metrics report for its content.
                If width = 0 Then width = If(wrapHeaderText, ColumnSettingsResolved.defaultHeaderWidth, defaultHeaderSize.Width)

                If height = 0 Then
                    If wrapHeaderText Then
                        ' With wrapping on and no preferred height, the metrics compute a size for
                        ' the chosen width, and that size's width also replaces the width found so
                        ' far.
                        Dim resizedHeaderSize As Size = Me.column.Metrics.HeaderMetrics.GetHeaderSize(width)
                        width = resizedHeaderSize.Width
                        height = resizedHeaderSize.Height
                    Else
                        height = defaultHeaderSize.Height
                    End If
                End If


                ' Auto-fit is applied here only when the label does not set the width, because in
                ' the other case GetSynchronizedColumnWidth has already applied it. A result of
                ' zero or less from the layout manager leaves the width unchanged.
                If Not labelSetsWidth AndAlso Not set1 Is Nothing AndAlso Not set1.ColumnSettings Is Nothing AndAlso set1.ColumnSettings.SettingsResolved.AutoFitColumns Then

                    Dim autoFitWidth As Integer = set1.LayoutManager.GetColumnAutoFitWidth(Me.column, True)
                    width = If(autoFitWidth > 0, autoFitWidth, width)
                End If

                ' With a stacked label the width never drops below the larger of the minimum cell
                ' width and the minimum label width, so label and cell stay at least as wide as
                ' either needs.
                If labelSetsWidth Then
                    width = Math.Max(width, Me.MinimumWidth)
                End If

                Return New Size(width, height)
            End Get
        End Property

        ''' <summary>
        ''' Computes a column width shared by a label and a cell stacked vertically: the label's
        ''' preferred width, or a default when it is zero, plus the insets passed in, replaced by
        ''' the auto-fit width when auto-fit is on and gives a positive value. Example: label width
        ''' 0 with wrapping on gives 100; insets of 2 and 3 make 105; an auto-fit width of 150 then
        ''' replaces it entirely.
        ''' </summary>
        Friend Function GetSynchronizedColumnWidth(ByVal additionalInsetsWidth As Integer) As Integer

            Dim set1 As Infragistics.Win.UltraWinTree.UltraTreeColumnSet = Me.ColumnSet
            Dim cell As Size = Me.column.LayoutInfo.PreferredCellSize
            Dim label As Size = Me.column.LayoutInfo.PreferredLabelSize
            Dim wrapHeaderText As Boolean = Me.HeaderWrapText
            Dim defaultHeaderSize As Size = Me.column.Metrics.HeaderMetrics.DefaultHeaderSize


            Dim width As Integer = label.Width
            Dim height As Integer = label.Height

            ' Uses the same zero-width rule as PreferredLabelSize, so both callers start from the
            ' same base width.
            If width = 0 Then width = If(wrapHeaderText, ColumnSettingsResolved.defaultHeaderWidth, defaultHeaderSize.Width)

            ' The insets are added before the auto-fit check, so a positive auto-fit width
            ' replaces them along with the base width.
            width = width + additionalInsetsWidth

            ' Auto-fit is read from the set's ColumnSettings; with no set, or a set without
            ' settings, the width stays as computed.
            If Not set1 Is Nothing AndAlso Not set1.ColumnSettings Is Nothing AndAlso set1.ColumnSettings.SettingsResolved.AutoFitColumns Then

                Dim autoFitWidth As Integer = set1.LayoutManager.GetColumnAutoFitWidth(Me.column, True)

                width = If(autoFitWidth > 0, autoFitWidth, width)
            End If

            Return width
        End Function

        ''' <summary>
        ''' Any layout minimum of zero or less falls back: the width to the shared
        ''' HeaderMetrics.minimumColumnWidth, the height to one line of cell text.
        ''' </summary>
        Friend ReadOnly Property MinimumCellSize() As Size
            Get
                Dim resolved As Size = Me.column.LayoutInfo.MinimumCellSize
                Dim width As Integer = If(resolved.Width > 0, resolved.Width, HeaderMetrics.minimumColumnWidth)
                Dim height As Integer = If(resolved.Height > 0, resolved.Height, Me.column.Metrics.CellMetrics.CellTextHeight)
                Return New Size(width, height)
            End Get
        End Property

        ''' <summary>
        ''' Uses the same fallback rule as MinimumCellSize, but the height defaults to the metrics'
        ''' default header height.
        ''' </summary>
        Friend ReadOnly Property MinimumLabelSize() As Size
            Get
                Dim resolved As Size = Me.column.LayoutInfo.MinimumLabelSize
                Dim width As Integer = If(resolved.Width > 0, resolved.Width, HeaderMetrics.minimumColumnWidth)
                Dim height As Integer = If(resolved.Height > 0, resolved.Height, Me.column.Metrics.HeaderMetrics.DefaultHeaderSize.Height)
                Return New Size(width, height)
            End Get
        End Property

        ''' <summary>
        ''' The larger of the two minimum widths, used by PreferredLabelSize so that a stacked label
        ''' and its cell stay at least as wide as either needs.
        ''' </summary>
        Friend ReadOnly Property MinimumWidth() As Integer
            Get
                Dim cellWidth As Integer = Me.MinimumCellSize.Width
                Dim labelWidth As Integer = Me.MinimumLabelSize.Width
                Return Math.Max(cellWidth, labelWidth)
            End Get
        End Property

        ''' <summary>
        ''' The column set's size wins unless it is Size.Empty. Otherwise the control's settings are
        ''' used, or ColumnSettingsUltimateDefaults when the column has no control. The column
        ''' itself has no value here.
        ''' </summary>
        Friend ReadOnly Property ColumnHeaderImageSize() As Size
            Get
                Dim set1 As Size = If(Me.ColumnSet Is Nothing, Size.Empty, Me.ColumnSet.ColumnHeaderImageSize)
                Dim settingsSize As Size = If(Me.ColumnSettings Is Nothing, ColumnSettingsUltimateDefaults.ColumnHeaderImageSize, Me.ColumnSettings.ColumnHeaderImageSize)

                If set1 <> Size.Empty Then Return set1
                Return settingsSize
            End Get
        End Property


        ''' <summary>
        ''' Resolves from the set, then the settings, then view style. When the column has no
        ''' control, the settings value is already Solid, so the Outlook Express check below is
        ''' reached only when control settings exist and are Default.
        ''' </summary>
        Friend ReadOnly Property BorderStyleCell() As UIElementBorderStyle
            Get
                Dim set1 As UIElementBorderStyle = If(Me.ColumnSet Is Nothing, UIElementBorderStyle.Default, Me.ColumnSet.BorderStyleCell)
                Dim settings As UIElementBorderStyle = If(Me.ColumnSettings Is Nothing, UIElementBorderStyle.Solid, Me.ColumnSettings.BorderStyleCell)

                If set1 <> UIElementBorderStyle.Default Then Return set1
                If settings <> UIElementBorderStyle.Default Then Return settings

                Dim tree As UltraTree = Me.Control
                ' In the Outlook Express view style, cells left at Default get no border; every
                ' other case falls back to Solid.
                If (tree IsNot Nothing) AndAlso tree.IsViewStyleOutlookExpress Then
                    Return UIElementBorderStyle.None
                End If

                Return UIElementBorderStyle.Solid
            End Get
        End Property

        ''' <summary>
        ''' Set, then settings, with RaisedSoft used both when there is no control and when
        ''' everything is Default.
        ''' </summary>
        Friend ReadOnly Property BorderStyleColumnHeader() As UIElementBorderStyle
            Get
                Dim set1 As UIElementBorderStyle = If(Me.ColumnSet Is Nothing, UIElementBorderStyle.Default, Me.ColumnSet.BorderStyleColumnHeader)
                Dim settings As UIElementBorderStyle = If(Me.ColumnSettings Is Nothing, UIElementBorderStyle.RaisedSoft, Me.ColumnSettings.BorderStyleColumnHeader)

                If set1 <> UIElementBorderStyle.Default Then Return set1
                If settings <> UIElementBorderStyle.Default Then Return settings

                Return UIElementBorderStyle.RaisedSoft
            End Get
        End Property

        ''' <summary>
        ''' Gives -1 for a column without a set or one that Visible reports hidden, chaptered
        ''' columns included; otherwise the position within the set's VisibleColumns.
        ''' </summary>
        Friend ReadOnly Property VisibleIndex() As Integer
            Get
                If Me.ColumnSet Is Nothing OrElse Not Me.Visible Then Return -1
                Return Me.ColumnSet.VisibleColumns.IndexOf(Me.column)
            End Get
        End Property

        ''' <summary>
        ''' Like the label version below, this skips the column level and ends at None, so span
        ''' resizing is off unless the set or the control enables it.
        ''' </summary>
        Friend ReadOnly Property AllowCellSpanSizing() As GridBagLayoutAllowSpanSizing
            Get
                Dim set1 As GridBagLayoutAllowSpanSizing = If(Me.ColumnSet Is Nothing, GridBagLayoutAllowSpanSizing.Default, Me.ColumnSet.AllowCellSpanSizing)
                Dim settings As GridBagLayoutAllowSpanSizing = If(Me.ColumnSettings Is Nothing, GridBagLayoutAllowSpanSizing.Default, Me.ColumnSettings.AllowCellSpanSizing)
                If set1 <> GridBagLayoutAllowSpanSizing.Default Then Return set1
                If settings <> GridBagLayoutAllowSpanSizing.Default Then Return settings
                Return GridBagLayoutAllowSpanSizing.None
            End Get
        End Property

        Friend ReadOnly Property AllowLabelSpanSizing() As GridBagLayoutAllowSpanSizing
            Get
                Dim set1 As GridBagLayoutAllowSpanSizing = If(Me.ColumnSet Is Nothing, GridBagLayoutAllowSpanSizing.Default, Me.ColumnSet.AllowLabelSpanSizing)
                Dim settings As GridBagLayoutAllowSpanSizing = If(Me.ColumnSettings Is Nothing, GridBagLayoutAllowSpanSizing.Default, Me.ColumnSettings.AllowLabelSpanSizing)
                If set1 <> GridBagLayoutAllowSpanSizing.Default Then Return set1
                If settings <> GridBagLayoutAllowSpanSizing.Default Then Return settings
                Return GridBagLayoutAllowSpanSizing.None
            End Get
        End Property

        ''' <summary>
        ''' WindowsXPCommand is the fallback both without a control and when all levels are Default;
        ''' ResolveColumnHeaderAppearanceUltimateDefaults uses this value to pick its header
        ''' colours.
        ''' </summary>
        Friend ReadOnly Property HeaderStyle() As HeaderStyle
            Get
                Dim colSet As HeaderStyle = If(Me.ColumnSet Is Nothing, HeaderStyle.Default, Me.ColumnSet.HeaderStyle)
                Dim colSettings As HeaderStyle = If(Me.ColumnSettings Is Nothing, HeaderStyle.WindowsXPCommand, Me.ColumnSettings.HeaderStyle)

                If colSet <> HeaderStyle.Default Then Return colSet
                If colSettings <> HeaderStyle.Default Then Return colSettings

                Return HeaderStyle.WindowsXPCommand
            End Get
        End Property

        ''' <summary>
        ''' Column, then set, then settings, with VisibleNodes when all are Default or missing.
        ''' </summary>
        Friend ReadOnly Property AutoSizeMode() As ColumnAutoSizeMode
            Get
                Dim col As ColumnAutoSizeMode = Me.column.AutoSizeMode
                Dim colSet As ColumnAutoSizeMode = If(Me.ColumnSet Is Nothing, ColumnAutoSizeMode.Default, Me.ColumnSet.ColumnAutoSizeMode)
                Dim colSettings As ColumnAutoSizeMode = If(Me.ColumnSettings Is Nothing, ColumnAutoSizeMode.Default, Me.ColumnSettings.ColumnAutoSizeMode)

                If col <> ColumnAutoSizeMode.Default Then Return col
                If colSet <> ColumnAutoSizeMode.Default Then Return colSet
                If colSettings <> ColumnAutoSizeMode.Default Then Return colSettings

                Return ColumnAutoSizeMode.VisibleNodes
            End Get
        End Property

        ''' <summary>
        ''' Resolves a cell appearance with no node, so only the column, set, settings and default
        ''' sources take part.
        ''' </summary>
        Friend Sub ResolveCellAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim node As UltraTreeNode = Nothing
            Me.ResolveCellAppearance(node, appData, requestedProps)
        End Sub

        ''' <summary>
        ''' Fills appData from the most specific source to the most general: the cell's own
        ''' appearance, then the node's active, selected and expanded appearances, then column,
        ''' column set and control settings cell appearances, then the node's override chain, and
        ''' finally hard-coded defaults. Splitting the node work into two calls gives node state a
        ''' higher rank than the column sources and the node overrides a lower one.
        ''' </summary>
        Friend Sub ResolveCellAppearance(ByVal node As UltraTreeNode, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If Not node Is Nothing Then

                ' The cell is looked up only when HasCell says it exists, so resolving an
                ' appearance does not access a cell the node has not got.
                Dim cell As UltraTreeNodeCell = If(node.Cells.HasCell(Me.column), node.Cells.Item(Me.column), Nothing)

                If Not cell Is Nothing Then
                    If cell.HasAppearance Then
                        cell.Appearance.MergeData(appData, requestedProps)
                    End If
                End If

                ' Apply some node-level inheritance
                '
                Me.ResolveCellAppearanceForNodeAppearances(node, appData, requestedProps, True)

            End If


            ' Merges are skipped unless the appearance has at least one requested property set,
            ' which avoids touching appearances that have nothing to contribute.
            If Me.column.HasCellAppearance AndAlso Me.column.CellAppearance.HavePropertiesBeenSet(requestedProps) Then

                Me.column.CellAppearance.MergeData(appData, requestedProps)
            End If


            Dim set1 As UltraTreeColumnSet = Me.ColumnSet
            If Not set1 Is Nothing AndAlso set1.HasCellAppearance AndAlso set1.CellAppearance.HavePropertiesBeenSet(requestedProps) Then


                set1.CellAppearance.MergeData(appData, requestedProps)
            End If


            Dim settings As UltraTreeColumnSettings = Me.ColumnSettings
            If Not settings Is Nothing AndAlso settings.HasCellAppearance AndAlso settings.CellAppearance.HavePropertiesBeenSet(requestedProps) Then


                settings.CellAppearance.MergeData(appData, requestedProps)
            End If


            ' The second node pass takes the node's plain NodeAppearance overrides, so colours set
            ' on the node, its child collection, its level or the whole control rank below any
            ' column-level cell appearance.
            If Not node Is Nothing Then

                ' Apply some node-level inheritance
                '
                Me.ResolveCellAppearanceForNodeAppearances(node, appData, requestedProps, False)

            End If

            ' Runs last so it fills only what every earlier source left unset, which the
            ' HasPropertyBeenSet checks in that helper ensure.
            Me.ResolveCellAppearanceUltimateDefaults(appData, requestedProps)
        End Sub

        ''' <summary>
        ''' Merges node appearances into a cell's appearance, limited to twelve colour, alpha,
        ''' gradient, hatch and font flags. With applyStateSpecificAppearances True it merges the
        ''' active, selected and expanded node appearances; with False it merges the node,
        ''' child-collection, level and control overrides. Alignment, trimming and cursor are never
        ''' taken from a node.
        ''' </summary>
        Private Sub ResolveCellAppearanceForNodeAppearances(ByVal node As UltraTreeNode, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal applyStateSpecificAppearances As Boolean)
            If Not node Is Nothing Then
                Dim tree As UltraTree = node.Control

                ' nodeProps is the part of requestedProps that node appearances may supply; it is
                ' passed to every merge call below in place of requestedProps.
                Dim nodeProps As AppearancePropFlags = 0

                ' Create some local AppearanceProp variables so we can only check for those
                ' when resolving the node level appearances.
                '
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackColor)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackColor2)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackColorAlpha)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackColorDisabled)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackColorDisabled2)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackGradientAlignment)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackGradientStyle)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.BackHatchStyle)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.ForeColor)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.ForeColorDisabled)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.ForegroundAlpha)
                nodeProps = nodeProps Or (requestedProps And AppearancePropFlags.FontData)

                ' Each applicable state is merged in turn, active first, then selected, then
                ' expanded, so a node that is active, selected and expanded takes all three in
                ' that order.
                If applyStateSpecificAppearances Then

                    ' Active Nodes
                    '
                    If node.IsActive Then
                        node.ResolveActiveNodeAppearance(appData, nodeProps)
                    End If

                    ' Selected Node
                    '
                    Dim isSelected As Boolean = node.Selected AndAlso Not tree Is Nothing AndAlso (Not tree.HideSelection OrElse tree.ContainsFocus)
                    ' A selected node shows its selected appearance only while the tree exists and
                    ' either keeps the selection visible or has focus; with HideSelection on and
                    ' focus elsewhere it looks unselected.
                    If isSelected Then
                        node.ResolveSelectedNodeAppearance(appData, nodeProps)
                    End If

                    ' Expanded Node
                    '
                    If node.Expanded Then
                        node.ResolveExpandedNodeAppearance(appData, nodeProps)
                    End If

                Else

                    ' Overrides go from narrowest to widest: the node, then its child collection,
                    ' then its level on the control, then the control as a whole.
                    If node.HasOverride AndAlso node.Override.HasNodeAppearance Then
                        node.Override.NodeAppearance.MergeData(appData, nodeProps)
                    End If

                    If node.HasNodes AndAlso node.Nodes.HasOverride AndAlso node.Nodes.Override.HasNodeAppearance Then
                        node.Nodes.Override.NodeAppearance.MergeData(appData, nodeProps)
                    End If

                    Dim controlTree As UltraTree = node.Control
                    If Not controlTree Is Nothing Then

                        ' Level overrides are indexed by node.Level and read only after
                        ' HasNodeLevelOverride confirms one exists for that level.
                        If controlTree.HasNodeLevelOverride(node.Level) AndAlso controlTree.NodeLevelOverrides(node.Level).HasNodeAppearance Then
                            controlTree.NodeLevelOverrides(node.Level).NodeAppearance.MergeData(appData, nodeProps)
                        End If

                        If controlTree.HasOverride AndAlso controlTree.Override.HasNodeAppearance Then
                            controlTree.Override.NodeAppearance.MergeData(appData, nodeProps)
                        End If
                    End If

                End If

                ' BackColor
                '
                If (nodeProps And AppearancePropFlags.BackColor) = 0 Then
                    ' A node flag that was requested but is no longer in nodeProps, because a call
                    ' above took it out, is removed from requestedProps too, so later sources do
                    ' not resolve it again. Flags outside the twelve are not touched.
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackColor)
                End If

                ' BackColor2
                '
                If (nodeProps And AppearancePropFlags.BackColor2) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackColor2)
                End If

                ' BackColorAlpha
                '
                If (nodeProps And AppearancePropFlags.BackColorAlpha) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackColorAlpha)
                End If

                ' BackColorDisabled
                '
                If (nodeProps And AppearancePropFlags.BackColorDisabled) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackColorDisabled)
                End If

                ' BackColorDisabled2
                '
                If (nodeProps And AppearancePropFlags.BackColorDisabled2) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackColorDisabled2)
                End If

                ' BackGradientAlignment
                '
                If (nodeProps And AppearancePropFlags.BackGradientAlignment) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackGradientAlignment)
                End If

                ' BackGradientStyle
                '
                If (nodeProps And AppearancePropFlags.BackGradientStyle) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackGradientStyle)
                End If

                ' BackHatchStyle
                '
                If (nodeProps And AppearancePropFlags.BackHatchStyle) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.BackHatchStyle)
                End If

                ' ForeColor
                '
                If (nodeProps And AppearancePropFlags.ForeColor) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.ForeColor)
                End If

                ' ForeColorDisabled
                '
                If (nodeProps And AppearancePropFlags.ForeColorDisabled) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.ForeColorDisabled)
                End If

                ' ForegroundAlpha
                '
                If (nodeProps And AppearancePropFlags.ForegroundAlpha) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.ForegroundAlpha)
                End If

                ' FontData
                '
                If (nodeProps And AppearancePropFlags.FontData) = 0 Then
                    requestedProps = (requestedProps And Not AppearancePropFlags.FontData)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Helper method used to resolve the known default values.
        ''' </summary>
        ''' <param name="appData">The data structure to be populated</param>
        ''' <param name="requestedProps">The requested properties.</param>
        ''' <remarks>This method removes the resolved properties from the requestedProps flag.</remarks>
        Private Sub ResolveCellAppearanceUltimateDefaults(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Dim column As UltraTreeNodeColumn = Me.column
            Dim propToCheck As AppearancePropFlags = 0

            ' BackColor
            '
            propToCheck = AppearancePropFlags.BackColor
            ' Each default applies only when the property is still requested and appData has no
            ' value for it, and is then removed from requestedProps. The other defaults below
            ' follow the same pattern.
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.BackColor = ColumnSettingsResolved.defaultCellBackColor
                requestedProps = requestedProps And Not propToCheck
            End If

            ' ForeColor
            '
            propToCheck = AppearancePropFlags.ForeColor
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.ForeColor = ColumnSettingsResolved.defaultCellForeColor
                requestedProps = requestedProps And Not propToCheck
            End If

            ' TextHAlign
            '
            propToCheck = AppearancePropFlags.TextHAlign
            ' Text defaults to left alignment. Columns without a ValueList whose DataType is
            ' Decimal, Double, Short, Integer, Long, Single or SByte align right. Example: an
            ' Integer column gives Right, but an Integer column with a ValueList or a String
            ' column gives Left.
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then

                Dim textHAlign As HAlign = HAlign.Left
                Dim columnType As System.Type = column.DataType

                If column.ValueList Is Nothing Then
                    If columnType Is GetType(Decimal) _
                    OrElse columnType Is GetType(Double) _
                    OrElse columnType Is GetType(Short) _
                    OrElse columnType Is GetType(Integer) _
                    OrElse columnType Is GetType(Long) _
                    OrElse columnType Is GetType(Single) _
                    OrElse columnType Is GetType(SByte) Then


                        textHAlign = HAlign.Right
                    End If
                End If

                ' Assigned even when Left, so TextHAlign always leaves this method resolved.
                appData.TextHAlign = textHAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' TextVAlign
            '
            propToCheck = AppearancePropFlags.TextVAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.TextVAlign = ColumnSettingsResolved.defaultCellTextVAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' ImageHAlign
            '
            propToCheck = AppearancePropFlags.ImageHAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.ImageHAlign = defaultImageHAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' ImageVAlign
            '
            propToCheck = AppearancePropFlags.ImageVAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.ImageVAlign = defaultImageVAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' TextTrimming
            '
            propToCheck = AppearancePropFlags.TextTrimming
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.TextTrimming = defaultTextTrimming
                requestedProps = requestedProps And Not propToCheck
            End If

            ' Cursor
            '
            propToCheck = AppearancePropFlags.Cursor
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.Cursor = defaultCursor
                requestedProps = requestedProps And Not propToCheck
            End If
        End Sub

        ''' <summary>
        ''' Header appearance is merged from column, then set, then control settings, each only when
        ''' it has a requested property set, and then the header defaults fill the rest. Unlike
        ''' cells, no node sources are involved.
        ''' </summary>
        Friend Sub ResolveColumnHeaderAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If Me.column.HasHeaderAppearance AndAlso Me.column.HeaderAppearance.HavePropertiesBeenSet(requestedProps) Then


                Me.column.HeaderAppearance.MergeData(appData, requestedProps)
            End If


            Dim set1 As UltraTreeColumnSet = Me.ColumnSet
            If Not set1 Is Nothing AndAlso set1.HasColumnHeaderAppearance AndAlso set1.ColumnHeaderAppearance.HavePropertiesBeenSet(requestedProps) Then


                set1.ColumnHeaderAppearance.MergeData(appData, requestedProps)
            End If


            Dim settings As UltraTreeColumnSettings = Me.ColumnSettings
            If Not settings Is Nothing AndAlso settings.HasColumnHeaderAppearance AndAlso settings.ColumnHeaderAppearance.HavePropertiesBeenSet(requestedProps) Then


                settings.ColumnHeaderAppearance.MergeData(appData, requestedProps)
            End If

            ' Runs last so the header defaults fill only properties that no appearance above
            ' supplied.
            Me.ResolveColumnHeaderAppearanceUltimateDefaults(appData, requestedProps)
        End Sub

        ''' <summary>
        ''' Helper method used to resolve the known default values.
        ''' </summary>
        ''' <param name="appData">The data structure to be populated</param>
        ''' <param name="requestedProps">The requested properties.</param>
        ''' <remarks>This method removes the resolved properties from the requestedProps flag.</remarks>
        Private Sub ResolveColumnHeaderAppearanceUltimateDefaults(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' At the control level, there are two default color schemes for controls that have
            ' column headers, the first being when the header style prop is setup to show XP style
            ' headers and the second being when it is showing regular style headers. In these
            ' two cases, depending on which type of style we are working with, we'll have to
            ' change which colors we're setting.
            '
            Dim xpCommand As Boolean = (Me.HeaderStyle = HeaderStyle.WindowsXPCommand)

            ' In the XP command style, BackColor below is ControlLightLight and BackColor2 and a
            ' vertical gradient are added. In other styles BackColor is
            ' defaultColumnHeaderBackColor and BackColor2 and the gradient style are left
            ' unresolved.
            Dim propToCheck As AppearancePropFlags = 0

            ' BackColor
            '
            propToCheck = AppearancePropFlags.BackColor
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                Dim backColor As System.Drawing.Color = If(xpCommand, SystemColors.ControlLightLight, defaultColumnHeaderBackColor)
                appData.BackColor = backColor
                requestedProps = requestedProps And Not propToCheck
            End If

            ' BackColor2
            '
            If xpCommand Then
                ' This and the gradient style are defaulted only for the XP command header; in
                ' other styles both flags stay in requestedProps.
                propToCheck = AppearancePropFlags.BackColor2
                If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                    appData.BackColor2 = SystemColors.Control
                    requestedProps = requestedProps And Not propToCheck
                End If
            End If

            ' BackGradientStyle
            '
            If xpCommand Then
                propToCheck = AppearancePropFlags.BackGradientStyle
                If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                    appData.BackGradientStyle = GradientStyle.Vertical
                    requestedProps = requestedProps And Not propToCheck
                End If
            End If

            ' ForeColor
            '
            propToCheck = AppearancePropFlags.ForeColor
            ' The remaining defaults apply whatever the header style.
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.ForeColor = defaultColumnHeaderForeColor
                requestedProps = requestedProps And Not propToCheck
            End If

            ' TextHAlign
            '
            propToCheck = AppearancePropFlags.TextHAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.TextHAlign = ColumnSettingsResolved.defaultColumnHeaderTextHAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' TextVAlign
            '
            propToCheck = AppearancePropFlags.TextVAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.TextVAlign = ColumnSettingsResolved.defaultColumnHeaderTextVAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' ImageHAlign
            '
            propToCheck = AppearancePropFlags.ImageHAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.ImageHAlign = defaultImageHAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' ImageVAlign
            '
            propToCheck = AppearancePropFlags.ImageVAlign
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.ImageVAlign = defaultImageVAlign
                requestedProps = requestedProps And Not propToCheck
            End If

            ' TextTrimming
            '
            propToCheck = AppearancePropFlags.TextTrimming
            If ((requestedProps And propToCheck) = propToCheck) AndAlso Not appData.HasPropertyBeenSet(propToCheck) Then
                appData.TextTrimming = defaultTextTrimming
                requestedProps = requestedProps And Not propToCheck
            End If

        End Sub

        ''' <summary>
        ''' A cell's own editor wins, then an editor supplied by the cell's EditorControl. With no
        ''' cell, or neither set on it, the column-level resolution in Editor applies.
        ''' </summary>
        Friend Function GetEditor(ByVal cell As UltraTreeNodeCell) As EmbeddableEditorBase

            If Not cell Is Nothing Then
                If cell.Editor IsNot Nothing Then Return cell.Editor
                If cell.EditorControl IsNot Nothing Then
                    Dim providesEditor As IProvidesEmbeddableEditor = TryCast(cell.EditorControl, IProvidesEmbeddableEditor)
                    Return providesEditor.Editor
                End If
            End If

            ' Falls back to column, then editor control, then the control's default cell editor,
            ' and may still be Nothing.
            Return Me.Editor
        End Function

#Region "Private Constants"

        ''' <summary>
        ''' Header background used only when the resolved HeaderStyle is not WindowsXPCommand.
        ''' </summary>
        Private Shared ReadOnly defaultColumnHeaderBackColor As Color = SystemColors.Control
        Private Shared ReadOnly defaultColumnHeaderForeColor As Color = SystemColors.WindowText
        Private Shared ReadOnly defaultCellBackColor As Color = SystemColors.Window
        Private Shared ReadOnly defaultCellForeColor As Color = SystemColors.WindowText
        ''' <summary>
        ''' System colours and cursors are reference or structure values held in Shared ReadOnly
        ''' fields rather than constants, since Visual Basic constants cannot hold them.
        ''' </summary>
        Private Shared ReadOnly defaultCursor As Cursor = Cursors.Default

        Private Const defaultColumnHeaderTextHAlign As Infragistics.Win.HAlign = HAlign.Center
        Private Const defaultColumnHeaderTextVAlign As Infragistics.Win.VAlign = VAlign.Middle
        Private Const defaultImageHAlign As Infragistics.Win.HAlign = HAlign.Left
        Private Const defaultImageVAlign As Infragistics.Win.VAlign = VAlign.Middle

        Private Const defaultTextTrimming As Infragistics.Win.TextTrimming = TextTrimming.EllipsisWord
        ''' <summary>
        ''' Used by SortType whenever the column's sort type is Default, which keeps
        ''' ShowSortIndicators from being blocked by a None sort type.
        ''' </summary>
        Private Const defaultSortType As Infragistics.Win.UltraWinTree.SortType = SortType.Ascending
        ''' <summary>
        ''' Cell text sits at the top by default, while header text is centred vertically.
        ''' </summary>
        Private Const defaultCellTextVAlign As Infragistics.Win.VAlign = VAlign.Top

        ''' <summary>
        ''' Friend, so it is visible outside this class; here it is the cell width used when the
        ''' preferred width is zero and the label does not set the width.
        ''' </summary>
        Friend Const defaultCellWidth As Integer = 100
        ''' <summary>
        ''' Header width used when header wrapping is on and no preferred label width is set;
        ''' without wrapping the metrics' default header width is used.
        ''' </summary>
        Friend Const defaultHeaderWidth As Integer = 100

#End Region 'Private Constants
#Region "Member Variables"

        ''' <summary>
        ''' The single column all resolution reads from; it is set once in the constructor.
        ''' </summary>
        Private column As UltraTreeNodeColumn = Nothing

#End Region 'Member Variables
    End Class

End Namespace
