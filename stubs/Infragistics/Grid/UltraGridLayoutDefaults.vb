' Members of UltraGridLayout (Infragistics' UltraWinGrid/UltraGridLayout*.vb) that its bands and columns use but that no file of
' the code base holds: the layout-wide defaults of the override settings, in the pattern of the ones it has
' (CardSpacingDefault and the like): the layout's override when it sets the value, else a built-in value.

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout

        Friend ReadOnly Property AllowAddNewDefault() As AllowAddNew
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowAddNew() Then
                    Return Me.overrideObj.AllowAddNew
                End If
                Return AllowAddNew.No
            End Get
        End Property

        Friend ReadOnly Property AllowColMovingDefault() As AllowColMoving
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColMoving() Then
                    Return Me.overrideObj.AllowColMoving
                End If
                Return AllowColMoving.WithinBand
            End Get
        End Property

        Friend ReadOnly Property AllowColSizingDefault() As AllowColSizing
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColSizing() Then
                    Return Me.overrideObj.AllowColSizing
                End If
                Return AllowColSizing.Free
            End Get
        End Property

        Friend ReadOnly Property AllowColSwappingDefault() As AllowColSwapping
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColSwapping() Then
                    Return Me.overrideObj.AllowColSwapping
                End If
                Return AllowColSwapping.NotAllowed
            End Get
        End Property

        Friend ReadOnly Property AllowDeleteDefault() As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowDelete() Then
                    Return Me.overrideObj.AllowDelete
                End If
                Return DefaultableBoolean.True
            End Get
        End Property

        Friend ReadOnly Property AllowGroupByDefault() As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupBy() Then
                    Return Me.overrideObj.AllowGroupBy
                End If
                Return DefaultableBoolean.True
            End Get
        End Property

        Friend ReadOnly Property AllowGroupMovingDefault() As AllowGroupMoving
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupMoving() Then
                    Return Me.overrideObj.AllowGroupMoving
                End If
                Return AllowGroupMoving.WithinBand
            End Get
        End Property

        Friend ReadOnly Property AllowGroupSwappingDefault() As AllowGroupSwapping
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupSwapping() Then
                    Return Me.overrideObj.AllowGroupSwapping
                End If
                Return AllowGroupSwapping.NotAllowed
            End Get
        End Property

        Friend ReadOnly Property AllowRowSummariesDefault() As AllowRowSummaries
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowRowSummaries() Then
                    Return Me.overrideObj.AllowRowSummaries
                End If
                Return AllowRowSummaries.False
            End Get
        End Property

        Friend ReadOnly Property AllowUpdateDefault() As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowUpdate() Then
                    Return Me.overrideObj.AllowUpdate
                End If
                Return DefaultableBoolean.True
            End Get
        End Property

        Friend ReadOnly Property BorderStyleHeaderDefault() As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleHeader() Then
                    Return Me.overrideObj.BorderStyleHeader
                End If
                Return UIElementBorderStyle.RaisedSoft
            End Get
        End Property

        Friend ReadOnly Property BorderStyleCardAreaDefault() As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleCardArea() Then
                    Return Me.overrideObj.BorderStyleCardArea
                End If
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Friend ReadOnly Property BorderStyleRowDefault() As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleRow() Then
                    Return Me.overrideObj.BorderStyleRow
                End If
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Friend ReadOnly Property BorderStyleSummaryFooterDefault() As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryFooter() Then
                    Return Me.overrideObj.BorderStyleSummaryFooter
                End If
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Friend ReadOnly Property BorderStyleSummaryFooterCaptionDefault() As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryFooterCaption() Then
                    Return Me.overrideObj.BorderStyleSummaryFooterCaption
                End If
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Friend ReadOnly Property BorderStyleSummaryValueDefault() As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryValue() Then
                    Return Me.overrideObj.BorderStyleSummaryValue
                End If
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Friend ReadOnly Property CellClickActionDefault() As CellClickAction
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellClickAction() Then
                    Return Me.overrideObj.CellClickAction
                End If
                Return CellClickAction.Edit
            End Get
        End Property

        Friend ReadOnly Property CellMultiLineDefault() As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellMultiLine() Then
                    Return Me.overrideObj.CellMultiLine
                End If
                Return DefaultableBoolean.False
            End Get
        End Property

        Friend ReadOnly Property CellPaddingDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellPadding() Then
                    Return Me.overrideObj.CellPadding
                End If
                Return 0
            End Get
        End Property

        Friend ReadOnly Property ColumnAutoSizeModeDefault() As ColumnAutoSizeMode
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeColumnAutoSizeMode() Then
                    Return Me.overrideObj.ColumnAutoSizeMode
                End If
                Return ColumnAutoSizeMode.AllRowsInBand
            End Get
        End Property

        Friend ReadOnly Property GroupByRowDescriptionMaskDefault() As String
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowDescriptionMask() Then
                    Return Me.overrideObj.GroupByRowDescriptionMask
                End If
                Return "[caption]: [value] ([count])"
            End Get
        End Property

        Friend ReadOnly Property GroupByRowPaddingDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowPadding() Then
                    Return Me.overrideObj.GroupByRowPadding
                End If
                Return 0
            End Get
        End Property

        Friend ReadOnly Property RowFilterActionDefault() As RowFilterAction
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowFilterAction() Then
                    Return Me.overrideObj.RowFilterAction
                End If
                Return RowFilterAction.HideFilteredOutRows
            End Get
        End Property

        Friend ReadOnly Property RowFilterModeDefault() As RowFilterMode
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowFilterMode() Then
                    Return Me.overrideObj.RowFilterMode
                End If
                Return RowFilterMode.AllRowsInBand
            End Get
        End Property

        Friend Function GetBorderStyleCellDefault(ByVal band As UltraGridBand) As UIElementBorderStyle
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleCell() Then Return Me.overrideObj.BorderStyleCell
            Return UIElementBorderStyle.Solid
        End Function

        Friend Function GetCellSpacingDefault(ByVal band As UltraGridBand) As Integer
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellSpacing() Then Return Me.overrideObj.CellSpacing
            Return 0
        End Function

        Friend Function GetGroupByColumnsHiddenDefault(ByVal band As UltraGridBand) As DefaultableBoolean
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByColumnsHidden() Then Return Me.overrideObj.GroupByColumnsHidden
            Return DefaultableBoolean.True
        End Function

    End Class

End Namespace
