' Supplies the column's filter row, validation constraint, grouping and sorting settings. Several
' of them are resolved through a chain: the column's own value, then the band's override, then the
' layout's override, then a built-in default. The filter row defaults are worked out together from
' the column's data type and cached until the column's editor version number changes. Length,
' range and pattern settings live in a ValueConstraint that is created on first use, and setting
' any of them clears the matching schema-supplied flag. Nested helpers measure cell text while
' rows are traversed, build an InstanceDescriptor for designer code, and hide properties that do
' not apply to drop-down grids.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Reflection
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region

Namespace Infragistics.Win.UltraWinGrid

#Region "UltraGridColumn"

	Partial Public Class UltraGridColumn
		Inherits KeyedSubObjectBase
		Implements System.Runtime.Serialization.ISerializable
		Implements Infragistics.Win.UltraWinGrid.IValueListsCollectionProvider,
		 Infragistics.Win.Layout.ILayoutItem, Infragistics.Win.Layout.IGridBagConstraint,
		 UltraWinGrid.IEditType,
		 CalcEngine.IFormulaProvider

#Region "Private Variables"

		' Private variables


		' Resolved default values of the filter row related properties.
		'




		Private Shared ReadOnly MinColWidthSetting As Integer = 10

#End Region ' Private Variables

#Region "Properties"

#Region "FilterOperatorLocationResolved"

		Friend ReadOnly Property FilterOperatorLocationResolved() As FilterOperatorLocation
			Get
				' Check the column, the band's override and the layout's override for a value
				' set by the developer before falling back to the cached default.
				'
				If Me.ShouldSerializeFilterOperatorLocation() Then
					Return Me.FilterOperatorLocation
				End If

				If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperatorLocation() Then
					Return Me.Band.Override.FilterOperatorLocation
				End If

				If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperatorLocation() Then
					Return Me.Layout.Override.FilterOperatorLocation
				End If

				' The cached field is only filled inside VerifyFilterRowRelatedCache, so the call
				' must come before the read. Otherwise a stale value, or an unset one on first
				' use, would be returned.
				Me.VerifyFilterRowRelatedCache()
				Return Me._cachedDefaultFilterOperatorLocation
			End Get
		End Property

#End Region ' FilterOperatorLocationResolved

#Region "FilterOperatorEditor"

		''' <summary>
		''' Both editors are obtained from the layout, which receives this column. The column does
		''' not hold the editors itself.
		''' </summary>
		Friend ReadOnly Property FilterOperatorEditor() As EmbeddableEditorBase
			Get
				Return Me._band.Layout.GetFilterOperatorEditor(Me)
			End Get
		End Property

		Friend ReadOnly Property FilterOperandEditor() As EmbeddableEditorBase
			Get
				Return Me._band.Layout.GetFilterOperandEditor(Me)
			End Get
		End Property

#End Region ' FilterOperatorEditor

#Region "FilterOperatorDropDownItems"

		''' <summary>
		''' Uses the same precedence as FilterOperatorLocationResolved. VerifyFilterRowRelatedCache
		''' also calls this property while rebuilding its cache, so an explicitly set value feeds
		''' into whether the operator is hidden.
		''' </summary>
		Friend ReadOnly Property FilterOperatorDropDownItemsResolved() As FilterOperatorDropDownItems
			Get
				If Me.ShouldSerializeFilterOperatorDropDownItems() Then
					Return Me.FilterOperatorDropDownItems
				End If

				If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperatorDropDownItems() Then
					Return Me.Band.Override.FilterOperatorDropDownItems
				End If

				If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperatorDropDownItems() Then
					Return Me.Layout.Override.FilterOperatorDropDownItems
				End If

				Me.VerifyFilterRowRelatedCache()
				Return Me._cachedDefaultFilterOperatorDropDownItems
			End Get
		End Property

#End Region ' FilterOperatorDropDownItems

#Region "FilterOperatorDefaultValue"

		''' <summary>
		''' Uses the same precedence as the other resolved filter properties.
		''' VerifyFilterRowRelatedCache reads this while rebuilding, and the version is already
		''' updated by then, so the nested call does not start a second rebuild.
		''' </summary>
		Friend ReadOnly Property FilterOperatorDefaultValueResolved() As FilterOperatorDefaultValue
			Get
				If Me.ShouldSerializeFilterOperatorDefaultValue() Then
					Return Me.FilterOperatorDefaultValue
				End If

				If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperatorDefaultValue() Then
					Return Me.Band.Override.FilterOperatorDefaultValue
				End If

				If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperatorDefaultValue() Then
					Return Me.Layout.Override.FilterOperatorDefaultValue
				End If

				Me.VerifyFilterRowRelatedCache()
				Return Me._cachedDefaultFilterOperatorDefaultValue
			End Get
		End Property

#End Region ' FilterOperatorDefaultValue

#Region "VerifyFilterRowRelatedCache"

		''' <summary>
		''' The cache is rebuilt only when verifyEditorVersionNumber differs from the version
		''' recorded at the last rebuild. Example: a DateTime column gets Equals as the default
		''' operator, a DateTimePicker operand style and the six comparison items. A string column
		''' gets StartsWith, a Combo operand style and All items.
		''' </summary>
		Private Sub VerifyFilterRowRelatedCache()
			' Resolve all the default filter row related values in one place and
			' cache them under the column so they don't have to be recalculated
			' each time they are needed.
			'
			If Me._verifiedFilterRowCacheVersion <> Me.verifyEditorVersionNumber Then
				' The version is recorded before any value is computed.
				' FilterOperatorDefaultValueResolved and FilterOperatorDropDownItemsResolved,
				' called further down, re-enter this method, and they must find the cache already
				' marked current rather than recurse.
				Me._verifiedFilterRowCacheVersion = Me.verifyEditorVersionNumber

				' The location is reset on every rebuild, so a Hidden result from an earlier
				' rebuild does not persist once the items allow a choice again.
				Me._cachedDefaultFilterOperatorLocation = Win.UltraWinGrid.FilterOperatorLocation.WithOperand

				' Numeric and DateTime columns share the comparison-operator defaults and differ
				' only in operand style. Boolean columns get a single Equals item. Any other type
				' falls through to the text-style defaults.
				Dim type As Type = Me.DataType
				If Me.IsColumnNumeric OrElse GetType(DateTime) Is type Then

					Me._cachedDefaultFilterOperatorDefaultValue = Win.UltraWinGrid.FilterOperatorDefaultValue.Equals
					If GetType(DateTime) Is type Then
						Me._cachedDefaultFilterOperandStyle = UltraWinGrid.FilterOperandStyle.DateTimePicker
					Else
						Me._cachedDefaultFilterOperandStyle = UltraWinGrid.FilterOperandStyle.MaskedEdit
					End If

					Me._cachedDefaultFilterOperatorDropDownItems = Win.UltraWinGrid.FilterOperatorDropDownItems.Equals Or Win.UltraWinGrid.FilterOperatorDropDownItems.NotEquals Or Win.UltraWinGrid.FilterOperatorDropDownItems.LessThan Or Win.UltraWinGrid.FilterOperatorDropDownItems.LessThanOrEqualTo Or Win.UltraWinGrid.FilterOperatorDropDownItems.GreaterThan Or Win.UltraWinGrid.FilterOperatorDropDownItems.GreaterThanOrEqualTo
				ElseIf GetType(Boolean) Is type Then

					Me._cachedDefaultFilterOperatorDefaultValue = Win.UltraWinGrid.FilterOperatorDefaultValue.Equals
					Me._cachedDefaultFilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.UseColumnEditor
					Me._cachedDefaultFilterOperatorDropDownItems = Win.UltraWinGrid.FilterOperatorDropDownItems.Equals
				Else

					Me._cachedDefaultFilterOperatorDefaultValue = Win.UltraWinGrid.FilterOperatorDefaultValue.StartsWith
					Me._cachedDefaultFilterOperandStyle = UltraWinGrid.FilterOperandStyle.Combo
					Me._cachedDefaultFilterOperatorDropDownItems = Win.UltraWinGrid.FilterOperatorDropDownItems.All
				End If

				' Make sure the operator that is selected by default is among the drop down items.
				' 
				Dim coreDef As FilterOperatorDropDownItems = Me.Layout.GetAssociatedFilterDropDownItem(Me.FilterOperatorDefaultValueResolved)
				' ORing in the flag that goes with the resolved default operator keeps the default
				' selectable. For Boolean or numeric columns that flag is already Equals, so the
				' set does not change.
				Me._cachedDefaultFilterOperatorDropDownItems = Me._cachedDefaultFilterOperatorDropDownItems Or coreDef

				' The resolved items are counted, not the cached ones, so items set by the
				' developer on the column or an override decide the count. Shifting right one bit
				' at a time counts the set flags.
				Dim items As Integer = CInt(Me.FilterOperatorDropDownItemsResolved)
				Dim bitCount As Integer = 0
				While items <> 0
					If 0 <> (1 And items) Then
						bitCount = bitCount + 1
					End If
					items >>= 1
				End While

				' With one item or none there is nothing to choose, so the operator is hidden.
				' Example: a Boolean column with no overrides resolves to just Equals, giving a
				' bit count of 1 and a location of Hidden. An override of Equals Or NotEquals
				' gives a count of 2 and keeps WithOperand.
				If bitCount <= 1 Then
					Me._cachedDefaultFilterOperatorLocation = Win.UltraWinGrid.FilterOperatorLocation.Hidden
				End If

			End If
		End Sub

#End Region ' VerifyFilterRowRelatedCache

#Region "ResolveFilterOperatorAppearance"

		''' <summary>
		''' Bits still set in flags mark appearance properties that are not yet resolved. The
		''' column's own appearance is merged first, then the band and layout override appearances.
		''' The hard-coded defaults below apply only to bits that are still set after those merges.
		''' </summary>
		Friend Sub ResolveFilterOperatorAppearance(ByRef appData As AppearanceData, _
			ByRef flags As AppearancePropFlags)
			If Me.HasFilterOperatorAppearance Then
				Me.FilterOperatorAppearance.MergeData(appData, flags)
			End If

			Me.Band.MergeBLOverrideAppearances(appData, flags, UltraGridOverride.OverrideAppearanceIndex.FilterOperatorAppearance)

			' The border color falls back to the system ControlDark color. Xor clears the bit
			' because the If has just confirmed it is set, which marks the property as resolved
			' for later code.
			If 0 <> (flags And AppearancePropFlags.BorderColor) Then
				appData.BorderColor = SystemColors.ControlDark
				flags = flags Xor AppearancePropFlags.BorderColor
			End If


			' Same pattern as the border color: middle vertical image alignment fills the gap only
			' if nothing earlier supplied it.
			If 0 <> (flags And AppearancePropFlags.ImageVAlign) Then
				appData.ImageVAlign = VAlign.Middle

				flags = flags Xor AppearancePropFlags.ImageVAlign
			End If
		End Sub

#End Region ' ResolveFilterOperatorAppearance

		''' <summary>
		''' Created on first access and then reused, so each column keeps one operand owner info for
		''' its lifetime. The operator owner info below follows the same pattern.
		''' </summary>
		Friend ReadOnly Property FilterOperandEditorOwnerInfo() As FilterOperandEmbeddableEditorOwnerInfo
			Get
				If Me._filterOperandEditorOwnerInfo Is Nothing Then
					Me._filterOperandEditorOwnerInfo = New FilterOperandEmbeddableEditorOwnerInfo(Me)
				End If

				Return Me._filterOperandEditorOwnerInfo
			End Get
		End Property

		Friend ReadOnly Property FilterOperatorEditorOwnerInfo() As FilterOperatorEmbeddableEditorOwnerInfo
			Get
				If Me._filterOperatorEditorOwnerInfo Is Nothing Then
					Me._filterOperatorEditorOwnerInfo = New FilterOperatorEmbeddableEditorOwnerInfo(Me)
				End If

				Return Me._filterOperatorEditorOwnerInfo
			End Get
		End Property

		''' <summary>
		''' Determines the type of filtering which will be performed on the column.
		''' </summary>
		<LocalizedDescription("LD_UltraGridOverride_P_FilterComparisonType")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property FilterComparisonType() As FilterComparisonType
			Get
				Return Me._filterComparisonType
			End Get
			Set(ByVal value As FilterComparisonType)
				' Validation and notification run only when the value actually changes.
				' Re-assigning the current value is a no-op and raises no property change.
				If value <> Me._filterComparisonType Then
					GridUtils.ValidateEnum("FilterComparisonType", GetType(FilterComparisonType), value)
					Me._filterComparisonType = value

					Me.NotifyPropChange(PropertyIds.FilterComparisonType, Nothing)
				End If
			End Set
		End Property

		Protected Friend Function ShouldSerializeFilterComparisonType() As Boolean
			Return Win.UltraWinGrid.FilterComparisonType.Default <> Me._filterComparisonType
		End Function

		Public Sub ResetFilterComparisonType()
			Me.FilterComparisonType = Win.UltraWinGrid.FilterComparisonType.Default
		End Sub

		''' <summary>
		''' A zero value counts as unset at every level. The column is checked first, then the band
		''' override, then the layout override, and the final fallback is CaseInsensitive. Note that
		''' sorting falls back to CaseSensitive instead.
		''' </summary>
		Friend ReadOnly Property FilterComparisonTypeResolved() As FilterComparisonType
			Get
				Dim type As FilterComparisonType = Me.FilterComparisonType
				If 0 = CInt(type) Then
					If Me._band.HasOverride Then
						type = Me._band.Override.FilterComparisonType
					End If

					' The layout override is consulted only if the band override also left the
					' value at zero.
					If 0 = CInt(type) AndAlso Me._band.Layout.HasOverride Then
						type = Me._band.Layout.Override.FilterComparisonType
					End If
				End If

				If 0 = CInt(type) Then
					Return Win.UltraWinGrid.FilterComparisonType.CaseInsensitive
				Else
					Return type
				End If
			End Get
		End Property

		''' <summary>
		''' Created on first read, so even the getters of MaxLength, MinLength and the other
		''' constraint properties allocate the constraint object.
		''' </summary>
		Friend ReadOnly Property Constraint() As ValueConstraint
			Get
				If Nothing Is Me._valueConstraint Then
					Me._valueConstraint = New ValueConstraint
				End If

				Return Me._valueConstraint
			End Get
		End Property

		<Category("Behavior")> _
		<Description("The maximum length of the text that can be entered into a cell.")> _
		Public Property MaxLength() As Integer
			Get

				' An unbound column always reports the constraint's value. A bound column prefers
				' an explicitly set constraint, then the underlying DataColumn's MaxLength, and
				' returns 0 when there is no data column.
				If _bound = False Then
					Return Me.Constraint.MaxLength
				Else
					' If the developer set the constraint on the column object, use that,
					' even if the column is bound.
					' 
					If Me.ShouldSerializeMaxLength() Then
						Return Me.Constraint.MaxLength
					End If

					' Otherwise use the max length of the underlying data column.
					' 
					Dim dataColumn As DataColumn = Me.GetDataColumn()
					If Not dataColumn Is Nothing Then
						Return dataColumn.MaxLength
					End If

					Return 0
				End If
			End Get
			Set(ByVal Value As Integer)
				' Negative lengths are rejected before anything is stored. Unlike the other
				' constraint setters, this one stores the value and notifies even when it equals
				' the current one.
				If Value < 0 Then
					Throw New ArgumentOutOfRangeException("MaxLength", Value, SR.GetString("LER_ArgumentException_15"))
				End If

				Me.Constraint.MaxLength = Value

				' If the maxlength from the schema is overridden, clear the schema supplied
				' constraint flag.
				' 
				If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxLength) <> 0 Then
					' Clearing only the MaxLength bit leaves other schema flags alone. Example:
					' flags MaxLength Or RegexPattern become just RegexPattern.
					Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MaxLength)
				End If

				Me.NotifyPropChange(PropertyIds.MaxLengthColumn)
			End Set
		End Property

		Protected Friend Function ShouldSerializeMaxLength() As Boolean
			Return Me.Constraint.HasMaxLength
		End Function

		Public Sub ResetMaxLength()
			Me.MaxLength = 0
		End Sub

		''' <summary>
		''' The first value that cannot be entered in the column. Cell data cannot be equal to this value or
		''' greater than this value.
		''' </summary>
		<TypeConverter(GetType(PrimitiveTypeConverter))> _
		<Editor(GetType(PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		<Localizable(True)> _
		<Description("The first value greater than the maximum value that can be entered in the cell")> _
		<Category("Behavior")> _
		Public Property MaxValueExclusive() As Object
			Get
				Return Me.Constraint.MaxExclusive
			End Get
			Set(ByVal value As Object)
				' Check for reference equality here so that the changed flag is not set
				' in the designer when the same object is assigned.
				' 
				If Me.Constraint.MaxExclusive IsNot value Then
					' Because the comparison is by reference, assigning a separately boxed value
					' that is equal, such as 5 twice, still counts as a change and raises a
					' notification.
					Me.Constraint.MaxExclusive = value

					' If the maxvalue from the schema is overridden, clear the schema supplied
					' constraint flag.
					' 
					If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxExclusive) <> 0 Then
						Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MaxExclusive)
					End If

					Me.NotifyPropChange(PropertyIds.MaxValueExclusive)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxValueExclusive()
			Me.MaxValueExclusive = Nothing
		End Sub

		''' <summary>
		''' The value is serialized only when the shared serialization utility accepts its current
		''' value. Null is passed through to that utility as is.
		''' </summary>
		Protected Friend Function ShouldSerializeMaxValueExclusive() As Boolean
			Return (Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MaxValueExclusive))
		End Function

		''' <summary>
		''' The minimum length, in characters, needed to validate a cell's data.
		''' </summary>
		<Category("Behavior")> _
		<Description("The minimum number of characters allowed in the cell value.")> _
		Public Property MinLength() As Integer
			Get
				Return Me.Constraint.MinLength
			End Get
			Set(ByVal Value As Integer)
				' Only an actual change updates the constraint, clears the schema-supplied
				' MinLength flag and notifies.
				If Me.Constraint.MinLength <> Value Then
					Me.Constraint.MinLength = Value

					' If the minLength from the schema is overridden, clear the schema supplied
					' constraint flag.
					' 
					If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinLength) <> 0 Then
						Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MinLength)
					End If

					Me.NotifyPropChange(PropertyIds.MinLengthColumn)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeMinLength() As Boolean
			Return Me.Constraint.HasMinLength
		End Function

		Public Sub ResetMinLength()
			Me.MinLength = 0
		End Sub

		''' <summary>
		''' The first value below the minimum value that can be entered in the column.
		''' </summary>
		<Editor(GetType(PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		<TypeConverter(GetType(PrimitiveTypeConverter))> _
		<Category("Behavior")> _
		<Description("The first value less than the minimum value that can be entered in the cell")> _
		<Localizable(True)> _
		Public Property MinValueExclusive() As Object
			Get
				Return Me.Constraint.MinExclusive
			End Get
			Set(ByVal value As Object)
				If Me.Constraint.MinExclusive IsNot value Then
					Me.Constraint.MinExclusive = value

					' If the minvalue from the schema is overridden, clear the schema supplied
					' constraint flag.
					' 
					If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinExclusive) <> 0 Then
						Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MinExclusive)
					End If

					Me.NotifyPropChange(PropertyIds.MinValueExclusive)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinValueExclusive()
			Me.MinValueExclusive = Nothing
		End Sub

		Protected Friend Function ShouldSerializeMinValueExclusive() As Boolean
			Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.MinValueExclusive)
		End Function

		''' <summary>
		''' The regular expression for which cell data should be validated.
		''' </summary>
		<Category("Behavior")> _
		<Description("A regular expression to which the cell values must conform.")> _
		<Editor(GetType(Infragistics.Win.Design.RegexUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		Public Property RegexPattern() As String
			Get
				Return Me.Constraint.RegexPattern
			End Get
			Set(ByVal Value As String)
				' The shared String.Equals treats two Nothing values as equal. However, Nothing
				' and an empty string are not equal, so switching between them counts as a change.
				If Not String.Equals(Me.Constraint.RegexPattern, Value) Then
					Me.Constraint.RegexPattern = Value

					' If the regex pattern from the schema is overridden, clear the schema supplied
					' constraint flag.
					' 
					If (Me.XsdSuppliedConstraints And XsdConstraintFlags.RegexPattern) <> 0 Then
						Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.RegexPattern)
					End If

					Me.NotifyPropChange(PropertyIds.RegexPattern)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeRegexPattern() As Boolean
			Return Me.Constraint.HasRegexPattern
		End Function

		Public Sub ResetRegexPattern()
			Me.RegexPattern = Nothing
		End Sub

		''' <summary>
		''' A bit flag per constraint that came from a schema. The setters above clear their own bit
		''' when the developer assigns that constraint directly.
		''' </summary>
		Friend Property XsdSuppliedConstraints() As XsdConstraintFlags
			Get
				Return Me._xsdSuppliedConstraints
			End Get
			Set(ByVal value As XsdConstraintFlags)
				Me._xsdSuppliedConstraints = value
			End Set
		End Property

#Region "GroupByMode"

		<Description("Determines how the groups will be calculated for this column.")> _
		<Category("Behavior")> _
		Public Property GroupByMode() As GroupByMode
			Get
				Return Me._groupByMode
			End Get
			Set(ByVal value As GroupByMode)
				' The enum is validated only when the value changes, before it is stored and the
				' change is announced.
				If Me.GroupByMode <> value Then
					GridUtils.ValidateEnum(GetType(GroupByMode), value)
					Me._groupByMode = value
					Me.NotifyPropChange(PropertyIds.GroupByMode)
				End If
			End Set
		End Property

		Protected Friend Function ShouldSerializeGroupByMode() As Boolean
			Return Win.UltraWinGrid.GroupByMode.Default <> Me._groupByMode
		End Function

		Public Sub ResetGroupByMode()
			Me.GroupByMode = Win.UltraWinGrid.GroupByMode.Default
		End Sub

		''' <summary>
		''' Unlike the filter and sort settings, no band or layout override is consulted here. An
		''' unset (zero) mode resolves straight to Value.
		''' </summary>
		Friend ReadOnly Property GroupByModeResolved() As GroupByMode
			Get
				' Handle Default explicitly.
				If 0 <> CInt(Me.GroupByMode) Then
					Return Me.GroupByMode
				End If

				Return Win.UltraWinGrid.GroupByMode.Value
			End Get
		End Property

		Friend ReadOnly Property GroupByEvaluatorResolved() As IGroupByEvaluator
			Get
				' An evaluator assigned to the column wins. Otherwise the factory is asked on
				' every read, since nothing is cached here.
				If Me.GroupByEvaluator IsNot Nothing Then
					Return Me.GroupByEvaluator
				End If

				Return GroupByEvaluatorFactory.CreateEvaluator(Me)
			End Get
		End Property

#End Region ' GroupByMode

		''' <summary>
		''' Determines whether the designer is rendering the control.
		''' </summary>
		Private ReadOnly Property IsInDesigner() As Boolean
			Get

				' Each link from band to layout to grid is checked before the grid is used as
				' design information. Any missing link, or a grid not in design mode, yields
				' False.
				If Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing AndAlso Me._band.Layout.Grid IsNot Nothing Then
					Dim designInfo As Infragistics.Win.UltraWinGrid.Design.IGridDesignInfo = Me.Band.Layout.Grid

					If Not designInfo Is Nothing AndAlso designInfo.DesignMode Then
						Return True
					End If
				End If

				Return False
			End Get
		End Property

#Region "SortComparisonType"

		<Description("Determines the type of sorting which will be performed the column.")> _
		<Category("Behavior")> _
		Public Property SortComparisonType() As SortComparisonType
			Get
				Return Me._sortComparisonType
			End Get
			Set(ByVal value As SortComparisonType)
				' The enum is validated only on change, and the notification fires only on change.
				If Me.SortComparisonType <> value Then
					GridUtils.ValidateEnum(GetType(SortComparisonType), value)
					Me._sortComparisonType = value
					Me.NotifyPropChange(PropertyIds.SortComparisonType)
				End If
			End Set
		End Property

		Protected Friend Function ShouldSerializeSortComparisonType() As Boolean
			Return Win.UltraWinGrid.SortComparisonType.Default <> Me._sortComparisonType
		End Function

		Public Sub ResetSortComparisonType()
			Me.SortComparisonType = Win.UltraWinGrid.SortComparisonType.Default
		End Sub

		''' <summary>
		''' Zero counts as unset at each level. The property tolerates a column with no band or
		''' layout by skipping those checks, and the final fallback is CaseSensitive.
		''' </summary>
		Friend ReadOnly Property SortComparisonTypeResolved() As SortComparisonType
			Get
				If 0 <> CInt(Me.SortComparisonType) Then
					Return Me.SortComparisonType
				End If

				If Me.Band IsNot Nothing AndAlso Me.Band.HasOverride AndAlso 0 <> CInt(Me.Band.Override.SortComparisonType) Then
					Return Me.Band.Override.SortComparisonType
				End If

				If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso Me.Band.Layout.HasOverride AndAlso 0 <> CInt(Me.Band.Layout.Override.SortComparisonType) Then
					Return Me.Band.Layout.Override.SortComparisonType
				End If

				Return Win.UltraWinGrid.SortComparisonType.CaseSensitive
			End Get
		End Property

#End Region ' SortComparisonType

#End Region ' Properties

#Region "Nested Types"

#Region "AppearanceCache"

		Private NotInheritable Class AppearanceCache
			Friend data As AppearanceData
		End Class

#End Region ' AppearanceCache

#Region "TraverseRowsCallback"

		''' <summary>
		''' Measures the widest cell text of the column while rows are visited, for use as a
		''' computed width. nRows limits how many data rows are measured, and zero means no limit. A
		''' positive maxWidth caps the result.
		''' </summary>
		Private Class TraverseRowsCallback
			Implements RowsCollection.IRowCallback

			Private band As UltraGridBand = Nothing
			Private column As UltraGridColumn = Nothing
			Private nRows As Integer = 0
			Private calculatedRowCount As Integer = 0
			Friend width As Integer = 0
			Private maxWidth As Integer = 0
			Private gr As Graphics = Nothing
			Private stringFormat As StringFormat = Nothing
			''' <summary>
			''' Used as a set of row collections whose summaries were already measured. The
			''' DBNull.Value entries carry no meaning.
			''' </summary>
			Private rowsCollectionSummaryWidthCalculated As Hashtable = New Hashtable()

			Friend Sub New(ByVal column As UltraGridColumn, ByVal gr As Graphics, ByVal stringFormat As StringFormat, ByVal nRows As Integer, ByVal maxWidth As Integer)
				Me.nRows = nRows
				Me.calculatedRowCount = 0
				Me.band = column.Band
				Me.column = column
				Me.width = 0
				Me.maxWidth = maxWidth
				Me.gr = gr
				Me.stringFormat = stringFormat
			End Sub

			Private Function ProcessRow(ByVal row As UltraGridRow) As Boolean Implements RowsCollection.IRowCallback.ProcessRow
				' Group-by rows are skipped and not counted toward nRows, so only data rows
				' contribute width.
				If TypeOf row Is UltraGridGroupByRow Then
					Return True
				End If

				Me.calculatedRowCount += 1
				Me.width = Math.Max(Me.width, Me.column.CalculateCellTextWidth(row, Me.gr, Me.stringFormat, Me.maxWidth))

				' Summary widths are measured only when every row is being visited (nRows = 0),
				' and only once per parent row collection. This avoids measuring the same
				' summaries again for every sibling row.
				If Me.nRows = 0 AndAlso Not Me.rowsCollectionSummaryWidthCalculated.ContainsKey(row.ParentCollection) Then
					Me.rowsCollectionSummaryWidthCalculated.Add(row.ParentCollection, DBNull.Value)
					Me.width = Math.Max(Me.width, Me.column.CalculateMaxSummaryTextWidth(Me.maxWidth, row))
				End If

				' Example: with maxWidth 200, a cell measuring 250 clamps width to 200 and returns
				' False, because no later row can raise the result above the cap.
				If Me.maxWidth > 0 AndAlso Me.width > Me.maxWidth Then
					Me.width = Me.maxWidth
					Return False
				End If

				' Example: with nRows 5, the fifth data row processed returns False. Group-by rows
				' in between do not advance the count.
				If Me.nRows <> 0 AndAlso Me.calculatedRowCount >= Me.nRows Then
					Return False
				End If

				Return True
			End Function
		End Class

#End Region ' TraverseRowsCallback

#Region "UltraGridColumnTypeConverter"

		''' <summary>
		''' Lets the designer emit constructor calls for columns, and hides properties that do not
		''' apply when the column belongs to a drop-down grid.
		''' </summary>
		Public NotInheritable Class UltraGridColumnTypeConverter
			Inherits ExpandableObjectConverter

			Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			''' <summary>
			''' The constructor chosen is the shortest overload that still carries the column's
			''' group, sort or value list data. The InstanceDescriptor is marked incomplete, so
			''' remaining property values are serialized separately. If reflection finds no matching
			''' constructor, the base converter handles the request.
			''' </summary>
			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
				If destinationType Is Nothing Then
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_20"))
				End If

				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is UltraGridColumn Then
					Dim column As UltraGridColumn = CType(value, UltraGridColumn)
					Dim ctor As ConstructorInfo
					' Minus one means the column is not in a group, or not among the band's sorted
					' columns. These two indexes select the constructor.
					Dim groupIndex As Integer = If(column.Group IsNot Nothing, column.Group.Columns.IndexOf(column), -1)
					Dim sortIndex As Integer = If(column.Band IsNot Nothing AndAlso column.Band.SortedColumns IsNot Nothing, column.Band.SortedColumns.IndexOf(column), -1)
					Dim unboundPosition As Integer = column.UnboundRelativePosition
					Dim _valueListId As Object = Nothing
					Dim columnValueList As IValueList = column.ValueList

					' The value list is identified by its InternalID for a ValueList, or by its
					' Name for an UltraDropDown. Any other IValueList leaves the id as Nothing.
					If TypeOf columnValueList Is ValueList Then
						_valueListId = CType(columnValueList, ValueList).InternalID
					ElseIf TypeOf columnValueList Is UltraDropDown Then
						_valueListId = CType(columnValueList, UltraDropDown).Name
					End If

					' Precedence: group and sort together (nine arguments), group only, sort only,
					' value list id, non-negative unbound position, and finally the key alone.
					' Example: an ungrouped column at sort index 2 uses the six-argument
					' constructor {key, unboundPosition, valueListId, 2, SortIndicator,
					' isGroupBy}.
					If groupIndex >= 0 AndAlso sortIndex >= 0 Then
						ctor = GetType(UltraGridColumn).GetConstructor(New Type() {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(Integer), GetType(Integer), GetType(Integer), GetType(SortIndicator), GetType(Boolean)})
					ElseIf groupIndex >= 0 Then
						ctor = GetType(UltraGridColumn).GetConstructor(New Type() {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(Integer), GetType(Integer)})
					ElseIf sortIndex >= 0 Then
						ctor = GetType(UltraGridColumn).GetConstructor(New Type() {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(SortIndicator), GetType(Boolean)})
					ElseIf _valueListId IsNot Nothing Then
						ctor = GetType(UltraGridColumn).GetConstructor(New Type() {GetType(String), GetType(Integer), GetType(Object)})
					ElseIf unboundPosition >= 0 Then
						ctor = GetType(UltraGridColumn).GetConstructor(New Type() {GetType(String), GetType(Integer)})
					Else
						ctor = GetType(UltraGridColumn).GetConstructor(New Type() {GetType(String)})
					End If

					' The argument arrays repeat the selection conditions in the same order, so
					' each array matches the parameter list of the constructor chosen above.
					If ctor IsNot Nothing Then
						If groupIndex >= 0 AndAlso sortIndex >= 0 Then
							Return New InstanceDescriptor(ctor, New Object() {column.Key, unboundPosition, _valueListId, column.Group.InternalID, groupIndex, column.Level, sortIndex, column.SortIndicator, column._isGroupByColumn}, False)
						End If

						If groupIndex >= 0 Then
							Return New InstanceDescriptor(ctor, New Object() {column.Key, unboundPosition, _valueListId, column.Group.InternalID, groupIndex, column.Level}, False)
						End If

						If sortIndex >= 0 Then
							Return New InstanceDescriptor(ctor, New Object() {column.Key, unboundPosition, _valueListId, sortIndex, column.SortIndicator, column._isGroupByColumn}, False)
						End If

						If _valueListId IsNot Nothing Then
							Return New InstanceDescriptor(ctor, New Object() {column.Key, unboundPosition, _valueListId}, False)
						End If

						If unboundPosition >= 0 Then
							Return New InstanceDescriptor(ctor, New Object() {column.Key, unboundPosition}, False)
						End If

						Return New InstanceDescriptor(ctor, New Object() {column.Key}, False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function

			''' <summary>
			''' Properties are filtered only when the column's grid is an UltraDropDownBase.
			''' Otherwise the base collection is returned unchanged. Two passes are made: the first
			''' sizes the array and the second fills it.
			''' </summary>
			Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
				Dim props As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)
				Dim column As UltraGridColumn = TryCast(value, UltraGridColumn)

				If props IsNot Nothing AndAlso column IsNot Nothing AndAlso column._band IsNot Nothing AndAlso column._band.Layout IsNot Nothing AndAlso TypeOf column._band.Layout.Grid Is UltraDropDownBase Then
					Dim count As Integer = 0
					Dim i As Integer
					For i = 0 To props.Count - 1
						If Not Me.FilterOutProperty(props(i)) Then
							count += 1
						End If
					Next

					' When count is 0, the bound of -1 produces an empty array, which gives an
					' empty collection.
					Dim filtered(count - 1) As PropertyDescriptor
					Dim index As Integer = 0
					For j As Integer = 0 To props.Count - 1
						If Not Me.FilterOutProperty(props(j)) Then
							filtered(index) = props(j)
							index += 1
						End If
					Next

					Return New PropertyDescriptorCollection(filtered)
				End If

				Return props
			End Function

			''' <summary>
			''' Matching is done on DisplayName against a fixed list of editing, masking,
			''' constraint, filter row and summary properties that are hidden for drop-down grids.
			''' </summary>
			Private Function FilterOutProperty(ByVal pd As PropertyDescriptor) As Boolean
				Dim name As String = pd.DisplayName

				If name IsNot Nothing Then
					Select Case name
						Case "AllowGroupBy", "AutoEdit", "AutoSizeEdit", "ButtonDisplayStyle", "CellActivation", _
							"CellButtonAppearance", "HiddenWhenGroupBy", "MaskClipMode", "MaskDataMode", "MaskDisplayMode", _
							"MaskInput", "MaskLiteralsAppearance", "MaxDate", "MinDate", "MaxValue", _
							"MinValue", "Nullable", "PromptChar", "TabStop", "ValueList", _
							"VertScrollBar", "FieldLenMin", "MaxValueExclusive", "MinValueExclusive", "RegexPattern", _
							"FilterCellAppearance", "FilterCellAppearanceActive", "FilterClearButtonAppearance", "FilterClearButtonLocation", "FilterEvaluationTrigger", _
							"FilterOperandStyle", "FilterOperatorAppearance", "FilterOperatorDefaultValue", "FilterOperatorDropDownItems", "FilterOperatorLocation", _
							"AllowRowSummaries"
							Return True
					End Select
				End If

				Return False
			End Function
		End Class

#End Region ' UltraGridColumnTypeConverter

#End Region ' Nested Types

	End Class

#End Region ' UltraGridColumn

#Region "ColumnsCollection"

#Region "ColumnCloneData"

	'  Class used to hold cloned data.
	Friend Class ColumnCloneData
		Friend posChanged As Infragistics.Win.UltraWinGrid.PosChanged
		Friend clonedFromCol As UltraGridColumn
		Friend width As Integer
		Friend visiblePosition As Integer
		Friend group As UltraGridGroup
		Friend level As Integer

		''' <summary>
		''' The constructor sets the group reference and the numeric fields to empty values.
		''' posChanged keeps its default.
		''' </summary>
		Friend Sub New()
			Me.clonedFromCol = Nothing
			Me.group = Nothing
			Me.width = 0
			Me.visiblePosition = 0
			Me.level = 0
		End Sub
	End Class

#End Region ' ColumnCloneData

#Region "ChapteredColumnType"

	Friend Class ChapteredColumnType
	End Class

#End Region ' ChapteredColumnType

#End Region ' ColumnsCollection

#Region "ColumnUITypeEditor"

	''' <summary>
	''' UITypeEditor that edits a columns collection in a modal column editor dialog.
	''' </summary>
	Public Class ColumnUITypeEditor
		Inherits UITypeEditor

		''' <summary>
		''' Modal makes the property grid offer a button that opens the dialog in EditValue.
		''' </summary>
		Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
			Return UITypeEditorEditStyle.Modal
		End Function

		''' <summary>
		''' The collection is edited in place by the dialog, and the same object is returned.
		''' A missing context, instance, provider or editor service skips the dialog.
		''' </summary>
		Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
										ByVal provider As System.IServiceProvider, _
										ByVal value As Object) As Object
			' We want to validate a few things
			'
			If Not Nothing Is context AndAlso Not Nothing Is context.Instance AndAlso Not Nothing Is provider Then

				' Declare an IWindowsFormsEditorService
				'
				Dim editorService As System.Windows.Forms.Design.IWindowsFormsEditorService = Nothing

				' Attempt to get an IWindowsFormsEditorService
				'
				editorService = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

				' Make sure we have one
				'
				If Not Nothing Is editorService AndAlso Not Nothing Is value AndAlso TypeOf value Is ColumnsCollection Then
					' Any exception from the dialog is passed on to the designer, which reports it.
					Try
						' ShowDialog blocks until the dialog closes. The dialog works directly on
						' the collection passed to it, which is why the same value is returned
						' afterwards.
						editorService.ShowDialog(New ColumnEditorDialog(TryCast(value, ColumnsCollection)))
					Catch ex As Exception
						Throw
					End Try
				End If
			End If

			Return value
		End Function
	End Class

#End Region ' ColumnUITypeEditor

End Namespace
