#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Win.Layout

#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

#Region "UltraGridColumn Class"

	Partial Public Class UltraGridColumn
		Inherits KeyedSubObjectBase
		Implements ISerializable
        Implements IValueListsCollectionProvider, ILayoutItem, IGridBagConstraint, IEditType, IFormulaProvider

#Region "Member Variables"





		' Appearance object
		'



		' These variables are used during layout deserialization only.
		' In which they are used in resolving the valuelist and the
		' valuelist control.
		'

        ' used to optimize CardLabelSize calculation


		' Add support for inValueListSet flag to avoid recursive
		' loop when the ActiveCell is being exited.


		' Instead of caching the property descriptor from the actual data column
		' via TypeHelpers.CloneDataColumn, cache the data column, itself. This 
		' keeps us from overwriting the user's modifications of the derived-type 
		' property descriptor created by CloneDataColumn.
		'

#End Region ' Member Variables

#Region "Index"

		''' <summary>
		''' Gets the index position of this object within its containing ColumnsCollection. The value returned
		''' will be between 0 and the value returned from the collection's Count property.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_Index")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedCategoryAttribute("LC_Default")> _
		<MergablePropertyAttribute(False)> _
		Public ReadOnly Property Index() As Integer
			Get

				' Optimization
				' Check the index first to see if it's still valid.
				'
				Try
					' The cached index is tried first. If the collection has been reordered or
					' shortened, the slot no longer holds this column or the lookup throws, and
					' the exception is swallowed so the search below runs instead.
					If Me._index >= 0 AndAlso Me Is Me._band.columns.listInternal(Me._index) Then
						Return Me._index
					End If
				Catch
				End Try

				' Full search. Its result is cached so the next call can take the fast path above.
				Me._index = Me._band.Columns.IndexOf(Me)

				Return Me._index
			End Get
		End Property
#End Region ' Index

#Region "Width"

		''' <summary>
		''' Gets or sets the width to be applied to cells in the column.
		''' </summary>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_Width")> _
		<LocalizedCategoryAttribute("LC_Appearance")> _
		Public Property Width() As Integer
			Get

                ' Order of precedence: a synchronized width wins outside row layout. Next comes an
                ' explicit width of 1 or more. Then the band's resolved column width. Last, the
                ' larger of the label width plus 4 and the default cell width; e.g. a 60 pixel
                ' label and a 50 pixel default give 64.
                If (Me.Band Is Nothing OrElse Not Me.Band.UseRowLayoutResolved) AndAlso Me.synchronizedWidth > 0 Then Return Me.synchronizedWidth
                If Me._width < 1 AndAlso Me._band IsNot Nothing Then
                    If Me.Band.ColWidthResolved > 0 Then Return Me.Band.ColWidthResolved
                    Return Math.Max(Me.CardLabelSize.Width + 4, Me.CellWidthDefault)
                End If ' Me._width < 1
				Return Me._width
			End Get
			Set(ByVal Value As Integer)
                ' Negative widths are rejected. Zero is accepted and means unset, so the getter
                ' falls back to a derived width and nothing is serialized.
                If Value < 0 Then Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_67"), Value, SR.GetString("LE_ArgumentOutOfRangeException_310"))
                ' If it's chaptered column, then don't let anyone set it's width.
                '
                If Me.IsChaptered Then
                    ' Chaptered columns ignore width assignments silently, with no exception and
                    ' no notification.
                    Return
                End If

                If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                    ' Once the column sits in a layout, width changes go through SetWidth. Without
                    ' a layout only the field is stored, and a notification is raised only when
                    ' the value differs.
                    Me.SetWidth(Value, False, True, True, True, True)
                Else
                    If Me._width <> Value Then
                        Me._width = Value
                        Me.NotifyPropChange(PropertyIds.Width, Nothing)
                    End If
                End If
			End Set
		End Property

		Protected Function ShouldSerializeWidth() As Boolean
			' Only explicit positive widths serialize; zero stands for a derived width.
			Return Me._width > 0
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetWidth()
			' Writes the field directly, so unlike the setter this raises no property change
			' notification.
			Me._width = 0
		End Sub

		' Added Extent property to IWidthResolvableObject interface.
		'
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_Extent")> _
		Public ReadOnly Property Extent() As Integer
			Get
				' Resolved width, including the synchronized and default fallbacks, not the raw
				' stored width.
				Return Me.Width
			End Get
		End Property


#End Region ' Width
		
#Region "Cached CardLabelSize"

		''' <summary>
		''' Reset the cached CardLabelSize.
		''' </summary>
		Private Sub VerifyCardLabelSizeCache()
            ' Without header wrapping, a non-empty cached size is reused. With wrapping, it is
            ' reused only while the layout's header height version matches the one recorded here.
            ' Otherwise the label is measured again from the cell font.
            Me._band.ValidateColumnCardFontCache()

            Dim verifiedHeaderHeight As Boolean = Me.Layout IsNot Nothing AndAlso Me._verifiedColumnHeaderHeightVersionNumber = Me.Layout.ColumnHeaderHeightVersionNumber
            Dim wrapHeaderText As Boolean = Me.Band IsNot Nothing AndAlso Me.Band.WrapHeaderTextResolved

            If Not Me._cachedCardLabelSize.IsEmpty AndAlso Not wrapHeaderText Then
                Return
            ElseIf verifiedHeaderHeight AndAlso wrapHeaderText Then
                Return
            ElseIf Me.Layout.Grid Is Nothing Then
                Return
            End If

			Dim lAppearance As New Infragistics.Win.AppearanceData()

            Dim resolveContext As New ResolveAppearanceContext(GetType(UltraGridCell), _
            AppearancePropFlags.FontData)

            resolveContext.IsCellOnly = True
            Me.ResolveAppearance(lAppearance, resolveContext)

			' If the caption is empty, then make up a string and assign something to the
			' caption because otherwise CharacterWidthAndHeightOffset resulting offset
			' returned by CharacterWidthAndHeight will result in header not being
			' displayed even though extent is filled up.
			'
            Dim caption As String = Me.Header.Caption
			If caption Is Nothing OrElse caption.Length < 1 Then
				caption = "Wg"
			End If

            If wrapHeaderText Then
                ' Width available for wrapping: the synchronized width, else an explicit width,
                ' else MaxWidthActual. E.g. an explicit width of 100 with no adornments in a
                ' non-XP header style leaves 98 after the border padding.
                Dim availableWidth As Integer = Me.synchronizedWidth
                If availableWidth < 1 Then
                    If Me.ShouldSerializeWidth Then
                        availableWidth = Me.Width
                    Else
                        availableWidth = Me.MaxWidthActual
                    End If
                End If

                If availableWidth > 0 Then
                    ' subtract header adornments
                    availableWidth -= Me.WidthOfHeaderAdornments

                    If Me.Band.HeaderStyleResolved = HeaderStyle.WindowsXPCommand Then
                        availableWidth -= 6 ' 3 spacings and 3 * 1 borders
                    Else
                        availableWidth -= 2 ' for padding for border
                    End If

                    ' Take into account row selector width in case the row selector
                    ' header style is set to extend over the first column.
                    ' 
                    If Me.Band.RowSelectorHeaderStyleResolved = RowSelectorHeaderStyle.ExtendFirstColumn Then
                        availableWidth += Me.Header.RowSelectorExtent
                    End If

                    ' also ensure we stay above the excel min
                    If availableWidth > 40 AndAlso (Me.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending OrElse Me.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending OrElse Me.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled) Then
                        ' account for the sort indicator
                        availableWidth -= SortIndicatorUIElement.SORTIND_WIDTH
                        ' add 1 for spacing and 1 for border
                        availableWidth -= 2 ' 1 spacing 1 border
                    End If
                End If

                ' If no positive width is left, the caption is measured without a width limit, so
                ' it does not wrap.
                If availableWidth > 0 Then
                    Me._cachedCardLabelSize = Me.Layout.CalculateFontSize(lAppearance, caption, availableWidth)
                Else
                    Me._cachedCardLabelSize = Me.Layout.CalculateFontSize(lAppearance, caption)
                End If

                ' Update the verified header version number when the caption wrapping is turned
                ' on because turning on caption wrapping affects header height because of the
                ' possibly of the text wrapping into multiple lines.
                ' 
                If Not verifiedHeaderHeight AndAlso Me.Layout IsNot Nothing Then
                    ' Recording the version lets later calls reuse this size until the layout
                    ' changes its header height version.
                    Me._verifiedColumnHeaderHeightVersionNumber = Me.Layout.ColumnHeaderHeightVersionNumber
                End If
            Else
			    Me._cachedCardLabelSize = Me.Layout.CalculateFontSize(lAppearance, caption)
            End If
			
			' These additions go into the cached size itself. Header adornments are kept out of
			' the cache and added on every read by CardLabelSize.
			If Me.Band.HeaderStyleResolved = HeaderStyle.WindowsXPCommand Then
				Me._cachedCardLabelSize.Width += 7
			End If
			' Added whether or not the column is sorted. In the wrapping case it was subtracted
			' from the available width above and is added back here.
			Me._cachedCardLabelSize.Width += SortIndicatorUIElement.SORTIND_WIDTH
		End Sub

		''' <summary>
		''' Not cached: recomputed on every read, so header option changes take effect without
		''' invalidating the label size cache. Returns 0 when there is no header.
		''' </summary>
		Private ReadOnly Property WidthOfHeaderAdornments() As Integer
			Get
				Dim adornmentsWidth As Integer = 0

				If Not Me.Header Is Nothing Then
					' account for the width of any buttons, etc.
					'
					If Me.Header.AllowSwapping Then adornmentsWidth += SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH

					If Me.Header.HasFilterIcons Then
						adornmentsWidth += FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
					End If

					' Take into accout the summaries dropdown button.
					'
					If Me.Header.AllowRowSummaries Then
						adornmentsWidth += RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH
					End If

					' If fixed header indicator is displayed then account for that width.
					'
					If Me.Band.UseFixedHeaders AndAlso FixedHeaderIndicator.None <> Me.Header.FixedHeaderIndicatorResolved Then
						' Counted only when the band uses fixed headers and the resolved indicator
						' is not None.
						adornmentsWidth += 11
					End If
				End If

				Return adornmentsWidth
			End Get
		End Property


		''' <summary>
		''' Gets card label size by taking the WidthOfHeaderAdornments into account.
		''' </summary>
		Friend ReadOnly Property CardLabelSize() As Size
			Get
				Me.VerifyCardLabelSizeCache()

				' Size is a structure, so this is a copy and widening it leaves the cached size
				' untouched.
				Dim labelSize As Size = Me._cachedCardLabelSize

				' account for the width of any buttons, etc.
				'
				labelSize.Width += Me.WidthOfHeaderAdornments

				Return labelSize
			End Get
		End Property


		' Added CardCellHeight.
		' 
		Friend ReadOnly Property CardCellHeight() As Integer
			Get
				' Verified first because the non-row-layout branch reads
				' cachedCardLabelSize.Height.
				Me.VerifyCardLabelSizeCache()

				Dim borderStyleCell As UIElementBorderStyle = Me.Band.BorderStyleCellResolved
				Dim pad As Integer = Me._band.CellPaddingResolved
				' Take cell spacing into account because it's included in the row height in the 
				' ultragrid print document in the row pre-calculations. So if we don't include
				' the cell spacing here then we might print the cells that barely fit.
				' 
				Dim cellSpacing As Integer = Me._band.CellSpacingResolved

                Dim borderThickness As Integer = Me.Band.Layout.GetBorderThickness(borderStyleCell)
                If Not Me.Layout Is Nothing AndAlso Me.Band.UseRowLayoutResolved Then
                    Dim lAppearance As New Infragistics.Win.AppearanceData()

                    Dim resolveContext As New ResolveAppearanceContext(GetType(UltraGridCell), _
                    AppearancePropFlags.FontData)

                    resolveContext.IsCellOnly = True
                    Me.ResolveAppearance(lAppearance, resolveContext)

                    ' Font height plus both sides of border, padding and spacing; e.g. font 13,
                    ' border 1, padding 1, spacing 0 give 17.
                    Return Me.Layout.CalculateFontHeight(lAppearance) + 2 * (borderThickness + pad + cellSpacing)
                Else
                    ' Never less than the band's default card label height.
                    Return Math.Max(Me._band.CardLabelHeightDefault, Me._cachedCardLabelSize.Height + 2 * (borderThickness + pad + cellSpacing))
                End If
            End Get
		End Property


#End Region

#Region "IsChaptered"

		' Moved this from UltraGridLayout since we will be using this value
		' in the cachedCardLabelSize calculation so we'll want to force the
		' verification when initializing the list managers. If we didn't do
		' that, the grid may exceed memory because when we calculate the label
		' size of a future band it will cause the height to be recalculated
		' which will cause the label size of that future band to be recalculated
		' and recalc of that band's height will cause a recalc of the label 
		' size of the future band's band and because this hasn't yet been initialized
		' it will still think its chaptered, therefore recalculating the label size
		' and the cycle just keeps repeating.
		'
        ''' <summary>
        ''' Returns true if the column is a chaptered column. Chaptered column is when the underlying or bound property is a list. 
        ''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property IsChaptered() As Boolean
			Get
				' Only the cached flag is returned. It changes only in InitPropertyDescriptor and
				' InternalSetCachedIsChaptered, never on read.
				Return Me._cachedIsChaptered
			End Get
		End Property

		Friend Sub InternalSetCachedIsChaptered(ByVal val As Boolean)
			Me._cachedIsChaptered = val
		End Sub


#End Region

		''' <summary>
		''' Initalize the property descriptor for the object.
		''' </summary>
		Friend Sub InitPropertyDescriptor(ByVal descriptor As PropertyDescriptor, ByVal oldBands() As UltraGridBand)

			' Hidden is only ever turned on here, never cleared. A column hidden before rebinding
			' stays hidden even if the new descriptor is browsable.
			Me._propertyDescriptor = descriptor

			' If property descriptor's Attributes has Browsable attribute of No
			' then set the Hidden property of the column to true.
			'
			If Not Me._propertyDescriptor Is Nothing AndAlso Not Me._propertyDescriptor.Attributes Is Nothing AndAlso Me._propertyDescriptor.Attributes.Contains(BrowsableAttribute.No) Then
				Me._hidden = True
			End If

			If Not Me._hidden AndAlso Not Me._propertyDescriptor Is Nothing Then
				If Not Me._propertyDescriptor.IsBrowsable Then
					Me._hidden = True
				End If
			End If

			' Chaptered means the property type implements IList but is not an array. E.g. a
			' List(Of T) property is chaptered and an Integer() property is not. A missing
			' descriptor is never chaptered.
			Me._cachedIsChaptered = Not Me._propertyDescriptor Is Nothing AndAlso GetType(IList).IsAssignableFrom(Me._propertyDescriptor.PropertyType) _
				AndAlso Not GetType(Array).IsAssignableFrom(Me._propertyDescriptor.PropertyType)

			' The image check stays on for a missing descriptor, for a ValuePropertyDescriptor,
			' and for Object or Image typed properties. Any other property type turns it off.
			Me._shouldCheckForImageCellValue = True
			If Not Me._propertyDescriptor Is Nothing AndAlso Not TypeOf Me._propertyDescriptor Is ValuePropertyDescriptor Then
				Dim propertyType As Type = Me._propertyDescriptor.PropertyType

				If GetType(Object) IsNot propertyType AndAlso GetType(Image) IsNot propertyType AndAlso Not propertyType.IsSubclassOf(GetType(System.Drawing.Image)) Then
					Me._shouldCheckForImageCellValue = False
				End If
			End If

			Me._bound = True

			If Me.IsChaptered Then
				' Chaptered columns carry the ChapteredColumnType marker instead of the list's own
				' type.
				Me._dataType = GetType(ChapteredColumnType)

                Dim chaptedBand As UltraGridBand = If(Not Me._band Is Nothing AndAlso Not Me.Layout Is Nothing, Me.Layout.Bands.GetChildBand(Me), Nothing)

				' If the data binding manager's current list item is chaptered then
				' add that to the band's chaildbands collection.
				'
                Dim maxBandDepth As Integer = If(Me.Band.Layout IsNot Nothing, Me.Band.Layout.MaxBandDepthEnforced, UltraGridBand.MAX_BAND_DEPTH)
                ' Child bands are created only below the depth limit; e.g. with a limit of 10,
                ' bands at levels 0 to 8 get children and level 9 does not.
                If Me.Band.HierarchicalLevel < maxBandDepth - 1 Then
					Try
						' Get the list manager for the chaptered item.
						'
                        Dim property_ As String
                        ' Navigation path for the child list: the property name alone for a root
                        ' band, else the band's data member and the property joined by a dot, e.g.
                        ' "Customers" and "Orders" give "Customers.Orders".
                        If Me.Band.DataMember Is Nothing OrElse Me.Band.DataMember.Length < 1 Then
                            property_ = Me._propertyDescriptor.Name
                        Else
                            property_ = Me.Band.DataMember & "." & Me._propertyDescriptor.Name
                        End If

                        ' The binding context returns the manager for that navigation path under
                        ' the grid's data source.
                        Dim bmb As System.Windows.Forms.BindingManagerBase = Me.Band.Layout.Grid.BindingContext(Me.Band.Layout.Grid.DataSource, property_)

                        ' Get the band associated with the chaptered item.
                        ' Create a band if its null.
                        '
                        Dim childBand As UltraGridBand = chaptedBand
                        ' An existing child band for this column is reused. A new one is added,
                        ' and it starts hidden when the layout's new band load style is Hide.
                        If childBand Is Nothing Then
                            childBand = Me.Band.Layout.Bands.InternalAdd(Me.Band, Me, oldBands)

                            If Not Me.Layout Is Nothing AndAlso NewBandLoadStyle.Hide = Me.Layout.NewBandLoadStyleInEffect Then
                                childBand.Hidden = True
                            End If
                        End If

                        ' Initialize the corresponding list manager asuming its a list manager
                        ' than can give us information about the list so we can obtain the item
                        ' properites, etc.
                        '
                        childBand.InitListManager(bmb, property_, oldBands)

                    Catch

                    End Try

                End If ' Me.Band.HierarchicalLevel < maxBandDepth - 1

				' If the column is not chaptered
			Else
				Me._dataType = Me._propertyDescriptor.PropertyType

				' The data type may have changed, so the default editor is chosen again on next
				' use.
				Me.DirtyDefaultEditor()

				' Clear out the datacolumn that may have been cached by dataType property back in the day
				' when the column was bound to a data source and getting the DataColumn property, came from
				' the resolved property descriptor (which referred to the cached dataColumn).
				'
				Me._cachedDataColumn_lastPropDesc = Nothing ' dont need to do a compare to validate its existance in the new dataSource
				' Both cached values are cleared together, so the next lookup resolves the data
				' column from the new descriptor.
				Me._cachedDataColumn = Nothing
			End If
		End Sub


		''' <summary>
		''' Gets the resolved PropertyDescriptor for the column.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property PropertyDescriptor() As PropertyDescriptor
			Get
				Return Me._propertyDescriptor
			End Get
		End Property

#Region "Level"

		''' <summary>
		''' Gets or sets the object's level (where 0 represents the first row in a band). 
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_Level")> _
		<LocalizedCategoryAttribute("LC_Appearance")> _
		Public Property Level() As Integer
			Get
				Return Me._level
			End Get
			Set(ByVal Value As Integer)
				' Valid levels run from 0 to LevelCount - 1; with a single level only 0 passes.
				If Value < 0 OrElse Value >= Me.Band.LevelCount Then
					Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_69"), Value, SR.GetString("LE_ArgumentOutOfRangeException_311"))
				End If

				' Set the level only if the bands level count is more than 1 or else
				' we don't want change from one default value to another.
				'
				If Me._level <> Value AndAlso Me.Band.LevelCount > 1 Then
					Me.InternalSetLevel(Value, True)
				End If

			End Set
		End Property

		''' <summary>
		''' Returns true if the column is the first visible column on it's level. 
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property IsFirstVisibleColumnOnLevel() As Boolean
			Get
				' Optimization. Instead of walking the array of columns, use the OrderedColumnHeaders
				' collection to find out the first visible header.
				'
				Return Me Is Me._band.OrderedColumnHeaders.FirstVisibleHeader.Column
			End Get
		End Property

#End Region ' Level

#Region "Format"

		''' <summary>
		''' Gets or sets property determnining the appearance of string values displayed in a column.
		''' </summary>
		''' <value>
		''' <p class="body">If blank (the default), values formatted according to the data type of the underlying data.  For discussion of formatting strings, see <b>SetFormaN Method</b> of <b>Column Object</b> in on-line help.</p>
		''' </value>
        ''' <returns>Value determining the appearance of string values displayed in a column.</returns>
		''' <remarks>
		''' <p class="body">Format strings take effect only when the user is not in edit mode. Once users place a cell in edit mode, they can change the value without being hampered by the format string.</p>
		''' </remarks>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_Format"), _
        LocalizableAttribute(True), _
		LocalizedCategoryAttribute("LC_Appearance")> _
		Public Property Format() As String
			Get
				' Optimized so we don't use appearance if no property has been set.
				'
                Return Me._format
			End Get
			Set(ByVal Value As String)
                ' Nothing and an empty string count as different. Nothing means not serialized,
                ' while an empty string is serialized.
                If Not String.Equals(Me._format, Value) Then
                    Me._format = Value

                    Me.NotifyPropChange(PropertyIds.ColumnFormat)
                End If
			End Set
		End Property

		Protected Friend Function ShouldSerializeFormat() As Boolean
			Return Not Me._format Is Nothing
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetFormat()
			' Clears the field directly without a property change notification.
			Me._format = Nothing
		End Sub

#End Region ' Format

#Region "FormatInfo Property"

		''' <summary>
		''' Specify culture info used to format the values in a column.
		''' </summary>
		''' <value>
		''' <p class="body">This property specifies culture info used to format the values in a column.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">If this is NULL, then CurrentUICulture is used.</p>
		''' </remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public Property FormatInfo() As IFormatProvider
			Get
				' Optimized so we don't use appearance if no property has been set.
				'
				Return Me._formatInfo
			End Get
			Set(ByVal Value As IFormatProvider)
                ' Reference comparison: a different provider instance with the same settings still
                ' counts as a change.
                If Me._formatInfo IsNot Value Then
                    Me._formatInfo = Value

                    ' The parsed mask depends on the format provider, so it must be rebuilt.
                    Me.ClearCachedParsedMask()

                    Me.NotifyPropChange(PropertyIds.ColumnFormat)
				End If
			End Set
		End Property


#End Region ' FormatInfo Property

#Region "IsReadOnly"

		''' <summary>
		''' Gets whether the column is read only or not.
		''' </summary>

		<Browsable(False)> _
		Public ReadOnly Property IsReadOnly() As Boolean
			Get
                ' A read-only bound list makes every bound column read-only. Unbound columns are
                ' never read-only through this property.
                If Me.Band.IsBoundListReadOnly AndAlso Me.IsBound Then
                    Return True
                End If

				Return Me.IsBound AndAlso Me.PropertyDescriptor.IsReadOnly
			End Get
		End Property

#End Region ' IsReadOnly

#Region "Group"

        ''' <summary>
        ''' The group that contains this column.
        ''' </summary>
        <LocalizedDescriptionAttribute("LD_AppearanceCache_P_Group")> _
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Group() As UltraGridGroup
            Get
                Return Me._group
            End Get
            Set(ByVal Value As UltraGridGroup)
                ' When setting to null we want to maintain the columns current index, so pass "-1"
                ' 
                If Value IsNot Me.Group Then
                    Me.SetGroup(Value, -1, Me._level)
                End If
            End Set
        End Property

#End Region ' Group

#Region "IsBound"

		''' <summary>
		''' Gets if the column is bound to the underlying data source or not.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsBound() As Boolean
			Get
				Return Me._bound
			End Get
		End Property

#End Region ' IsBound

#Region "Key"

		''' <summary>
		'''  Key used to identify the object in the containing KeyedCollection object. Will return an empty string if the object is not currently part of a collection.
		''' </summary>
		''' <value>
		''' <p class="body">The grid identifies <b>Column</b> objects by name in all collections and many methods and properties. This is important to remember when programmatically adding columnss to the grid.  This property is Read/Write.</p>
		''' <p class="body">The Key must be unique within the collection.</p>
		''' <p class="body">Keys are also used to instantiate specific fonts or <b>Appearance</b> objects.</p>
		''' </value>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_Key"), _
		LocalizedCategoryAttribute("LC_Default"), _
		MergablePropertyAttribute(False), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides Property Key() As String
			Get
                ' A bound column's key always comes from its descriptor name. A key stored on the
                ' base object is ignored while bound.
                If Me.IsBound AndAlso Me._propertyDescriptor IsNot Nothing Then
					Return Me._propertyDescriptor.Name
				Else
					Return MyBase.Key
				End If
			End Get
			Set(ByVal Value As String)
                ' Renaming a bound column is refused in display, print and export layouts.
                ' Elsewhere it is stored, but the getter keeps returning the descriptor name.
                If Me.IsBound = True AndAlso Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                    If Me._band.Layout.IsDisplayLayout OrElse Me._band.Layout.IsPrintLayout OrElse Me._band.Layout.IsExportLayout Then
                        Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_71"))
                    End If
                End If

				If Not Me.Key.Equals(Value) Then
                    ' The column leaves the calc network under its old key and rejoins under the
                    ' new one, so formula references follow the rename.
                    Me.FormulaHolder.RemoveReferenceFromCalcNetwork()

					MyBase.Key = Value

                    Me.FormulaHolder.AddReferenceToCalcNetwork()

                    Me.NotifyPropChange(PropertyIds.Key, Nothing)
				End If
			End Set
		End Property

		Friend Sub InternalResetInternedKey()
			Me.ResetInternedKey()
		End Sub

		Public Overrides Function ShouldSerializeKey() As Boolean

			' Bound keys come from the data source and are never serialized; unbound keys
			' serialize only when non-empty.
			If Me._bound Then
				Return False
			Else
				Return Me.Key.Length > 0
			End If
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Overloads Overrides Sub ResetKey()
			' A bound column's key cannot be reset.
			If Not Me.IsBound Then
				MyBase.Key = String.Empty
			End If
		End Sub

#End Region ' Key

#Region "Activation"

		''' <summary>
		''' Determines whether users can scroll a cell into view and activate it. It is also used for editing 
		''' </summary>
		''' <value>
		''' <p class="body">AllowEdit (default),NoEdit, Disabled, ActivateOnly </p>
		''' </value>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_CellActivation"), LocalizedCategoryAttribute("LC_Behavior")> _
		Public Property CellActivation() As Activation
			Get
				' Optimized so we don't use appearance if no property has been set.
				'
				Return Me._activation
			End Get
			Set(ByVal Value As Activation)
                ' Rejects values outside the enumeration, such as an integer cast to Activation.
                If Not [Enum].IsDefined(GetType(Activation), Value) Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_32"))
                If Me._activation <> Value Then
                    Me._activation = Value

                    Me.NotifyPropChange(PropertyIds.Activation, Nothing)
                End If
			End Set
		End Property

		Protected Function ShouldSerializeCellActivation() As Boolean

            ' AllowEdit is the default and is not serialized.
            Return Me._activation <> Activation.AllowEdit
        End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCellActivation()
            Me.CellActivation = Activation.AllowEdit
		End Sub

#End Region

#Region "CellAppearance"

		''' <summary>
		''' Determines the appearance for all the unselected cells in the column.
		''' </summary>
		<LocalizedCategoryAttribute("LC_Appearance"), _
		LocalizedDescriptionAttribute("LD_AppearanceCache_P_CellAppearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property CellAppearance() As AppearanceBase
			Get
                ' The holder is created lazily and hooked up only once. Its collection is
                ' reassigned on every access, so it follows the current layout's appearances.
                If Me._cellAppearanceHolder Is Nothing Then
                    Me._cellAppearanceHolder = New AppearanceHolder
                    AddHandler Me._cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If ' Me._cellAppearanceHolder Is Nothing

                If Me.Layout IsNot Nothing Then
                    Me._cellAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me._cellAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
                ' The setter runs even for the same value when the holder has no appearance yet.
                ' E.g. assigning Nothing to a fresh holder still raises a notification.
                If Me._cellAppearanceHolder Is Nothing OrElse Not Me._cellAppearanceHolder.HasAppearance OrElse Value IsNot Me._cellAppearanceHolder.Appearance Then
                    If Me._cellAppearanceHolder Is Nothing Then
                        Me._cellAppearanceHolder = New AppearanceHolder
                        AddHandler Me._cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If ' Me._cellAppearanceHolder Is Nothing

                    If Me.Layout IsNot Nothing Then
                        Me._cellAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    Me._cellAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.CellAppearance)
                End If
			End Set
		End Property

#End Region ' CellAppearance

#Region "CellButtonAppearance"

		''' <summary>
		''' Determines how the buttons in the column's cells will be rendered.
		''' </summary>
		''' <value>
		''' <p class="body">The <b>CellButtonAppearance</b> property is used to set an <b>Appearance</b> object for a specifed button object.</p>
		''' </value>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_CellButtonAppearance"), _
		LocalizedCategoryAttribute("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property CellButtonAppearance() As AppearanceBase
			Get
                If Me._cellButtonAppearanceHolder Is Nothing Then
                    Me._cellButtonAppearanceHolder = New AppearanceHolder
                    AddHandler Me._cellButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If ' Me._cellButtonAppearanceHolder Is Nothing

                If Me.Layout IsNot Nothing Then
                    Me._cellButtonAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me._cellButtonAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
                If Me._cellButtonAppearanceHolder Is Nothing OrElse Not Me._cellButtonAppearanceHolder.HasAppearance OrElse Value IsNot Me._cellButtonAppearanceHolder.Appearance Then
                    If Me._cellButtonAppearanceHolder Is Nothing Then
                        Me._cellButtonAppearanceHolder = New AppearanceHolder
                        AddHandler Me._cellButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If ' Me._cellButtonAppearanceHolder Is Nothing

                    If Me.Layout IsNot Nothing Then
                        Me._cellButtonAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    Me._cellButtonAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(PropertyIds.CellButtonAppearance)
                End If
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCellButtonAppearance() As Boolean
			Get
                ' False until an appearance is actually held. Reading CellButtonAppearance alone
                ' does not make this true.
                Return Me._cellButtonAppearanceHolder IsNot Nothing AndAlso Me._cellButtonAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeCellButtonAppearance() As Boolean
            ' Both an appearance and the holder's own check are required before serializing.
            Return Me.HasCellButtonAppearance AndAlso Me._cellButtonAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCellButtonAppearance()
            ' Notify of the prop change only if we had the appearance to reset otherwise
            ' the designer dirty state gets set.
            '
            If Me.HasCellButtonAppearance Then
                Me._cellButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.CellButtonAppearance)
            End If
		End Sub

#End Region ' CellButtonAppearance

#Region "ValueList"

		''' <summary>
		''' The value list to associate with the column or band.
		''' </summary>
		''' <value>
		''' <p class="body"><b>ValueList</b> provides a set of choices that show in a drop-down list of multiple-choice values, or in a popup window consisting of option buttons.</p>
		''' <p class="body">There are two types of value lists:</p>
		''' <ul compact>
		''' <li><b>Independent</b>&#160;value lists are those created and added through the <b>Override.ValueLists</b> collection. Independent value lists can work with&#160;either bound or unbound columns.</li>
		''' <li><b>Bound</b> value lists are those created by references within a table schema and added through the Columns' Add method.</li>
		''' </ul>
		''' <p class="note"><b>Note   </b>A value list may be associated with more than one column. In this way, multiple columns can share the same value list object.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">If its value is Nothing, then its determined by the ValueList of its containing band.</p>
		''' </remarks>
		<LocalizedCategoryAttribute("LC_Behavior"), _
		LocalizedDescriptionAttribute("LD_AppearanceCache_P_ValueList"), _
		Editor(GetType(ValueListEditor), GetType(UITypeEditor)), _
		TypeConverter(GetType(IValueListTypeConverter)), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property ValueList() As IValueList
			Get
                ' Three sources, tried in order: the constraint's enumeration, a pending internal
                ' list id, then a pending drop-down control name. The last two are left over from
                ' layout deserialization.
                Dim list As IValueList = Me.Constraint.Enumeration
                If list IsNot Nothing Then
                    ' If a databound/unbound ddulist or matrix control is 
                    ' manually disposed then set the ValueList property to null.
                    '
                    If TypeOf list Is Control AndAlso CType(list, Control).IsDisposed AndAlso Not Me._inValueListSet Then
                        Me.ValueList = Nothing
                        Return Nothing
                    End If

                    Return list
                End If

                If Me._valueListId <> 0 AndAlso Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                    list = Me._band.Layout.ValueLists.GetValueListFromInternalID(Me._valueListId)
                    ' Assigned through the setter so the list gets the same checks and event
                    ' hookup as an explicit assignment.
                    Me.ValueList = list
                    Me.DirtyDefaultEditor()

                ElseIf Me._valueListControlName IsNot Nothing Then
                    list = Me.FindDropDownFromName(Me._valueListControlName)
                    Me.ValueList = list
                    Me.DirtyDefaultEditor()
                End If

                ' Pending references are cleared after a single attempt, even when no matching
                ' list or control was found.
                Me._valueListId = 0
                Me._valueListControlName = Nothing

                Return list
            End Get
			Set(ByVal Value As IValueList)
                ' Assigning the same instance does nothing and raises no notification.
                If Me.Constraint.Enumeration Is Value Then Return

					' We need to allow the resetting of the resolved list to be done
					' because when the ActiveCell is exited, it disposes of the edit
					' control which causes the valuelist to set this flag to false.
					' Otherwise, we'll end up looping back in here endlessly.
					'
                Dim prevValueListSetStatus As Boolean = Me._inValueListSet
                ' The previous flag is saved and restored rather than cleared, so nested
                ' assignments keep the outer call's guard in place.
                Me._inValueListSet = True

                Try

                    Dim newList As ValueList

                    If (Not Value Is Nothing) AndAlso (TypeOf (Value) Is ValueList) Then
                        newList = CType(Value, ValueList)

                        If Not Me.Layout Is Nothing Then
                            ' A ValueList must share this layout's appearances. One with none, or
                            ' with disposed ones, is given the layout's appearances. One tied to
                            ' another collection is rejected.
                            If newList.Appearances Is Nothing OrElse newList.Appearances.Disposed Then
                                newList.InitAppearances(Me.Band.Layout.Appearances)
                            ElseIf Not newList.Appearances Is Me._band.Layout.Appearances Then
                                Throw New ArgumentException(SR.GetString("LE_ArgumentException_72"), SR.GetString("LE_ArgumentException_312"))
                            End If
                        End If ' Me.Layout IsNot Nothing
                    End If

                    ' If this is an active cell in edit mode, then we must call ExitEditMode
                    ' to cancel the edit mode or otherwise the editor doesn't refresh and so
                    ' the uneditable part of a dropdown list wouldn't get refreshed after
                    ' setting the value list, for example.
                    '
                    ' Only show the value list in the uneditable region when the ActiveCell is 
                    ' in edit mode and you are not when not presetning some control on the cell.
                    ' In all other cases we are not in edit mode. This primarily prevents value
                    ' list being shown for the active cell inside the edit control which is 
                    ' basically a readonly text box because it has its ReadOnlyShowsEditor set 
                    ' to false.
                    ' 
                    If Not Me.Layout Is Nothing AndAlso Not Me.Layout.ActiveCell Is Nothing AndAlso _
                        Me.Layout.ActiveCell.IsInEditMode AndAlso Me Is Me.Layout.ActiveCell.Column Then

                        ' Leaving edit mode before swapping the list lets the editor refresh with
                        ' the new list.
                        Me.Layout.ActiveCell.ExitEditMode(False, True)
                    End If

                    Dim sortedList As ValueList = TryCast(Value, ValueList)

                    ' Remove the prop change notification from any previously set value list.
                    If Not Me.Constraint.Enumeration Is Nothing AndAlso TypeOf (Me.Constraint.Enumeration) Is ValueList Then
                        Dim lastList As ValueList = DirectCast(Me.Constraint.Enumeration, ValueList)
                        ' The old list is unhooked before replacement so its changes no longer
                        ' reach this column.
                        RemoveHandler lastList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If ' Me.Constraint.Enumeration IsNot Nothing


                    Me.Constraint.Enumeration = Value
                    ' If the enumeration is being explicitly set then remove the value list constraint
                    '
                    If (Me.XsdSuppliedConstraints And XsdConstraintFlags.Enumeration) <> 0 Then
                        ' An explicit assignment overrides an enumeration that came from an XSD
                        ' schema.
                        Me.XsdSuppliedConstraints = XsdSuppliedConstraints And Not XsdConstraintFlags.Enumeration
                    End If

                    If sortedList IsNot Nothing Then
                        ' Set this for the value list also.
                        AddHandler sortedList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.DirtyDefaultEditor()
                    Me.NotifyPropChange(PropertyIds.ValueList, Nothing)
                Finally

                    Me._inValueListSet = prevValueListSetStatus
                End Try
            End Set
		End Property

		''' <summary>
		''' Returns true when ValueList should be serialized.
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeValueList() As Boolean
			' Pending deserialized references count too, so an unresolved list still round-trips.
			Return Me.HasValueList
		End Function

		''' <summary>
		''' Reset the ValueList to its initial value
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetValueList()
			Me.ValueList = Nothing
			' The setter never touches the pending id and name, so they are cleared here as well.
			Me._valueListId = 0
			Me._valueListControlName = Nothing

			Me.DirtyDefaultEditor()
		End Sub

		' Added HasValueList property
		'
		''' <summary>
		''' Returns true if this column has a value list.
		''' </summary>
		Friend ReadOnly Property HasValueList() As Boolean
			Get
				Return Me.Constraint.HasEnumeration OrElse Me._valueListId <> 0 OrElse Not Me._valueListControlName Is Nothing
			End Get
		End Property

#End Region ' ValueList

#Region "HasCellAppearance"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCellAppearance() As Boolean
			Get
                Return Me._cellAppearanceHolder IsNot Nothing AndAlso Me._cellAppearanceHolder.HasAppearance
			End Get
		End Property

		' Addded the ShouldSerialize method for the appearance property so that NuGen
		' used by Developer studio serializes the collapsed appearance correctly and 
		' doesn't store the reset values for various properties of the appearance such
		' as unit types, font class name (these get stored as empty strings).
		'
		Protected Function ShouldSerializeCellAppearance() As Boolean
            ' Both an appearance and the holder's own check are required; reset values on the
            ' appearance are not written out.
            Return Me.HasCellAppearance AndAlso Me._cellAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCellAppearance()
            If Me.HasCellAppearance Then
                Me._cellAppearanceHolder.Reset()
                ' Notifies only when an appearance existed, so resetting an empty appearance
                ' leaves the designer's dirty state alone.
                Me.NotifyPropChange(PropertyIds.CellAppearance)
            End If
		End Sub

#End Region ' HasCellAppearance

#Region "AutoEdit"

		''' <summary>
		''' Determines whether or not an edit control automatically appears when a cell is active
		''' </summary>
		''' <remarks>
		''' <p class="body">Its generally set when defining the layout of the grid.</p>
		''' </remarks>
		<LocalizedCategoryAttribute("LC_Behavior"), _
		LocalizedDescriptionAttribute("LD_AppearanceCache_P_AutoEdit")> _
			Public Property AutoEdit() As Boolean
			Get
				' Optimized so we don't use appearance if no property has been set.
				'
				Return Me._autoEdit
			End Get
			Set(ByVal Value As Boolean)
                If Me._autoEdit <> Value Then
                    Me._autoEdit = Value

                    Me.NotifyPropChange(PropertyIds.AutoEdit, Nothing)
                End If
			End Set
		End Property

		Protected Function ShouldSerializeAutoEdit() As Boolean
			' True is treated as the default; only False is serialized.
			Dim _default As Boolean = True
            Return Me._autoEdit <> _default
        End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAutoEdit()
            ' Writes the field directly, so no notification is raised.
            Me._autoEdit = True
		End Sub

#End Region ' AutoEdit

#Region "MinDate"

		''' <summary>
		''' Resets MinDate.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinDate()
			' Just call the reset on MinValue since MinDate is a wrapper around MinValue.
			'
			Me.ResetMinValue()
		End Sub

		''' <summary>
		''' Resets MaxDate.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxDate()
			' Just call the reset on MaxValue since MaxDate is a wrapper around MaxValue.
			'
			Me.ResetMaxValue()
		End Sub

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Obsolete("Use MinValue property instead", False)> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Property MinDate() As DateTime
			Get
				Dim _defaultMin, _defaultMax As DateTime
				Me.SetMinDateMaxDateDefault(_defaultMin, _defaultMax)

                ' Any non-DateTime MinValue, including Nothing, yields the default from
                ' SetMinDateMaxDateDefault.
                If TypeOf MinValue Is DateTime Then Return CType(MinValue, DateTime)

                Return _defaultMin
			End Get
			Set(ByVal Value As DateTime)
                If Not Value.Equals(Me.MinValue) Then

                    ' Must not be later than MaxDate, which may itself be the default maximum.
                    If Value.CompareTo(Me.MaxDate) > 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_311"), Value, SR.GetString("LER_Exception_331"))
                    End If

                    Me.MinValue = Value
                End If
			End Set
		End Property

		<Browsable(False)> _
		<Obsolete("Use MaxValue property instead", False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Property MaxDate() As DateTime
			Get
				Dim _defaultMin, _defaultMax As DateTime
				Me.SetMinDateMaxDateDefault(_defaultMin, _defaultMax)

                ' Any non-DateTime MaxValue, including Nothing, yields the default maximum.
                If TypeOf MaxValue Is DateTime Then Return CType(MaxValue, DateTime)

                Return _defaultMax
			End Get
			Set(ByVal Value As DateTime)
                If Not Value.Equals(Me.MaxValue) Then

                    ' Must not be earlier than MinDate, which may itself be the default minimum.
                    If Value.CompareTo(Me.MinDate) < 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_311"), Value, SR.GetString("LER_Exception_332"))
                    End If

                    Me.MaxValue = Value
                End If
			End Set
		End Property

#End Region ' MinDate

#Region "MinValue"

		''' <summary>
		''' Specifies the minimum allowable value in a cell.
		''' </summary>
		''' <value>Property settings interact in following ways to determine the final value.
		''' <p class="body">Property settings interact in following ways to determine the final value.</p>
		''' <ol compact>
		''' <li>If no value is set, then grid uses the data type of the column.</li>
		''' <li>If MaxValue has been set, then grid vets the final cell value against it.</li>
		''' <li>If EditMask has been set, then grid vets the final cell value against the mask.</li>
		''' </ol>
		''' </value>
		<LocalizedDescriptionAttribute("LD_AppearanceCache_P_MinValue"), _
		LocalizableAttribute(True), _
		LocalizedCategoryAttribute("LC_Behavior"), _
        Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(UITypeEditor)), _
        TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter))> _
		Public Property MinValue() As Object
			Get
				Return Me.Constraint.MinInclusive
			End Get
			Set(ByVal Value As Object)
				' No check against MaxValue here; only the MinDate and MaxDate wrappers compare
				' the two bounds.
				Me.Constraint.MinInclusive = Value

				' If we are explicitly setting the MinValue then remove the xsd min constraint.
				'
				If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinInclusive) <> 0 Then
					Me.XsdSuppliedConstraints = XsdSuppliedConstraints And Not XsdConstraintFlags.MinInclusive
				End If
			End Set
		End Property

		''' <summary>
		''' Gets whether MinValue property should be serialized.
		''' </summary>
		Protected Friend Function ShouldSerializeMinValue() As Boolean
			' Serialized only when the value passes the serialization check, so Nothing and
			' unsupported types are left out.
			Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MinValue)
		End Function

		''' <summary>
		''' Resets MinValue to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinValue()
			Me.MinValue = Nothing
		End Sub
#End Region ' MinValue

#Region "MaxValue"

		''' <summary>
		''' Specifies the maximum allowable value in a cell.
		''' </summary>
		''' <value>Property settings interact in following ways to determine the final value.
		''' <p class="body">Property settings interact in following ways to determine the final value.</p>
		''' <ol compact>
		''' <li>If no value is set, then grid uses the data type of the column.</li>
		''' <li>If MinValue has been set, then grid vets the final cell value against it.</li>
		''' <li>If EditMask has been set, then grid vets the final cell value against the mask.</li>
		''' </ol>
		''' </value>
		<LocalizedCategoryAttribute("LC_Behavior"), _
		LocalizedDescriptionAttribute("LD_AppearanceCache_P_MaxValue"), _
		LocalizableAttribute(True), _
		TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter)), _
		Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
		Public Property MaxValue() As Object
			Get
				Return Me.Constraint.MaxInclusive
			End Get
			Set(ByVal Value As Object)
				' No check against MinValue here either.
				Me.Constraint.MaxInclusive = Value

				' If we are explicitly setting the MaxValue then remove the xsd max constraint.
				'
				If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxInclusive) <> 0 Then
					Me.XsdSuppliedConstraints = XsdSuppliedConstraints And Not XsdConstraintFlags.MaxInclusive
				End If
			End Set
		End Property

		''' <summary>
		''' Resets MaxValue to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxValue()
			Me.MaxValue = Nothing
		End Sub

		''' <summary>
		''' Gets whether MaxValue property should be serialized.
		''' </summary>
		Protected Friend Function ShouldSerializeMaxValue() As Boolean
			Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MaxValue)
		End Function

#End Region ' MaxValue

#Region "AutoSizeEdit"

		''' <summary>
		''' Determines whether or not the edit control will automatically be sized when portrayed.
		''' </summary>
		''' <remarks>
		''' <ul compact>
		''' <li>If DefaultableBoolean.True and the grid is being used to display a matrix control, the matrix control repopulates its items when sized or moved and rows and columns are reorganized according to a new item size. In this case <b>ItemAppearance</b> objects are redrawn awkwardly during sizing or moving. For this reason, you should generally set this value to DefaultableBoolean.False when using the grid to display a matrix control.</li>
		''' </ul>
		''' </remarks>
		<LocalizedCategoryAttribute("LC_Behavior"), _
		LocalizedDescriptionAttribute("LD_AppearanceCache_P_AutoSizeEdit")> _
		Public Property AutoSizeEdit() As DefaultableBoolean
			Get
				' Optimized so we don't use appearance if no property has been set.
				'
				Return Me._autoSizeEdit
			End Get
			Set(ByVal Value As DefaultableBoolean)
                ' Rejects values outside the enumeration.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_74"))
                If Me._autoSizeEdit <> Value Then
                    Me._autoSizeEdit = Value

                    Me.NotifyPropChange(PropertyIds.AutoSizeEdit, Nothing)
                End If
			End Set
		End Property

		Protected Function ShouldSerializeAutoSizeEdit() As Boolean
			' Default is not serialized.
			Return Me._autoSizeEdit <> DefaultableBoolean.Default
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAutoSizeEdit()
            ' Goes through the setter, so a notification is raised only if the value actually
            ' changes.
            Me.AutoSizeEdit = DefaultableBoolean.Default
		End Sub

#End Region ' AutoSizeEdit

#Region "ButtonDisplayStyle"

		''' <summary>
		''' Determines when ellipses or a dropdown list button should be visible for this column.
		''' </summary>
		<LocalizedCategoryAttribute("LC_Appearance"), _
		LocalizedDescriptionAttribute("LD_AppearanceCache_P_ButtonDisplayStyle")> _
		Public Property ButtonDisplayStyle() As ButtonDisplayStyle
			Get
				' Optimized so we don't use appearance if no property has been set.
				'
				Return Me._buttonDisplayStyle
			End Get
			Set(ByVal Value As ButtonDisplayStyle)
                ' Rejects values outside the enumeration.
                If Not System.Enum.IsDefined(GetType(ButtonDisplayStyle), Value) Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_75"))
                If Me._buttonDisplayStyle <> Value Then
                    Me._buttonDisplayStyle = Value

                    Me.NotifyPropChange(PropertyIds.ButtonDisplayStyle, Nothing)
                End If
			End Set
		End Property

		Protected Function ShouldSerializeButtonDisplayStyle() As Boolean
            ' OnMouseEnter is the default and is not serialized.
            Return Me._buttonDisplayStyle <> Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetButtonDisplayStyle()
            Me.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
		End Sub

#End Region ' ButtonDisplayStyle

	End Class

#End Region ' UltraGridColumn Class

End Namespace
