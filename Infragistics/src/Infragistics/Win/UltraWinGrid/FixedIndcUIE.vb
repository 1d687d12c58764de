Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Namespace Infragistics.Win.UltraWinGrid
    ''' <summary>
    ''' Represents the intersection between the row selectors and fixed header UI elements at the top of the control.
    ''' </summary>
    Public Class FixedCellSeparatorUIElement
        Inherits UIElement

        
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Friend Sub Initialize(ByVal band As UltraGridBand)
            Me.PrimaryContext = band
        End Sub

        
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' UWG702
            ' Check for the AppearancePropFlags.BackColor flags to see if background color needs
            ' to be set. We can simply check if the back color has been set or not rather than 
            ' checking for the draw request property.
            ' Added the if block below.
            '
            If CBool(AppearancePropFlags.BackColor And requestedProps) Then
                ' With no band in the context, the separator falls back to gray.
                Dim band As UltraGridBand = DirectCast(Me.GetContext(GetType(UltraGridBand), True), UltraGridBand)

                ' Clearing the BackColor flag marks it as resolved, so later appearance resolution
                ' does not overwrite the color set here.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                appearance.BackColor = If(band IsNot Nothing, band.FixedCellSeparatorColorResolved, Color.Gray)

            End If

        End Sub


        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property
    End Class

    Public MustInherit Class FixedIndicatorUIElementBase
        Inherits ButtonUIElementBase

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Return UIElementButtonStyle.PopupSoftBorderless
            End Get
        End Property


        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' BR11097
            ' We don't want the pin images to be drawn using visual styles since the pin images 
            ' themselves already provide borders. We disable drawing using visual styles when
            ' app theme is active since that will also disable visual styles when app themes
            ' are enabled.
            '
            Return False
        End Function


        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            ' Even though base class' DrawBackColor doesn't check which appearance property
            ' set, we can not draw back color here.
            return
        End Sub

        ' UWG1592
        ' Derived from ButtonUIElementBase and don't draw the background. This works well too.
        '
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            ' Don't draw anything. We don't to draw the any background.                
            Return
        End Sub

		' TFS16150
		' Not sure if it's a VS issue, but starting with VS 2008 sp1, focus rects are being drawn
		' for some reason on the band header elements and such (those with controls embedded in them).
		' Therefore overrode the DrawFocus method for the pin elements.
		' 
        Protected Overrides Sub DrawFocus( ByRef drawParams As UIElementDrawParams )
            ' Don't draw the focus rects.
            Return
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim setTransparencyKey As Boolean
            Dim layout As UltraGridLayout

            Dim image As Image = Me.GetButtonImage(setTransparencyKey, layout)

            If image Is Nothing OrElse layout Is Nothing Then
                Return
            End If

			' BR27379
			' We don't want to use theme to determine the border thickness. Otherwise the elements
			' are going to smaller than they really are (due to the borders).
			' 
            Dim rectImageArea As Rectangle = Me.Rect
            ' Example: a border thickness of 1 shrinks an 11x18 element to a 9x16 image area.
            Dim borderThickness As Integer = layout.GetBorderThickness(UIElementBorderStyle.RaisedSoft)
            rectImageArea.Inflate(-borderThickness, -borderThickness)

            ' The key is set only when the layout image is not serialized, that is, the built-in
            ' pin image. Custom images are drawn unchanged, with no remapping or color key.
            If setTransparencyKey Then
                Dim ia As New ImageAttributes()
                Dim appearance As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.ForeColor
                ' Only ForeColor is requested. If nothing sets it, WindowText is used.
                Me.InitAppearance(appearance, flags)

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                    appearance.ForeColor = SystemColors.WindowText
                End If

                Dim clr As Color = appearance.ForeColor

                ' White pixels are made transparent by the color key set below. A pure white
                ' forecolor is nudged to 254,255,255 so the glyph stays visible.
                If 255 = clr.R AndAlso 255 = clr.G AndAlso 255 = clr.B Then
                    appearance.ForeColor = Color.FromArgb(clr.A, 254, 255, 255)
                End If

				' BR14561 - Dynamically match glyphs to the forecolor
				'
                Dim map As ColorMap() = New ColorMap( 1 ) {}
                map(0) = New ColorMap()
                map(1) = New ColorMap()

				' TFS18960 - Optimizations
                '
                Dim actualGlyphColor As Color = Color.FromArgb( 0, 0, 0 )
                Dim outlineColor As Color = Color.FromArgb( 64, 64, 64 )

                ' We also use the old forecolor 255,255,255 because the actual glyph color
                ' normally is written as a 'transparent" color first as a base before
                ' we apply the "real' color from the runtime data. This allows the actual
                ' glyph color to be transparent where it needs to be.
                '
                map( 0 ).OldColor = actualGlyphColor
                ' Black glyph pixels take the forecolor, and dark gray outline pixels take a shade
                ' of it.
                map( 0 ).NewColor = appearance.ForeColor

                map( 1 ).OldColor = outlineColor
                map( 1 ).NewColor = UltraGridLayout.GetColorShade( appearance.ForeColor, 64 )

                ia.SetRemapTable( map )

                ia.SetColorKey( Color.FromArgb( 255, 255, 255 ), Color.FromArgb( 255, 255, 255 ) )

                drawParams.DrawImage( image, rectImageArea, True, ia, True )

                If ia IsNot Nothing Then
                    ia.Dispose()
                End If

                ia = Nothing
            Else
                drawParams.DrawImage( image, rectImageArea, True, Nothing, True )
            End If
        End Sub

        Friend MustOverride Function GetButtonImage(ByRef setTransparencyKey As Boolean, ByRef layout As UltraGridLayout) As Image

    End Class

    '--------------------------------------------------------------------------------------
    '
    '                        FixedHeaderIndicatorUIElement
    '
    '--------------------------------------------------------------------------------------
    '

    Public Class FixedHeaderIndicatorUIElement
        Inherits FixedIndicatorUIElementBase

        Friend Const FIXED_HEADER_INDICATOR_BUTTON_WIDTH As Integer = 11


        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public ReadOnly Property Header() As HeaderBase
            Get
                Return DirectCast(Me.GetContext(GetType(HeaderBase), True), HeaderBase)
            End Get
        End Property

        ' ---------------------------------------------------------------------
        Protected Overloads Overrides Function ButtonClick() As Boolean

            If Not Me.Enabled Then
                Return False
            End If

            ' Without a header or a column scroll region the click does nothing, but it still
            ' returns True.
            Dim header_ As HeaderBase = Me.Header
            Dim csr As ColScrollRegion = CType(Me.GetContext(GetType(ColScrollRegion)), ColScrollRegion)

            If Not header_ Is Nothing AndAlso Not csr Is Nothing Then
                ' BR22899
                ' Check for active cell's being in edit mode and needing to exit the active cell.
                ' 
                If Not header_.Band.Layout.ActiveCell Is Nothing AndAlso header_.Band.Layout.ActiveCell.IsInEditMode AndAlso header_.Band.Layout.ActiveCell.ExitEditMode() Then
                    ' When the active cell is in edit mode and ExitEditMode returns True, the
                    ' click is consumed without changing the fixed state.
                    Return True
                End If

                ' Call OnFixedHeaderIndicatorClicked off the header which in turn calls it off the
                ' Column class which call OnBeforeHeaderIndicatorChange on UltraGridColumn which
                ' can be cancelled and then raises BeforeFixed/AfterFixed events off the layout.
                '
                header_.OnFixedHeaderIndicatorClicked(csr)
            End If

            Return True
        End Function

		#Region "Resource Image Resize"
		Friend Overrides Function GetButtonImage(ByRef setTransparencyKey As Boolean, ByRef layout As UltraGridLayout) As System.Drawing.Image
			Dim header_ As HeaderBase = Me.Header
			layout = If(Not header_ Is Nothing, header_.Band.Layout, Nothing)
			Dim rcrUIElem As RowColRegionIntersectionUIElement = CType(Me.Parent.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

			Dim image As Image = Nothing
			setTransparencyKey = False

			' A null header gives a null layout, so this check also guards the header_ access
			' below. Without an enclosing RowColRegionIntersectionUIElement there is no scroll
			' region, and no image is drawn.
			If Not Nothing Is layout AndAlso Not Nothing Is rcrUIElem Then
				' BR18372
				' Now pass in the appropriate column scroll region.
				'
				' Interleave Band Headers Feature
				' In case of the interleave band header, the band will be a parent band and the
				' band header will be based on the lower level band. When the header is fixed,
				' then we want to look to ensure that that lower level band is actually fixed
				' and not just the parent band. So we will go and call Header.Fixed instead of
				' looking at the state of the 'Fixed' property off what is passed in.
				'
				If header_.Band.IsHeaderFixed( rcrUIElem.ColScrollRegion, header_ ) Then
					image = layout.FixedHeaderOnImage
					setTransparencyKey = Not layout.ShouldSerializeFixedHeaderOnImage()
				Else
					image = layout.FixedHeaderOffImage
					setTransparencyKey = Not layout.ShouldSerializeFixedHeaderOffImage()
				End If
			End If

			Return image
		End Function
		#End Region ' Resource Image Resize

	End Class

	'--------------------------------------------------------------------------------------
	'
	'                        FixedRowIndicatorUIElement
	'
	'--------------------------------------------------------------------------------------
	'

	Public Class FixedRowIndicatorUIElement
		Inherits FixedIndicatorUIElementBase

		Friend Const FIXED_ROW_INDICATOR_WIDTH As Integer = 11
		Friend Const FIXED_ROW_INDICATOR_PADDING As Integer = 1


		Public Sub New( ByVal parent As UIElement )
			MyBase.New( parent )
		End Sub

		Public ReadOnly Property Row() As UltraGridRow
			Get
				' The row comes from the parent element's context, not from this element.
				Return DirectCast( Me.parentElement.GetContext( GetType( UltraGridRow ), True ), UltraGridRow )
			End Get
		End Property

		Friend Overrides Function GetButtonImage(ByRef setTransparencyKey As Boolean, ByRef layout As UltraGridLayout) As System.Drawing.Image
			Dim aRow As UltraGridRow = Me.Row
			layout = If(Not Nothing Is aRow, aRow.Layout, Nothing)
			Dim image As Image = Nothing
			setTransparencyKey = False

			If Not Nothing Is layout Then
				If aRow.Fixed Then
					image = layout.FixedRowOnImage
					setTransparencyKey = Not layout.ShouldSerializeFixedRowOnImage()
				Else
					image = layout.FixedRowOffImage
					setTransparencyKey = Not layout.ShouldSerializeFixedRowOffImage()
				End If
			End If

			Return image
		End Function

		Protected Overloads Overrides Function ButtonClick() As Boolean

            If Not Me.Enabled Then
                Return False
            End If

            Dim aRow As UltraGridRow = Me.Row
            If aRow IsNot Nothing AndAlso aRow.Layout IsNot Nothing Then
                Dim activeCell As UltraGridCell = aRow.Layout.ActiveCell
                ' As with the header pin, a True from ExitEditMode consumes the click, and the
                ' row's fixed state is left alone.
                If activeCell IsNot Nothing AndAlso activeCell.IsInEditMode AndAlso activeCell.ExitEditMode() Then
                    Return True
                End If
                aRow.OnFixedRowIndicatorClicked()
            End If

            Return True
		End Function ' ButtonClick
	End Class
	
	' UWG3589
	' Added FixedRowsCollection class.
	'
	#Region "FixedRowsCollection"

	''' <summary>
	''' Represents a collection of fixed rows for a row's collection. This whole concept of dynamically
	''' fixed rows was introduced in version 4.2.
	''' </summary>
	''' <seealso cref="UltraGridRow.Fixed"/> <seealso cref="UltraGridBand.FixedRowFormattingResolved"/> <seealso cref="UltraGridLayout.FixedRowOnImage"/>
	Public Class FixedRowsCollection

		Inherits Infragistics.Shared.SubObjectsCollectionBase

		' ----------------------------------------------------------------------------------------
		Friend Sub New( ByVal parentRowCollection As RowsCollection )
			GridUtils.ValidateNull( "parentRowCollection", parentRowCollection )

			Me.parentRowCollection = parentRowCollection
		End Sub

		' ----------------------------------------------------------------------------------------
		Private parentRowCollection As RowsCollection = Nothing

		' ----------------------------------------------------------------------------------------
		Private rowAddOrderList As ArrayList = Nothing
		Private fixedRowsCollectionVersion As Integer = 0
		Private verifiedFixedRowsCollectionVersion As Integer = 0
		''' <summary>
		''' The -1 starting values never match a real version, so the first VerifyFixedRows call
		''' does a full pass.
		''' </summary>
		Private verifiedGrandVersion As Integer = -1
		Private verifiedRowCollectionVersion As Integer = -1
		Private verifiedSortVersion As Integer = -1

		' ----------------------------------------------------------------------------------------
		Private fixedResolvedBreakIndex As Integer = -1
		Private inVerifyFixedRows As Boolean = False

        ' ----------------------------------------------------------------------------------------
		<DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )> _
		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return 10
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		<DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )> _
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return True
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		Public ReadOnly Property ParentRows() As RowsCollection
			Get
				Return Me.parentRowCollection
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		Public Overloads Overrides ReadOnly Property Count() As Integer
			Get
				Me.VerifyFixedRows()

				Return MyBase.Count
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		Public Default ReadOnly Property Item( ByVal index As Integer ) As UltraGridRow
			Get
				Return CType( Me.GetItem( index ), UltraGridRow )
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		Protected Overrides Function CreateArray() As Object()
			Return New UltraGridRow( Me.Count - 1 ) {}
		End Function

		' ----------------------------------------------------------------------------------------
		Public Overrides Function GetItem( ByVal index As Integer ) As Object
			Me.VerifyFixedRows()
			Return MyBase.GetItem( index )
		End Function

		' ----------------------------------------------------------------------------------------
		Public Sub Add( ByVal row As UltraGridRow )
			' Count runs VerifyFixedRows first, so stale or invalid rows are culled before the
			' insert position is taken.
			Me.Insert( Me.Count, row )
		End Sub

		' ----------------------------------------------------------------------------------------
		Friend Sub Add( ByVal row As UltraGridRow, ByVal top As Boolean )
			Me.Insert( If( top, 0, Me.Count ), row )
		End Sub

		' ----------------------------------------------------------------------------------------
		Public Sub Insert( ByVal index As Integer, ByVal row As UltraGridRow )
			Me.ValidateRow( row )

			' Duplicates throw instead of being ignored.
			If Me.Contains( row ) Then
				Throw New InvalidOperationException( "Row already exists in the collection." )
			End If

			MyBase.InternalInsert( index, row )

			' The add order is kept apart from display order. It is always appended, whatever the
			' insert index, and FixedRowsLimit culling removes its oldest entry first.
			Me.RowAddOrder.Add( row )

			Me.BumpFixedRowsCollectionVersion()

            ' BR27266
            ' Invalidate the heights in case the GroupByRowExpansionStyle is set to ExpandAll.
            ' Also at that point the band heights measurement will depend on this collection items.
            ' 
            row.InvalidateItemAllRegions( True, True )

			Me.NotifyPropChange( PropertyIds.Add )
		End Sub

		' ----------------------------------------------------------------------------------------
		Public Sub Remove( ByVal row As UltraGridRow )
			Dim index As Integer = Me.IndexOf( row )
			If index >= 0 Then
				Me.RemoveAt( index )
			End If
		End Sub

		' ----------------------------------------------------------------------------------------
		Public Sub RemoveAt( ByVal index As Integer )
			' The row is read before removal because InternalRemove shifts the indexes.
			Dim row As UltraGridRow = Me.Item( index )
			MyBase.InternalRemove( index )

			Me.RowAddOrder.Remove( row )

			' Optimizations
			' Only call MoveRowToCorrectSortOrder if the row belongs to our row collection.
			'
			If row.ParentCollection Is Me.ParentRows Then
				' This puts the row back at its sorted place in the parent collection now that it
				' is no longer fixed.
				Me.ParentRows.MoveRowToCorrectSortOrder( row )
			End If

			Me.BumpFixedRowsCollectionVersion()

            ' BR27266
            ' Invalidate the heights in case the GroupByRowExpansionStyle is set to ExpandAll.
            ' Also at that point the band heights measurement will depend on this collection items.
            ' 
            row.InvalidateItemAllRegions( True, True )

			Me.NotifyPropChange( PropertyIds.Remove )
		End Sub

		' ----------------------------------------------------------------------------------------
		Public Sub Clear()
			MyBase.InternalClear()

			' The Finally makes sure the add order is emptied and the version bumped even if
			' restoring a row's position throws.
			Try
				For Each row As UltraGridRow In Me.RowAddOrder
					' Optimizations
					' Only call MoveRowToCorrectSortOrder if the row belongs to our row collection.
					'
					If row.ParentCollection Is Me.ParentRows Then
						Me.ParentRows.MoveRowToCorrectSortOrder( row )
					End If
				Next row
			Finally
				Me.RowAddOrder.Clear()
				Me.BumpFixedRowsCollectionVersion()
			End Try

			Me.NotifyPropChange( PropertyIds.Clear )
		End Sub

		' ----------------------------------------------------------------------------------------
		Public Sub RefreshSort()
			' With no sorted columns verifiedSortVersion is left unchanged and the order stays as
			' it is.
			If Not Me.Band.HasSortedColumns Then
				Return
			End If

			Me.verifiedSortVersion = Me.Band.SortedColumns.SortVersion

			' Zero or one row needs no sort. Count calls VerifyFixedRows, whose reentrancy flag
			' makes it return at once when RefreshSort is called from there.
			If Me.Count > 1 Then
				Dim a As UltraGridRow() = CType( Me.All, UltraGridRow() )
				Utilities.SortMerge( a, New RowsCollection.RowsSortComparer( Me.ParentRows ) )

				' The list is refilled directly so the rows skip Insert's validation, add-order
				' tracking and change notifications.
				Dim list As ArrayList = Me.List
				list.Clear()
				For Each row As UltraGridRow In a
					list.Add( row )
				Next row

				Me.BumpFixedRowsCollectionVersion()
			End If
		End Sub

		' ----------------------------------------------------------------------------------------
		Public Overrides Function IndexOf( ByVal obj As Object ) As Integer
			Me.VerifyFixedRows()

			Return MyBase.IndexOf( obj )
		End Function

		' ----------------------------------------------------------------------------------------
        Friend ReadOnly Property Band() As UltraGridBand
            Get
                Return Me.ParentRows.Band
            End Get
        End Property

        Friend ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me.Band.Layout
            End Get
        End Property

		' ----------------------------------------------------------------------------------------
		Friend ReadOnly Property TopFixed() As Boolean
			Get
				' Every FixedRowStyle other than Bottom counts as fixed to the top.
				Return FixedRowStyle.Bottom <> Me.Band.FixedRowStyleResolved
			End Get
		End Property

		Friend ReadOnly Property BottomFixed() As Boolean
			Get
                Return Not Me.TopFixed
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		Private ReadOnly Property RowAddOrder() As ArrayList
			Get
				If Me.rowAddOrderList Is Nothing Then
					Me.rowAddOrderList = New ArrayList( 4 )
				End If

				Return Me.rowAddOrderList
			End Get
		End Property

		' ----------------------------------------------------------------------------------------
		Private Sub ValidateRow( ByVal row As UltraGridRow )
            ' A row must belong to the parent collection and be a data or group-by row.
            If Not Me.ParentRows.Contains( row ) Then
                Throw New ArgumentException( "Row must be from the associated RowsCollection.", "row" )
            End If

            If Not row.IsDataRow AndAlso Not row.IsGroupByRow Then
                Throw New ArgumentException( "Only data rows and group-by rows can be added to the fixed rows collection.", "row" )
            End If
		End Sub

		' ----------------------------------------------------------------------------------------
		Friend Sub BumpFixedRowsCollectionVersion()
			Me.fixedRowsCollectionVersion += 1

			' Dirtying the grid element and bumping the grand version makes the next
			' VerifyFixedRows call run its full pass.
			Me.Layout.DirtyGridElement( True )
			Me.Layout.BumpGrandVerifyVersion()
		End Sub

		' ----------------------------------------------------------------------------------------
		Friend Sub VerifyFixedRows()
			' We will access this method from a lot of properties (almost most of the public 
			' properties of the row are based on this) which will be accessed by our element
			' infrastructure but which we are not going to explicitly check for up-to-date-ness.
			'
			If Me.verifiedGrandVersion = Me.Layout.GrandVerifyVersion Then
				Return
			End If

			' Remove and RefreshSort bump versions and call Count or IndexOf, which call back into
			' this method. The flag stops that recursion.
			If Me.inVerifyFixedRows Then
				Return
			End If

			Me.inVerifyFixedRows = True
			Try

				Dim rowCollection As RowsCollection = Me.ParentRows
				Dim band As UltraGridBand = Me.Band
				Dim layout As UltraGridLayout = band.Layout
				Dim list As ArrayList = Me.List
				Dim rowAddOrder_ As ArrayList = Me.RowAddOrder

                ' Optimizations
                ' Keep track of whether any change was made so that we don't increment 
                ' verifiedSpecialRowsCacheVersion if no changes were actually made to this
                ' collection.
                '
                Dim changeMade As Boolean = False

                ' Remove any rows whose band has been removed from the parent row collection.
                ' 
                ' Instead of using the versioning mechanism for each sub collection, we should 
                ' simply use rowCollection.VerifyVersion because sub collections can only get
                ' out of date if the root collection (rowCollection) gets out of date.
                '
                If Me.verifiedRowCollectionVersion <> rowCollection.VerifyVersion + rowCollection.verifiedGroupByHierarchyBandsVersion Then
                    Me.verifiedRowCollectionVersion = rowCollection.VerifyVersion + rowCollection.verifiedGroupByHierarchyBandsVersion

                    ' This walks backwards because Remove takes entries out of rowAddOrderList
                    ' during the loop.
                    For i As Integer = Me.rowAddOrderList.Count - 1 To 0 Step -1
                        Dim currentRow As UltraGridRow = DirectCast( Me.rowAddOrderList( i ), UltraGridRow )
						' Optimizations
						' 
						If Not currentRow.IsStillValid OrElse currentRow.ParentCollection IsNot Me.ParentRows Then
                            Me.Remove( currentRow ) ' calls this.BumpFixedRowsCollectionVersion;
                            changeMade = True
                        End If
                    Next i
                End If

                ' Cull the rows based on the band's FixedRowsLimit setting.
                ' 
                Dim rowsLimit As Integer = band.FixedRowsLimitResolved
                ' A limit of zero or less means no limit. Example: a limit of 3 with 5 rows
                ' removes the two oldest, by add order.
                Do While rowsLimit > 0 AndAlso Me.rowAddOrderList.Count > rowsLimit
                    ' Remove the oldest fixed row which is at the 0th index.
                    Me.Remove( DirectCast(Me.rowAddOrderList( 0 ), UltraGridRow) )
                    changeMade = True
                Loop

				' UWG2011
				' Any time a sort is applied or removed, refresh the sort order since the user
				' might take the new order in to account when adding rows to the fixed rows
				' collection using the fixed row's band's SortComparer.
				Dim sortedCols As SortedColumnsCollection = band.InternalSortedColumns

				If sortedCols IsNot Nothing AndAlso _
					Me.verifiedSortVersion <> sortedCols.SortVersion AndAlso _
					FixedRowSortOrder.Sorted = band.FixedRowSortOrderResolved Then
					Me.RefreshSort()
					changeMade = True
				End If

				' Even thought the verified collection we are storing as list does not 
				' actually get modified when the LastRowAddOrder changes, calling
				' BumpFixedRowsCollectionVersion off the collection takes care of
				' calling BumpGrandVerifyVersion.
				'
				Dim fixedRowsCollectionsVersion As Integer = Me.fixedRowsCollectionVersion + layout.FixedRowsCollectionsVersion

                ' The layout's version is added to this collection's own version, so layout-wide
                ' changes also move the rows and recompute the break index.
                If fixedRowsCollectionsVersion <> Me.verifiedFixedRowsCollectionVersion Then
                    Me.verifiedFixedRowsCollectionVersion = fixedRowsCollectionsVersion
                    changeMade = True

                    ' Move the rows around based on the fixed header order.
                    '
                    Me.ParentRows.MoveFixedRowsToProperLocation()

                    ' Determine which of the rows in the collection are resolved fixed.
                    ' Based a break index on them which determines which rows in the
                    ' collection we should use to determine the row as being resolved
                    ' fixed.
                    '
                    If Me.TopFixed Then
                        ' Top fixed: the index counts forward, including the first row whose
                        ' ScrollCountInternal exceeds 1. Scroll counts 1,1,3,1 give a break of 2,
                        ' so rows 0 to 2 resolve fixed. An empty list leaves -1, with no rows
                        ' fixed.
                        Me.fixedResolvedBreakIndex = -1

                        For i As Integer = 0 To list.Count - 1
                            Dim aFixedRow As UltraGridRow = DirectCast(list( i ), UltraGridRow)

                            ' Depending on whether the row is resolved fixed, cull the fixed settings and
                            ' the resolved break index.
                            ' 
                            Dim scrollCount As Integer = aFixedRow.ScrollCountInternal
                            Me.fixedResolvedBreakIndex += 1

                            If scrollCount > 1 Then
                                ' All rows from this point on are resolved unfixed. We only need to cull
                                ' the settings.
                                Exit For
                            End If
                        Next i
                    Else

                        ' Bottom fixed: the index counts back, stopping before the first row whose
                        ' ScrollCountInternal exceeds 1. With 4 rows and scroll counts 1,3,1,1,
                        ' the break is 2, so rows 2 and 3 resolve fixed.
                        Me.fixedResolvedBreakIndex = list.Count

                        For i As Integer = list.Count - 1 To 0 Step -1
                            Dim aFixedRow As UltraGridRow = DirectCast(list( i ), UltraGridRow)

                            ' Depending on whether the row is resolved fixed, cull the fixed settings and
                            ' the resolved break index.
                            ' 
                            Dim scrollCount As Integer = aFixedRow.ScrollCountInternal

                            If scrollCount > 1 Then
                                ' All rows from this point on are resolved unfixed. We only need to cull
                                ' the settings.
                                Exit For
                            End If

                            Me.fixedResolvedBreakIndex -= 1
                        Next i

                    End If
                End If

				' BR03659
				' Bump the verify version of the special rows cache if any change was
				' made.
				'
				If changeMade Then
					rowCollection.verifiedSpecialRowsCacheVersion -= 1

					layout.BumpGrandVerifyVersion( )
				End If

				' This is recorded after the bumps made above, so this pass's own changes do not
				' set off another pass.
				Me.verifiedGrandVersion = layout.GrandVerifyVersion
			Finally
				' Make sure to reset the flag.
				Me.inVerifyFixedRows = False
			End Try

		End Sub 'VerifyFixedRows

		' ----------------------------------------------------------------------------------------
		Private Sub EnsureFixedRowsLimitConstraint()
			Me.VerifyFixedRows()
		End Sub

		' ----------------------------------------------------------------------------------------
		Friend Function IsFixedResolved( ByVal row As UltraGridRow ) As Boolean
			' UWG1925
			' If we don't support fixed rows then there's no need to do any processing.
			'
			If Me.ParentRows.SupportsFixedRows Then
				Me.VerifyFixedRows()
				Dim index As Integer = Me.IndexOf( row )

				If index >= 0 Then
					If Not Me.TopFixed Then
						' Bottom-fixed rows resolve fixed at or after the break index; top-fixed
						' rows resolve fixed at or before it.
						Return index >= Me.fixedResolvedBreakIndex
					Else
						Return index <= Me.fixedResolvedBreakIndex
					End If
				End If

				Return False
			End If

			Return False
		End Function

		' ----------------------------------------------------------------------------------------
		Friend Sub Move(  ByVal row As UltraGridRow, ByVal newIndex As Integer  )
			Dim list As ArrayList = Me.List
			Dim index As Integer = list.IndexOf( row )

			' An unknown row or an out-of-range index is ignored. The version is not bumped, so
			' callers handle any refresh.
			If index >= 0 AndAlso newIndex >= 0 AndAlso newIndex < list.Count Then
				list.RemoveAt( index )
				list.Insert( newIndex, row )
			End If
		End Sub

		Friend ReadOnly Property HasFixedResolvedRows() As Boolean
			Get
				Dim fixedTop As Boolean = Me.TopFixed
				Dim index As Integer = If( fixedTop, 0, Me.Count - 1 )
				Dim increment As Integer = If( fixedTop, 1, -1 )

				' This walks inward from the fixed edge and stops at the first row that is not
				' resolved fixed. It is True only if one of those rows is not hidden.
				Do While index >= 0 AndAlso index < Me.Count
					Dim row As UltraGridRow = Me.Item( index )

					If Not row.FixedResolved Then
						Exit Do
					End If

					If Not row.HiddenInternal Then
						Return True
					End If

					index += increment
				Loop

				Return False
			End Get
		End Property

	End Class
	
	#End Region ' FixedRowsCollection
End Namespace
