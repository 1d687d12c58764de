Namespace Infragistics.Win.UltraWinGrid

#Region "ViewStyleVertical Class"

    ''' <summary>
    ''' Derived from the ViewStyleBase class. Implements the actual layout for the
    ''' vertical view style.
    ''' </summary>
    Friend Class ViewStyleVertical
        Inherits ViewStyleMultiBase

#Region "Constructor"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="layout">
        ''' The layout object that owns this style object.
        ''' </param>
        Friend Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub 'New


#End Region 'Constructor

#Region "Overrides"

#Region "HasFixedHeaders"

        ''' <summary>
        ''' The vertical style never shows fixed headers. Each band's header is drawn with its rows,
        ''' through the HasHeader flag set while rows are oriented.
        ''' </summary>
        Friend Overrides ReadOnly Property HasFixedHeaders() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region 'HasFixedHeaders

#Region "RecreateHeaderList"

        ''' <summary>
        ''' Rebuilds the header list of the column scroll region from scratch. Returns True when any
        ''' AddBandHeaders call reported that a range was added.
        ''' </summary>
        Friend Overrides Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean
            csr.VisibleHeaders.InternalClear()

            ' If the layout is empty then there is nothing to do, just return false. 
            '
            If csr.Layout.Bands.Count < 1 Then
                Return False
            End If

            Dim rangeAdded As Boolean = False
            Dim presentationWidth As Integer = csr.Extent
            Dim scrollPosition As Integer = csr.Position
            Dim origin As Integer
            Dim extent As Integer

            ' The extent is tested as a closed range. A band ending exactly at scrollPosition
            ' still counts as visible.
            For i As Integer = 0 To csr.Layout.Bands.Count - 1
                Dim band As UltraGridBand = csr.Layout.Bands(i)
                origin = csr.GetBandOrigin(band)
                extent = csr.GetBandExtent(band)

                If Not band.UseFixedHeaders Then
                    ' Bands that don't use fixed headers only add their headers when
                    ' the band is within the visible area of the csr.
                    '
                    If band.HiddenResolved OrElse origin + extent < scrollPosition Then
                        Continue For
                    End If

                    ' Bands past the visible area are skipped.
                    '
                    If origin > scrollPosition + presentationWidth Then
                        ' Only this band is skipped; later bands are still checked.
                        Continue For
                    End If
                ElseIf band.HiddenResolved Then
                    Continue For
                End If

                ' rangeAdded is on the right of OrElse so AddBandHeaders still runs for every band
                ' after a range has been added.
                rangeAdded = Me.AddBandHeaders(csr, band) OrElse rangeAdded
            Next

            ' Call the AfterHeaderListCreated event of the csr
            ' to allow them to set the indexes and metrics of the
            ' exclusive items.
            '
            OnAfterHeaderListCreated(csr)

            Return rangeAdded
        End Function 'RecreateHeaderList

#End Region 'RecreateHeaderList

#Region "AdjustBandOrigin"

        ''' <summary>
        ''' priorBand is ignored here. A child band starts right after its parent's pre-row area,
        ''' for example parent origin 20 and PreRowAreaExtent 40 give 60. Root bands start at 0.
        ''' </summary>
        Friend Overrides Sub AdjustBandOrigin(ByVal band As UltraGridBand, ByVal priorBand As UltraGridBand, ByRef origin As Integer)

            ' if the band has a parent, we want to position it following the parent band's pre-row region.
            ' otherwise, we set the origin to zero
            '
            If band.ParentBand IsNot Nothing Then
                ' Also take into account the pre-row-area extent of the parent band
                origin = band.ParentBand.GetOrigin() + band.ParentBand.PreRowAreaExtent
            Else
                origin = 0
            End If
        End Sub 'AdjustBandOrigin

#End Region 'AdjustBandOrigin

#Region "AdjustExclusiveMetrics"

        Friend Overrides Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)
            ' all exclusive headers should be placed at the left side of the row selectors
            ' or in the case of not showing row selectors, at the left border of the band
            '
            Dim extent As Integer = 0


            If header.FirstItem Then

                If header.Band.ParentBand IsNot Nothing Then
                    ' The first header of a child band starts halfway across the parent's pre-row
                    ' area plus the row selector width, using integer division. For example origin
                    ' 20, PreRowAreaExtent 40 and RowSelectorWidthResolved 16 give 20 + 56 \ 2 =
                    ' 48.
                    extent = header.Band.ParentBand.GetOrigin() + (header.Band.ParentBand.PreRowAreaExtent + header.Band.RowSelectorWidthResolved) \ 2
                Else
                    extent = 0
                End If
            ElseIf priorHeader IsNot Nothing Then
                ' Later headers follow on directly from the right edge of the prior header.
                extent = priorHeader.Extent + priorHeader.Origin
            Else
                extent = 0
            End If
            Me.SetExclusiveMetrics(header, extent)
        End Sub 'AdjustExclusiveMetrics

#End Region 'AdjustExclusiveMetrics

#Region "OrientVisibleRow"

#Region "OrientVisibleRowForward"

        ''' <summary>
        ''' Scrolling down, every row gets its own tier, counting up from 0 at the first row. Only
        ''' the first row, or a row whose band differs from the row above it, carries a header.
        ''' </summary>
        Protected Overrides Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
            If context.lastRowInserted Is Nothing Then
                visibleRow.Tier = 0
                visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
                visibleRow.HasHeader = True
                visibleRow.PostRowSpacing = 0

                ' Set the special flags on the visible row.
                '
                visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

                Return
            End If

            visibleRow.Tier = context.lastRowInserted.Tier + 1
            Dim sameBand As Boolean = visibleRow.Band Is context.lastRowInserted.Band
            visibleRow.HasHeader = Not sameBand

            ' The post row spacing is assigned to the prior row (lastRowInserted). This
            ' makes it a lot easier to deal with when scrolling up.
            context.lastRowInserted.PostRowSpacing = If(sameBand, 0, Me.Layout.InterBandSpacing)

            ' The row sits directly below the prior row plus that row's spacing. For example top
            ' 100, total height 20 and InterBandSpacing 5 give 125.
            visibleRow.SetTop(context.lastRowInserted.GetTop() + context.lastRowInserted.GetTotalHeight() _
                    + context.lastRowInserted.PostRowSpacing)

            Me.SetNextCrossBandSibling(context, visibleRow)

            ' Set the special flags on the visible row.
            '
            visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)
        End Sub

#End Region 'OrientVisibleRowForward

#Region "OrientVisibleRowBackward"

        ''' <summary>
        ''' Scrolling up, rows arrive bottom first. Tiers count down from 5000, and each new row is
        ''' placed above the previous one.
        ''' </summary>
        Protected Overrides Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)

            ' first row is the lowest in the grid...
            ' 
            If context.lastRowInserted Is Nothing Then

                ' Set the tier to an arbitrary large value so that it is not confused
                ' with the number of tiers.
                '
                visibleRow.Tier = 5000

                visibleRow.SetTop(context.rowScrollRegion.Extent - visibleRow.GetTotalHeight())

                ' When the band's header would not fit above the bottom row, the row is pinned to
                ' the scroll offset instead.
                If visibleRow.Band.GetTotalHeaderHeight() >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset Then
                    visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
                End If

                ' The header is only shown when the row reaches the top of the region.
                visibleRow.HasHeader = 0 >= visibleRow.GetTop()
                visibleRow.PostRowSpacing = 0

                Return
            End If

            ' set tier - one tier higher than the last row inserted...
            ' 
            visibleRow.Tier = context.lastRowInserted.Tier - 1
            Dim sameBand As Boolean = visibleRow.Band Is context.lastRowInserted.Band
            ' The flag goes on the row below because its header sits between the two rows. That
            ' row is shifted up by the header height before this row is placed above it.
            context.lastRowInserted.HasHeader = Not sameBand

            ' If there is a header, remove the header height
            If context.lastRowInserted.HasHeader Then
                context.lastRowInserted.SetTop(context.lastRowInserted.GetTop() - context.lastRowInserted.Band.GetTotalHeaderHeight())
            End If

            visibleRow.PostRowSpacing = If(sameBand, 0, Me.Layout.InterBandSpacing)

            visibleRow.SetTop(context.lastRowInserted.GetTop() - (visibleRow.GetTotalHeight() + visibleRow.PostRowSpacing))

            ' Decide whether the row shows a header as the row is being inserted.
            '
            If visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset <= 0 Then
                visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
                visibleRow.HasHeader = True
            Else
                ' initialize hasheader flag to false
                ' 
                visibleRow.HasHeader = False
            End If
        End Sub

#End Region 'OrientVisibleRowBackward

#Region "CalculateRowSpecialFlags"

        ''' <summary>
        ''' Returns the special flags of the row, with the long parent connector
        ''' in place of the short one.
        ''' </summary>
        ''' <param name="visibleRow">The row whose flags are calculated.</param>
        ''' <param name="lastVisibleRow">The row inserted before it.</param>
        Protected Overrides Function CalculateRowSpecialFlags(ByVal visibleRow As VisibleRow, ByVal lastVisibleRow As VisibleRow) As ViewStyleSpecialFlags
            ' The base flags are kept, and only the parent connector is switched from short to
            ' long.
            Dim retValue As ViewStyleSpecialFlags = MyBase.CalculateRowSpecialFlags(visibleRow, lastVisibleRow)

            ' When the short parent connector flag is set, remove it and add the long one.
            '
            If (retValue And ViewStyleSpecialFlags.DrawShortParentConnector) = ViewStyleSpecialFlags.DrawShortParentConnector Then
                retValue = retValue And (Not ViewStyleSpecialFlags.DrawShortParentConnector)
                retValue = retValue Or ViewStyleSpecialFlags.DrawLongParentConnector
            End If

            Return retValue
        End Function

#End Region ' CalculateRowSpecialFlags

#End Region 'OrientVisibleRow

#End Region 'Overrides

    End Class 'ViewStyleVertical

#End Region 'ViewStyleVertical Class

End Namespace
