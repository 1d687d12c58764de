' Rebuilds an UltraGridColumn from a serialized stream and declares some of the column's private
' fields with their starting values. The protected serialization constructor resets the column,
' detaches it from any band, then walks every entry in the SerializationInfo and matches it by
' name. Each matched entry is read through Utils.DeserializeProperty or
' Utils.DeserializeObjectProperty and stored either straight into a backing field or through a
' public property setter. Entries are handled in the order the stream holds them, so when two
' names feed the same member (FieldLen and MaxLength, MinDate and MinValue, Case and
' CharacterCasing, DataType and DataType2) the later entry wins.
Imports System
Imports System.Collections
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn
        Inherits KeyedSubObjectBase

#Region "Methods"

#Region "Deserialization Constructor"

        ''' <summary>
        ''' Serialization constructor: starts from reset defaults and overwrites only the members
        ''' whose entries appear in info; the context argument is never read.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' Only the parameterless base constructor runs, so the base class is given nothing
            ' from info; everything it restores is handled in the loop below.
            MyBase.New()

            ' Set flags and values to initial values.
            '
            Me.Reset()

            ' The deserialized column starts with no band; the band link is left for other code to
            ' set.
            Me._band = Nothing

            ' Every entry is visited, and an entry whose name matches no Case falls through the
            ' Select without effect, so unknown or newer names are skipped rather than raising an
            ' error.
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator

            While enumerator.MoveNext

                Dim entry As SerializationEntry = enumerator.Current

                ' Names are matched exactly and case-sensitively, so each string here must equal
                ' the name written during serialization.
                Select Case entry.Name

                    Case "SortIndicator"
                        ' Cases that write a backing field, as here, skip any logic in the
                        ' matching property setter; cases that assign Me.SomeProperty run that
                        ' setter during construction.
                        Me._sortIndicator = CType(Utils.DeserializeProperty(entry, GetType(SortIndicator), Me._sortIndicator), SortIndicator)
                    Case "CellAppearanceHolder"
                        ' Appearance holders pass Nothing rather than the current holder, unlike
                        ' the value-type cases, which pass the member's current value into the
                        ' call.
                        Me._cellAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "CellButtonAppearanceHolder"
                        Me._cellButtonAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "Format"
                        Me._format = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me._format), System.String)
                    Case "CellActivation"
                        ' Goes through the CellActivation setter, so whatever that setter does
                        ' runs here on the freshly reset column.
                        Me.CellActivation = CType(Utils.DeserializeProperty(entry, GetType(Activation), Me.CellActivation), Activation)
                    Case "AutoEdit"
                        Me.AutoEdit = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.AutoEdit), Boolean)
                    Case "AutoSizeEdit"
                        Me.AutoSizeEdit = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.AutoSizeEdit), DefaultableBoolean)
                    Case "ButtonDisplayStyle"
                        Me.ButtonDisplayStyle = CType(Utils.DeserializeProperty(entry, GetType(ButtonDisplayStyle), Me.ButtonDisplayStyle), ButtonDisplayStyle)
                    Case "Case"
                        ' Legacy "Case" entry: the current casing is converted to a Case value to
                        ' pass into the call, and the result is converted back and stored as
                        ' _characterCasing; only the CharacterCasing form is kept.
                        Dim newCase As [Case] = CType(Utils.DeserializeProperty(entry, GetType([Case]), GridUtils.CharacterCasingToCase(Me._characterCasing)), [Case])
                        Me._characterCasing = GridUtils.CaseToCharacterCasing(newCase)
                    Case "CharacterCasing"
                        ' Writes the same field as the "Case" entry; if both are present, the one
                        ' read last decides the casing.
                        Me._characterCasing = CType(Utils.DeserializeProperty(entry, GetType(CharacterCasing), Me._characterCasing), CharacterCasing)
                    Case "CellMultiLine"
                        Me.CellMultiLine = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.CellMultiLine), DefaultableBoolean)
                    Case "ColSpan"
                        ' The value is read as Int16 and narrowed to Short before reaching the
                        ' ColSpan setter.
                        Me.ColSpan = CType(Utils.DeserializeProperty(entry, GetType(System.Int16), Me.ColSpan), Short)
                    Case "DataType"
                        ' Older streams store the data type as a type-name string; a Nothing
                        ' result leaves _dataType as Reset left it.
                        Dim dataTypeString As String = CStr(Utils.DeserializeProperty(entry, GetType(String), Nothing))
                        If dataTypeString IsNot Nothing Then
                            ' IsBound is checked as it stands when this entry is reached, so the
                            ' stored type is taken only for a column that is not bound at that
                            ' point.
                            If Not Me.IsBound Then
                                ' Backward compatibility - if the type isn't found directly, then
                                ' map the known System.Drawing types by their names.
                                '
                                Me._dataType = Type.GetType(dataTypeString)
                                ' Type.GetType with a name that is not assembly-qualified searches
                                ' only the calling assembly and mscorlib, so System.Drawing type
                                ' names come back Nothing and are mapped by name below.
                                If Me._dataType Is Nothing Then

                                    ' Only these three names are mapped, by exact match; any other
                                    ' unresolved name leaves _dataType as Nothing.
                                    If dataTypeString = "System.Drawing.Color" Then
                                        Me._dataType = GetType(System.Drawing.Color)
                                    ElseIf dataTypeString = "System.Drawing.Image" Then
                                        Me._dataType = GetType(System.Drawing.Image)
                                    ElseIf dataTypeString = "System.Drawing.Bitmap" Then
                                        Me._dataType = GetType(System.Drawing.Bitmap)
                                    End If
                                End If
                            End If

                        End If
                    Case "DataType2"
                        ' Newer streams store the Type object itself; the current _dataType is
                        ' passed into the call, and a Nothing result leaves the field unchanged.
                        Dim dataType2 As Type = CType(Utils.DeserializeProperty(entry, GetType(System.Type), Me._dataType), Type)
                        If dataType2 IsNot Nothing Then
                            If Not Me.IsBound Then
                                ' If both DataType and DataType2 appear for an unbound column,
                                ' whichever comes later in the stream sets the type.
                                Me._dataType = dataType2
                            End If
                        End If
                    ' FieldLen is an alternative entry name that sets the same MaxLength property
                    ' as the MaxLength entry.
                    Case "FieldLen"
                        Me.MaxLength = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxLength), Integer)
                    Case "MaxLength"
                        Me.MaxLength = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxLength), Integer)
                    Case "Header"
                        ' Replaces the header with the deserialized one, passing Nothing rather
                        ' than the existing header.
                        Me._header = CType(Utils.DeserializeProperty(entry, GetType(ColumnHeader), Nothing), ColumnHeader)
                    Case "Hidden"
                        Me.Hidden = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.Hidden), Boolean)
                    Case "HiddenWhenGroupBy"
                        Me.HiddenWhenGroupBy = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.HiddenWhenGroupBy), DefaultableBoolean)
                    Case "Key"
                        ' Key is set through its property, so any key handling in that setter runs
                        ' during deserialization.
                        Me.Key = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me.Key), System.String)
                    Case "Level"
                        ' The level is written straight into the field rather than through a
                        ' setter.
                        Me._level = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._level), Integer)
                    Case "LockedWidth"
                        Me.LockedWidth = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.LockedWidth), Boolean)
                    Case "MaskClipMode"
                        Me.MaskClipMode = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskClipMode), UltraWinMaskedEdit.MaskMode)
                    Case "MaskDataMode"
                        Me.MaskDataMode = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDataMode), UltraWinMaskedEdit.MaskMode)
                    Case "MaskDisplayMode"
                        Me.MaskDisplayMode = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDisplayMode), UltraWinMaskedEdit.MaskMode)
                    Case "MaskInput"
                        Me.MaskInput = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me.MaskInput), System.String)
                    Case "MaxDate"
                        ' MaxDate is an alternative name for MaxValue; DeserializeObjectProperty
                        ' takes no target type and no current value, so the stored object is
                        ' assigned as read.
                        Me.MaxValue = Utils.DeserializeObjectProperty(entry)
                    Case "MinWidth"
                        Me.MinWidth = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MinWidth), Integer)
                    Case "MaxWidth"
                        Me.MaxWidth = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.MaxWidth), Integer)
                    Case "MinDate"
                        ' MinDate feeds MinValue just as MaxDate feeds MaxValue; a later MinValue
                        ' entry overwrites it.
                        Me.MinValue = Utils.DeserializeObjectProperty(entry)
                    Case "Nullable"
                        Me.Nullable = CType(Utils.DeserializeProperty(entry, GetType(Nullable), Me.Nullable), Nullable)
                    Case "PromptChar"
                        Me.PromptChar = CType(Utils.DeserializeProperty(entry, GetType(System.Char), Me.PromptChar), System.Char)
                    Case "PadChar"
                        Me.PadChar = CType(Utils.DeserializeProperty(entry, GetType(System.Char), Me.PadChar), System.Char)
                    Case "ProportionalResize"
                        Me.ProportionalResize = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.ProportionalResize), Boolean)
                    Case "Style"
                        Me.Style = CType(Utils.DeserializeProperty(entry, GetType(ColumnStyle), Me.Style), ColumnStyle)
                    Case "TabStop"
                        ' TabStop is written to the field directly, bypassing any TabStop setter.
                        Me._tabStop = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._tabStop), Boolean)
                    Case TagSerializationName
                        ' The tag entry name comes from the TagSerializationName constant, and its
                        ' reading is delegated to DeserializeTag.
                        Me.DeserializeTag(entry)
                    Case "ValueList"
                        ' Passes Nothing as the current value, like the appearance holders, and
                        ' assigns through the ValueList setter.
                        Me.ValueList = CType(Utils.DeserializeProperty(entry, GetType(ValueList), Nothing), ValueList)
                    Case "ValueListControl"
                        ' The value-list control name and the ValueListId below are stored as
                        ' plain fields and are not resolved to objects here.
                        Me._valueListControlName = CType(Utils.DeserializeProperty(entry, GetType(System.String), Me._valueListControlName), System.String)
                    Case "ValueListId"
                        Me._valueListId = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._valueListId), Integer)
                    Case "VertScrollBar"
                        Me.VertScrollBar = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.VertScrollBar), Boolean)
                    Case "Width"
                        Me.Width = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.Width), Integer)
                    Case "AllowGroupBy"
                        Me._allowGroupBy = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowGroupBy), DefaultableBoolean)
                    Case "UnboundRelativePosition"
                        Me._unboundRelativePosition = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._unboundRelativePosition), Integer)
                    Case "IsBound"
                        ' Sets the bound flag; DataType and DataType2 entries read IsBound when
                        ' they are reached, so where this entry falls in the stream can matter for
                        ' them.
                        Me._bound = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._bound), Boolean)
                    ' The entry name must stay spelled exactly as it was written to the stream, or
                    ' saved literal appearances would no longer be matched.
                    Case "MaskListeralsAppearanceHolder"
                        Me._maskLiteralsAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "MinValue"
                        ' Shares its target with MinDate; whichever entry is read last sets
                        ' MinValue.
                        Me.MinValue = Utils.DeserializeObjectProperty(entry)
                    Case "MaxValue"
                        ' Shares its target with MaxDate; whichever entry is read last sets
                        ' MaxValue.
                        Me.MaxValue = Utils.DeserializeObjectProperty(entry)
                    Case "AllowRowFiltering"
                        Me._allowRowFiltering = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowRowFiltering), DefaultableBoolean)
                    Case "AllowRowSummaries"
                        Me._allowRowSummaries = CType(Utils.DeserializeProperty(entry, GetType(AllowRowSummaries), Me._allowRowSummaries), AllowRowSummaries)
                    Case "EditorControlName"
                        Me._editorControlName = CType(Utils.DeserializeProperty(entry, GetType(String), Me._editorControlName), String)
                    Case "RowLayoutColumnInfo"

                        ' Passes Nothing rather than the existing layout info, so the deserialized
                        ' object replaces it outright.
                        Me._rowLayoutColumnInfo = CType(Utils.DeserializeProperty(entry, GetType(RowLayoutColumnInfo), Nothing), RowLayoutColumnInfo)

                    Case "AutoSizeMode"
                        ' autoSizeMode is a lowercase-named member assigned directly from the
                        ' stored ColumnAutoSizeMode.
                        Me.autoSizeMode = CType(Utils.DeserializeProperty(entry, GetType(ColumnAutoSizeMode), Me.autoSizeMode), ColumnAutoSizeMode)
                    Case "NullText"
                        Me._nullText = CType(Utils.DeserializeProperty(entry, GetType(String), Me._nullText), String)
                    Case "CellDisplayStyle"
                        Me.cellDisplayStyle = CType(Utils.DeserializeProperty(entry, GetType(CellDisplayStyle), Me.cellDisplayStyle), CellDisplayStyle)
                    Case "DefaultCellValue"
                        ' The "DefaultCellValue" entry is stored in _defaultAddRowCellValue as an
                        ' untyped object.
                        Me._defaultAddRowCellValue = Utils.DeserializeObjectProperty(entry)
                    Case "UseEditorMaskSettings"
                        Me._useEditorMaskSettings = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._useEditorMaskSettings), Boolean)
                    Case "ShowInkButton"
                        ' The current value comes from the _showInkButton field, but the result is
                        ' assigned through the ShowInkButton setter.
                        Me.ShowInkButton = CType(Utils.DeserializeProperty(entry, GetType(ShowInkButton), Me._showInkButton), ShowInkButton)
                    Case "ShowCalculatingText"
                        ' Same pattern as ShowInkButton: the field supplies the current value and
                        ' the setter receives the result.
                        Me.ShowCalculatingText = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showCalculatingText), DefaultableBoolean)
                    Case "FormulaErrorAppearance"
                        Me._formulaErrorAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "Formula"
                        ' The formula text goes through the Formula setter, so any formula
                        ' handling in that setter runs during construction.
                        Me.Formula = CType(Utils.DeserializeProperty(entry, GetType(String), Me.Formula), String)
                    Case "FormulaErrorValue"
                        ' The error value is stored as an untyped object read without a target
                        ' type.
                        Me._formulaErrorValue = Utils.DeserializeObjectProperty(entry)
                    Case "MergedCellContentArea"
                        Me._mergedCellContentArea = CType(Utils.DeserializeProperty(entry, GetType(MergedCellContentArea), Me._mergedCellContentArea), MergedCellContentArea)
                    Case "MergedCellStyle"
                        Me._mergedCellStyle = CType(Utils.DeserializeProperty(entry, GetType(MergedCellStyle), Me._mergedCellStyle), MergedCellStyle)
                    Case "MergedCellEvaluationType"
                        Me._mergedCellEvaluationType = CType(Utils.DeserializeProperty(entry, GetType(MergedCellEvaluationType), Me._mergedCellEvaluationType), MergedCellEvaluationType)
                    Case "MergedCellAppearance"
                        ' The merged-cell appearance holder is replaced outright, Nothing being
                        ' passed rather than the current holder.
                        Me._mergedCellAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)

                    Case "SupportDataErrorInfo"
                        Me._supportDataErrorInfo = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._supportDataErrorInfo), DefaultableBoolean)

                    Case "FilterEvaluationTrigger"
                        Me._filterEvaluationTrigger = CType(Utils.DeserializeProperty(entry, GetType(FilterEvaluationTrigger), Me._filterEvaluationTrigger), FilterEvaluationTrigger)
                    Case "FilterOperandStyle"
                        Me._filterOperandStyle = CType(Utils.DeserializeProperty(entry, GetType(FilterOperandStyle), Me._filterOperandStyle), FilterOperandStyle)
                    Case "FilterOperatorDefaultValue"
                        ' The filter settings here are written to their fields directly, so none
                        ' of their setters run.
                        Me._filterOperatorDefaultValue = CType(Utils.DeserializeProperty(entry, GetType(FilterOperatorDefaultValue), Me._filterOperatorDefaultValue), FilterOperatorDefaultValue)
                    Case "FilterOperatorDropDownItems"
                        Me._filterOperatorDropDownItems = CType(Utils.DeserializeProperty(entry, GetType(FilterOperatorDropDownItems), Me._filterOperatorDropDownItems), FilterOperatorDropDownItems)
                    Case "FilterOperatorLocation"
                        Me._filterOperatorLocation = CType(Utils.DeserializeProperty(entry, GetType(FilterOperatorLocation), Me._filterOperatorLocation), FilterOperatorLocation)
                    Case "FilterCellAppearance"
                        ' The filter cell and filter operator appearance holders are replaced
                        ' outright, like the other holders.
                        Me._filterCellAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "FilterOperatorAppearance"
                        Me._filterOperatorAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "FilterComparisonType"
                        Me._filterComparisonType = CType(Utils.DeserializeProperty(entry, GetType(FilterComparisonType), Me._filterComparisonType), FilterComparisonType)
                    Case "MinLength"
                        ' Unlike its neighbours, MinLength passes a fixed -1 rather than the
                        ' current MinLength into the call.
                        Me.MinLength = CType(Utils.DeserializeProperty(entry, GetType(System.Int32), -1), Integer)
                    Case "MaxValueExclusive"
                        ' The exclusive bounds are untyped objects assigned through their setters.
                        Me.MaxValueExclusive = Utils.DeserializeObjectProperty(entry)
                    Case "MinValueExclusive"
                        Me.MinValueExclusive = Utils.DeserializeObjectProperty(entry)

                    Case "RegexPattern"
                        ' TryCast yields Nothing when the result is not a String, so RegexPattern
                        ' is then set to Nothing instead of throwing.
                        Me.RegexPattern = TryCast(Utils.DeserializeProperty(entry, GetType(System.String), Nothing), System.String)

                    Case "XsdSuppliedConstraints"
                        ' DirectCast needs the result to be a boxed XsdConstraintFlags; any other
                        ' type throws InvalidCastException instead of being converted.
                        Me.XsdSuppliedConstraints = DirectCast(Utils.DeserializeProperty(entry, GetType(XsdConstraintFlags), Me._xsdSuppliedConstraints), XsdConstraintFlags)

                    Case "GroupByMode"
                        ' The current _groupByMode field is passed into the call and the result
                        ' goes through the GroupByMode setter.
                        Me.GroupByMode = CType(Utils.DeserializeProperty(entry, GetType(GroupByMode), Me._groupByMode), GroupByMode)

                    Case "SortComparisonType"
                        ' As with GroupByMode, the field supplies the current value and the setter
                        ' receives the result.
                        Me.SortComparisonType = CType(Utils.DeserializeProperty(entry, GetType(SortComparisonType), Me._sortComparisonType), SortComparisonType)
                End Select
            End While

        End Sub

#End Region ' Deserialization Constructor

#End Region ' Methods

#Region "Private Vars"

        ' Private data members...
        '

        Private _width As Integer = 0             ' # of characters wide
        ''' <summary>
        ''' Starts False, meaning no explicit width until one is set.
        ''' </summary>
        Private _hasWidthSet As Boolean = False    ' used to check whether width has explicitly been set by the user


        ' Activation is initialized to AllowEdit.
        '



        Private _maskClipMode As UltraWinMaskedEdit.MaskMode = UltraWinMaskedEdit.MaskMode.Raw ' Determines whether the literal characters in the Mask property are stored in the Text/Value property.
        ''' <summary>
        ''' Like the other two mask modes, starts as Raw.
        ''' </summary>
        Private _maskDataMode As UltraWinMaskedEdit.MaskMode = UltraWinMaskedEdit.MaskMode.Raw ' Determines the value returned by the Text property and how characters entered into the edit box are interpreted.
        Private _maskDisplayMode As UltraWinMaskedEdit.MaskMode = UltraWinMaskedEdit.MaskMode.Raw ' Determines whether literal characters appear in the Value property.




        ' Version of the group-by hierarchy.
        '


        Private _promptChar As Char = "_"c
        ''' <summary>
        ''' Alongside the underscore prompt character above, this gives masked fields a space pad by
        ''' default.
        ''' </summary>
        Private _padChar As Char = " "c       ' Character used to pad part of a masked field that the user has not filled in.

        ' Min and max width of the column when the columns are resized via the proportional
        ' resize or fixed resize.

        Private _colSpan As Integer = 1            ' Horizontal (column) span
        'Helper fields for drag rearrange
        ' Tracks if width was explicitly set by the user thru the designer or programatically.
        '


        ' Collections



        ' Column Syncronization
        ' 
        Private isSynchronized As Boolean = False       ' True if the column's scrollbar and other attributes are maintained with another column.
        ''' <summary>
        ''' Starts at 0 and accompanies the isSynchronized flag declared just above it.
        ''' </summary>
        Private synchronizedWidth As Integer = 0        ' Width if another column is syncronized with this one (with ProportionalResize).



        ''' <summary>
        ''' -1 means not sorted; 0 and up is the position among the sort columns.
        ''' </summary>
        ''' <summary>
        ''' -1 means the column is in no group.
        ''' </summary>




        ' Default filter row cell allow row filtering.
        ' 


        Private verifyEditorVersionNumber As Integer = 0

        ' Name of the column's editor control.
        '



        ' Cache whether an image cell exists, instead of iterating 
        ' the rows collection all the time
        ' 



        ' Formulas

        ' GroupBy Row Extras


        ' Merged Cell


        ' Filtering

        ' For the filter embeddable editors we use a specialized editor owner info
        ' that does not return value based owner settings, format settings etc...
        ' 

        ' Caching defaults


        ' Version number of the FilterConditions collection.
        ' 

        ' Utility fields for caching values calculated by GetDataColumn.
        ' 


        Private _xsdSuppliedConstraints As XsdConstraintFlags = 0


        ' Enhanced Column Sorting

        ' Cached elements' appearances.
        ' 
        ' --------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Sequence numbers for the two appearance caches.
        ''' </summary>
        ' --------------------------------------------------------------------------------------------


#End Region 'Private Vars

    End Class

End Namespace
