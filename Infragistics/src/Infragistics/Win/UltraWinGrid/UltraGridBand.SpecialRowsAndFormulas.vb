' Resolves the per-band settings used to draw special rows (template add-rows, filter rows,
' summary rows, fixed rows, group-by rows and their separators), header and button styles,
' accessibility objects and the band's formula reference name. Most resolved values follow one
' cascade: the band's own override is used if it has a value set, then the layout's override, then
' a hard-coded default or another resolved band value. Several values are cached lazily in fields
' and rebuilt only when a version number or key changes. Setters for the public properties
' validate their input, update XSD constraint flags where relevant and raise a property-change
' notification.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine

#End Region

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand
        Inherits Infragistics.Shared.KeyedSubObjectBase

#Region "Private Vars"

        ''' <summary>
        ''' Created on first request by ColHeadersAccessibilityObject and kept for the band's
        ''' lifetime after that.
        ''' </summary>
        Private _colHeadersAccessibilityObject As AccessibleObject

        ' Row sizing field used for banded layouts in print preview.
        '

        Private _layoutContainerCardCellArea As LayoutContainerCardCellArea = Nothing

        ''' <summary>
        ''' Created on first use by GetCachedLayoutContainerCardLabelArea and reused on every later
        ''' call.
        ''' </summary>
        Private _layoutContainerCardLabelArea As LayoutContainerCardLabelArea = Nothing

        ''' <summary>
        ''' Created on first use by GetCachedLayoutContainerCalcSize and reused on every later call.
        ''' </summary>
        Private _layoutContainerCalcSize As LayoutContainerCalcSize = Nothing

        ''' <summary>
        ''' Lazily created by CalcReference, and only once the band has a layout; HasCalcReference
        ''' reads it without creating it.
        ''' </summary>
        Private _calcReference As BandReference

        ''' <summary>
        ''' Zero means no minimum. The MinRows setter rejects negative values, and only values above
        ''' zero are serialized.
        ''' </summary>
        Private _minRows As Integer
        ''' <summary>
        ''' Integer.MaxValue acts as "no limit". ShouldSerializeMaxRows compares against it, and
        ''' ResetMaxRows restores it.
        ''' </summary>
        Private _maxRows As Integer = Integer.MaxValue

        ''' <summary>
        ''' Bit flags recording which row-count limits came from an XSD schema. Setting MinRows or
        ''' MaxRows directly clears the matching bit.
        ''' </summary>
        Private _xsdSuppliedConstraints As XsdConstraintFlags = XsdConstraintFlags.None

        ''' <summary>
        ''' Incremented by BumpMergedCellVersion. Code that caches merged-cell data can compare
        ''' against it to tell when that data is stale.
        ''' </summary>
        Private _mergedCellVersion As Integer

        ''' <summary>
        ''' Holds the key of the column that SpecialRowPromptFieldResolved looks up. Nothing and an
        ''' empty string both mean no prompt column.
        ''' </summary>
        Private _specialRowPromptField As String

        ''' <summary>
        ''' -1 means unset, and IndentationGroupByRowResolved then substitutes 15. The setter
        ''' rejects anything below -1.
        ''' </summary>
        Private _indentationGroupByRow As Integer = -1

        ''' <summary>
        ''' -1 means unset, and IndentationGroupByRowExpansionIndicatorResolved then substitutes 2.
        ''' The setter rejects anything below -1.
        ''' </summary>
        Private _indentationGroupByRowExpansionIndicator As Integer = -1

#End Region ' Private Vars

#Region "Cached Layout Containers"

        ''' <summary>
        ''' Returns the band's single card cell-area container, creating an empty one on the first
        ''' call. Every caller gets the same instance, so no new container is allocated per call.
        ''' </summary>
        Friend Function GetCachedLayoutContainerCardCellArea() As LayoutContainerCardCellArea
            If _layoutContainerCardCellArea Is Nothing Then
                _layoutContainerCardCellArea = LayoutContainerCardCellArea.CreateEmpty()
            End If

            Return _layoutContainerCardCellArea
        End Function

        ''' <summary>
        ''' Same lazy single-instance pattern as the cell-area container, applied to the card label
        ''' area.
        ''' </summary>
        Friend Function GetCachedLayoutContainerCardLabelArea() As LayoutContainerCardLabelArea
            If _layoutContainerCardLabelArea Is Nothing Then
                _layoutContainerCardLabelArea = LayoutContainerCardLabelArea.CreateEmpty()
            End If

            Return _layoutContainerCardLabelArea
        End Function

        ''' <summary>
        ''' Same lazy single-instance pattern, but built with a plain constructor instead of
        ''' CreateEmpty.
        ''' </summary>
        Friend Function GetCachedLayoutContainerCalcSize() As LayoutContainerCalcSize
            If _layoutContainerCalcSize Is Nothing Then
                _layoutContainerCalcSize = New LayoutContainerCalcSize()
            End If

            Return _layoutContainerCalcSize
        End Function

#End Region ' Cached Layout Containers

#Region "Template Add-Row Related Properties"

        ''' <summary>
        ''' Cascade for the template add-row border: band override, then the layout override read
        ''' through OverrideInternal, then the band's resolved normal row border. A template add-row
        ''' with no explicit setting therefore looks like an ordinary row.
        ''' </summary>
        Friend ReadOnly Property BorderStyleTemplateAddRowResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleTemplateAddRow() Then
                    Return Me.overrideObj.BorderStyleTemplateAddRow
                End If

                If Me._layout.HasOverride AndAlso Me._layout.OverrideInternal.ShouldSerializeBorderStyleTemplateAddRow() Then
                    Return Me._layout.OverrideInternal.BorderStyleTemplateAddRow
                End If

                Return Me.BorderStyleRowResolved
            End Get
        End Property

        ''' <summary>
        ''' Falls back to the ordinary row's RowSpacingAfterDefault when neither override sets a
        ''' template add-row value.
        ''' </summary>
        Friend ReadOnly Property TemplateAddRowSpacingAfterDefault As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTemplateAddRowSpacingAfter() Then
                    Return Me.overrideObj.TemplateAddRowSpacingAfter
                End If

                If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeTemplateAddRowSpacingAfter() Then
                    Return Me._layout.Override.TemplateAddRowSpacingAfter
                End If

                Return Me.RowSpacingAfterDefault
            End Get
        End Property

        ''' <summary>
        ''' Mirror of TemplateAddRowSpacingAfterDefault for the space before the row. It falls back
        ''' to RowSpacingBeforeDefault.
        ''' </summary>
        Friend ReadOnly Property TemplateAddRowSpacingBeforeDefault As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTemplateAddRowSpacingBefore() Then
                    Return Me.overrideObj.TemplateAddRowSpacingBefore
                End If

                If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeTemplateAddRowSpacingBefore() Then
                    Return Me._layout.Override.TemplateAddRowSpacingBefore
                End If

                Return Me.RowSpacingBeforeDefault
            End Get
        End Property

#End Region ' Template Add-Row Related Properties

#Region "Accessibility Objects"

        ''' <summary>
        ''' Returns Nothing whenever the band shows no fixed column headers. In card view that is
        ''' every band except band 0 with MergedLabels style; in other views it is any band with
        ''' headers hidden or a view style without fixed headers.
        ''' </summary>
        Friend ReadOnly Property ColHeadersAccessibilityObject As AccessibleObject
            Get
                If Me.HiddenResolved Then
                    Return Nothing
                End If

                If Me.CardView Then
                    If Me.Index <> 0 OrElse Me.CardSettings.StyleResolved <> CardStyle.MergedLabels Then
                        Return Nothing
                    End If
                Else
                    If Not Me.ColHeadersVisible Then
                        Return Nothing
                    End If

                    If Not Me.Layout.ViewStyleImpl.HasFixedHeaders Then
                        Return Nothing
                    End If
                End If

                ' The object is created once and then cached. If a later call fails the checks
                ' above, it returns Nothing but the cached instance remains.
                If Me._colHeadersAccessibilityObject Is Nothing Then
                    Me._colHeadersAccessibilityObject = Me.Layout.Grid.CreateAccessibilityInstance(New HeadersCollection.HeadersAccessibleObject(Me))
                End If

                Return Me._colHeadersAccessibilityObject
            End Get
        End Property

        ''' <summary>
        ''' Only band 0 in card view can have this object. It comes from the card area that is
        ''' currently on screen, not from a field cache.
        ''' </summary>
        Friend ReadOnly Property CardScrollbarAccessibilityObject As AccessibleObject
            Get
                If Me.HiddenResolved Then
                    Return Nothing
                End If

                If Not Me.CardView OrElse Me.Index <> 0 Then
                    Return Nothing
                End If

                ' Looks up the UI element for the intersection of the active row and column scroll
                ' regions. Card areas are searched only among its direct children. If the grid has
                ' not built these elements yet, the result is Nothing.
                Dim rowColRegionIntersectionUIElement As RowColRegionIntersectionUIElement = TryCast(Me.Layout.UIElement.GetDescendant(GetType(RowColRegionIntersectionUIElement), New Object() {Me.Layout.ActiveRowScrollRegion, Me.Layout.ActiveColScrollRegion}), RowColRegionIntersectionUIElement)

                If rowColRegionIntersectionUIElement IsNot Nothing Then
                    For Each child As UIElement In rowColRegionIntersectionUIElement.ChildElements
                        Dim cardArea As CardAreaUIElement = TryCast(child, CardAreaUIElement)

                        If cardArea IsNot Nothing AndAlso cardArea.Band Is Me Then
                            Return cardArea.ScrollbarAccessibilityObject
                        End If
                    Next
                End If

                Return Nothing
            End Get
        End Property

#End Region ' Accessibility Objects

#Region "CalcReferenceField"

        ''' <summary>
        ''' Created on first access, but only once the band belongs to a layout. Before that the
        ''' property returns Nothing, and a later call will create it.
        ''' </summary>
        Friend ReadOnly Property CalcReference() As BandReference
            Get
                If _calcReference Is Nothing AndAlso Me.Layout IsNot Nothing Then
                    _calcReference = New BandReference(Me)
                End If

                Return _calcReference
            End Get
        End Property

        ''' <summary>
        ''' Computes the escaped formula name and its lower-cased form and caches both. Both are
        ''' recomputed only when the key object changes.
        ''' </summary>
        Private Sub EnsureCalcReferenceNameInitialized()
            ' In runtime, we won't in general change Band.Key, so there is no sense in
            ' re-calculating the name every time.
            '
            If cachedCalcReferenceName IsNot Nothing AndAlso Me.lastKey Is Me.Key Then
                Return
            End If

            Dim name As String = Me.Key

            ' A band with no key gets a generated name. The loop tries "_Band_0", "_Band_1" and so
            ' on until the layout's Bands collection has no band with that key. Example: if
            ' "_Band_0" exists, the name becomes "_Band_1". Without a layout the loop stops after
            ' the first try.
            If name Is Nothing OrElse name.Length = 0 Then
                Dim i As Integer = 0
                Do
                    name = "_Band_" & i
                    i += 1
                Loop While Me.Layout IsNot Nothing AndAlso Me.Layout.Bands.Exists(name)
            End If

            ' The name is escaped for the formula reference parser. The lower-cased copy uses the
            ' calc engine's culture, so normalized comparisons do not depend on the thread's
            ' current culture.
            cachedCalcReferenceName = RefParser.EscapeString(name, False)
            cachedNormalizedCalcReferenceName = cachedCalcReferenceName.ToLower(RefUtils.UltraCalcCulture)
            ' Records the key the cache was built from. The check at the top of the method
            ' compares against this.
            Me.lastKey = Me.Key
        End Sub

        ''' <summary>
        ''' Each read goes through EnsureCalcReferenceNameInitialized, so a changed Key is picked up
        ''' on the next access.
        ''' </summary>
        Friend ReadOnly Property CalcReferenceName() As String
            Get
                Me.EnsureCalcReferenceNameInitialized()
                Return Me.cachedCalcReferenceName
            End Get
        End Property

        Friend ReadOnly Property NormalizedCalcReferenceName() As String
            Get
                Me.EnsureCalcReferenceNameInitialized()
                Return Me.cachedNormalizedCalcReferenceName
            End Get
        End Property

        ''' <summary>
        ''' Tells whether a reference already exists without creating one as a side effect, unlike
        ''' CalcReference.
        ''' </summary>
        Friend ReadOnly Property HasCalcReference() As Boolean
            Get
                Return _calcReference IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' True only while the band is not disposed, still belongs to a layout that is not
        ''' disposed, and has a non-negative index.
        ''' </summary>
        Friend ReadOnly Property IsStillValid() As Boolean
            Get
                Return Not Me.Disposed AndAlso Me.Layout IsNot Nothing AndAlso Me.Index >= 0 AndAlso Not Me.Layout.Disposed
            End Get
        End Property

#End Region ' CalcReferenceField

#Region "FormulaRowIndexSource"

        ''' <summary>
        ''' Checks overrideObj directly instead of HasOverride. If the band does not set a value, it
        ''' uses the layout's FormulaRowIndexSourceDefault rather than the layout override.
        ''' </summary>
        Friend ReadOnly Property FormulaRowIndexSourceResolved() As FormulaRowIndexSource
            Get
                If Me.overrideObj IsNot Nothing AndAlso _
                    Me.overrideObj.ShouldSerializeFormulaRowIndexSource() Then
                    Return Me.overrideObj.FormulaRowIndexSource
                End If

                Return Me._layout.FormulaRowIndexSourceDefault
            End Get
        End Property

#End Region ' FormulaRowIndexSource

#Region "Column Sizing Area Merged in Header Related"

        ''' <summary>
        ''' Returns the layout override's value whether or not it was set, so the result can be
        ''' ColumnSizingArea.Default. Callers that need a concrete value use
        ''' ColumnSizingAreaResolved.
        ''' </summary>
        Friend ReadOnly Property ColumnSizingAreaResolvedDefault() As ColumnSizingArea
            Get
                If Me.HasOverride Then
                    If Me.Override.ShouldSerializeColumnSizingArea() Then
                        Return Me.overrideObj.ColumnSizingArea
                    End If
                End If

                If Not Me.Layout.HasOverride Then
                    Return ColumnSizingArea.Default
                End If

                Return Me.Layout.Override.ColumnSizingArea
            End Get
        End Property

        Friend ReadOnly Property ColumnSizingAreaResolved() As ColumnSizingArea
            Get
                Dim colSizingArea As ColumnSizingArea = Me.ColumnSizingAreaResolvedDefault
                ' Maps the unresolved Default to HeadersOnly. Example: if neither override sets a
                ' value, the result is HeadersOnly.
                If ColumnSizingArea.Default = colSizingArea Then
                    Return ColumnSizingArea.HeadersOnly
                End If

                Return colSizingArea
            End Get
        End Property

#End Region ' Column Sizing Area Merged in Header Related

#Region "Merged Cell Related"

        Friend ReadOnly Property MergedCellVersion() As Integer
            Get
                Return Me._mergedCellVersion
            End Get
        End Property

        ''' <summary>
        ''' Invalidates everything that depends on merged cells. It bumps this band's version, then
        ''' the layout's verify and cell child-element cache versions, marks the grid element dirty
        ''' and, if column scroll regions exist, dirties their metrics so they are measured again.
        ''' </summary>
        Friend Sub BumpMergedCellVersion()
            Me._mergedCellVersion += 1

            If Me._layout IsNot Nothing Then
                Me._layout.BumpGrandVerifyVersion()
                Me._layout.BumpCellChildElementsCacheVersion()
                Me._layout.DirtyGridElement(True)
                If Me._layout.ColScrollRegions IsNot Nothing Then
                    Me._layout.ColScrollRegions.DirtyMetrics()
                End If
            End If
        End Sub

#End Region ' Merged Cell Related

#Region "SupportsDataErrorInfo Resolved Prop"

        ''' <summary>
        ''' Cascade: band override, then layout override, then None. With None, neither the row nor
        ''' the cell checks below succeed.
        ''' </summary>
        Friend ReadOnly Property SupportsDataErrorInfoResolved() As SupportDataErrorInfo
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeSupportDataErrorInfo() Then
                        Return Me.overrideObj.SupportDataErrorInfo
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeSupportDataErrorInfo() Then
                        Return Me._layout.Override.SupportDataErrorInfo
                    End If
                End If

                Return SupportDataErrorInfo.None
            End Get
        End Property

        Friend ReadOnly Property SupportsDataErrorInfoOnRowsResolved() As Boolean
            Get
                Dim i As SupportDataErrorInfo = Me.SupportsDataErrorInfoResolved
                ' RowsAndCells counts for both rows and cells, so this check and the cell check
                ' can both be true at once.
                Return SupportDataErrorInfo.RowsAndCells = i OrElse SupportDataErrorInfo.RowsOnly = i
            End Get
        End Property

        Friend ReadOnly Property SupportsDataErrorInfoOnCellsResolved() As Boolean
            Get
                Dim i As SupportDataErrorInfo = Me.SupportsDataErrorInfoResolved
                Return SupportDataErrorInfo.RowsAndCells = i OrElse SupportDataErrorInfo.CellsOnly = i
            End Get
        End Property

#End Region ' SupportsDataErrorInfo Resolved Prop

#Region "SpecialRowPromptField"

        Public Property SpecialRowPromptField As String
            Get
                Return Me._specialRowPromptField
            End Get
            Set(ByVal value As String)
                ' Uses the shared String.Equals so that Nothing on either side is compared without
                ' error. A notification is raised only when the value actually changes.
                If Not String.Equals(value, Me._specialRowPromptField) Then
                    Me._specialRowPromptField = value
                    Me.NotifyPropChange(PropertyIds.SpecialRowPromptField)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeSpecialRowPromptField() As Boolean
            ' An empty string is treated like Nothing and is not serialized.
            Return Me._specialRowPromptField IsNot Nothing AndAlso Me._specialRowPromptField.Length > 0
        End Function

        ''' <summary>
        ''' Goes through the property setter, so the reset also raises a change notification if a
        ''' value was set.
        ''' </summary>
        Public Sub ResetSpecialRowPromptField()
            Me.SpecialRowPromptField = Nothing
        End Sub

        ''' <summary>
        ''' Returns the prompt column only if the stored key is non-empty and the band's Columns
        ''' collection has that key. Otherwise it returns Nothing instead of throwing.
        ''' </summary>
        Friend ReadOnly Property SpecialRowPromptFieldResolved As UltraGridColumn
            Get
                Dim promptField As String = Me.SpecialRowPromptField
                If (promptField IsNot Nothing) AndAlso (0 < promptField.Length) AndAlso Me.Columns.Exists(promptField) Then
                    Return Me.Columns(promptField)
                End If

                Return Nothing
            End Get
        End Property

#End Region ' SpecialRowPromptField

#Region "Filter Row Related"

        ''' <summary>
        ''' Falls back to the normal row border, so an unstyled filter row matches data rows.
        ''' </summary>
        Friend ReadOnly Property BorderStyleFilterRowResolved() As UIElementBorderStyle
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeBorderStyleFilterRow() Then
                        Return Me.overrideObj.BorderStyleFilterRow
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeBorderStyleFilterRow() Then
                        Return Me._layout.Override.BorderStyleFilterRow
                    End If
                End If

                Return Me.BorderStyleRowResolved
            End Get
        End Property

        ''' <summary>
        ''' Falls back to the normal cell border when neither override sets a filter-cell border.
        ''' </summary>
        Friend ReadOnly Property BorderStyleFilterCellResolved() As UIElementBorderStyle
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeBorderStyleFilterCell() Then
                        Return Me.overrideObj.BorderStyleFilterCell
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeBorderStyleFilterCell() Then
                        Return Me._layout.Override.BorderStyleFilterCell
                    End If
                End If

                Return Me.BorderStyleCellResolved
            End Get
        End Property

        ''' <summary>
        ''' Has no override level of its own and always matches the normal row selector border.
        ''' </summary>
        Friend ReadOnly Property BorderStyleFilterRowSelectorResolved() As UIElementBorderStyle
            Get
                Return Me.BorderStyleRowSelectorResolved
            End Get
        End Property

        ''' <summary>
        ''' This resolves in a chain. The operator border falls back to the filter-cell border,
        ''' which falls back to the normal cell border. Setting only the filter-cell style therefore
        ''' also changes the operator.
        ''' </summary>
        Friend ReadOnly Property BorderStyleFilterOperatorResolved() As UIElementBorderStyle
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeBorderStyleFilterOperator() Then
                        Return Me.overrideObj.BorderStyleFilterOperator
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeBorderStyleFilterOperator() Then
                        Return Me._layout.Override.BorderStyleFilterOperator
                    End If
                End If

                ' To be consistent with other UI element borders set this to be the same as the 
                ' filter-cell's border style by default.
                ' 
                Return Me.BorderStyleFilterCellResolved
            End Get
        End Property

#End Region ' Filter Row Related

#Region "SpecialRowSeparator Band Properties"

        ''' <summary>
        ''' Uses RaisedSoft when neither override specifies a separator border.
        ''' </summary>
        Friend ReadOnly Property BorderStyleSpecialRowSeparatorResolved() As UIElementBorderStyle
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeBorderStyleSpecialRowSeparator() Then
                        Return Me.overrideObj.BorderStyleSpecialRowSeparator
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeBorderStyleSpecialRowSeparator() Then
                        Return Me._layout.Override.BorderStyleSpecialRowSeparator
                    End If
                End If

                Return UIElementBorderStyle.RaisedSoft
            End Get
        End Property

#End Region ' SpecialRowSeparator Band Properties

#Region "FilterClearButtonLocationResolved"

        ''' <summary>
        ''' When neither override sets a location, the default RowAndCell is used.
        ''' </summary>
        Friend ReadOnly Property FilterClearButtonLocationResolved() As FilterClearButtonLocation
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFilterClearButtonLocation() Then
                        Return Me.overrideObj.FilterClearButtonLocation
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFilterClearButtonLocation() Then
                        Return Me._layout.Override.FilterClearButtonLocation
                    End If
                End If

                Return FilterClearButtonLocation.RowAndCell
            End Get
        End Property

#End Region ' FilterClearButtonLocationResolved

#Region "Prompt Related"

        ''' <summary>
        ''' Returns Nothing when no override sets a prompt. Callers must handle Nothing rather than
        ''' expect an empty string.
        ''' </summary>
        Friend ReadOnly Property FilterRowPromptResolved As String
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeFilterRowPrompt() Then
                    Return Me.overrideObj.FilterRowPrompt
                End If

                If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeFilterRowPrompt() Then
                    Return Me._layout.Override.FilterRowPrompt
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same cascade as FilterRowPromptResolved. It returns Nothing when no prompt is set.
        ''' </summary>
        Friend ReadOnly Property TemplateAddRowPromptResolved As String
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTemplateAddRowPrompt() Then
                    Return Me.overrideObj.TemplateAddRowPrompt
                End If

                If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeTemplateAddRowPrompt() Then
                    Return Me._layout.Override.TemplateAddRowPrompt
                End If

                Return Nothing
            End Get
        End Property

#End Region ' Prompt Related

#Region "Row Spacing Related"

        ''' <summary>
        ''' Falls back to the ordinary RowSpacingAfterDefault when no filter-row value is set.
        ''' </summary>
        Friend ReadOnly Property FilterRowSpacingAfterDefault As Integer
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFilterRowSpacingAfter() Then
                        Return Me.overrideObj.FilterRowSpacingAfter
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFilterRowSpacingAfter() Then
                        Return Me._layout.Override.FilterRowSpacingAfter
                    End If
                End If

                Return Me.RowSpacingAfterDefault
            End Get
        End Property

        ''' <summary>
        ''' Falls back to the ordinary RowSpacingBeforeDefault when no filter-row value is set.
        ''' </summary>
        Friend ReadOnly Property FilterRowSpacingBeforeDefault As Integer
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFilterRowSpacingBefore() Then
                        Return Me.overrideObj.FilterRowSpacingBefore
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFilterRowSpacingBefore() Then
                        Return Me._layout.Override.FilterRowSpacingBefore
                    End If
                End If

                Return Me.RowSpacingBeforeDefault
            End Get
        End Property

#End Region ' Row Spacing Related

#Region "FilterUIType Related"

        ''' <summary>
        ''' Raw cascade value, which may still be FilterUIType.Default. FilterUITypeResolved turns
        ''' it into a concrete type.
        ''' </summary>
        Private ReadOnly Property FilterUITypeResolvedDefault() As FilterUIType
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFilterUIType() Then
                        Return Me.overrideObj.FilterUIType
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFilterUIType() Then
                        Return Me._layout.Override.FilterUIType
                    End If
                End If

                Return FilterUIType.Default
            End Get
        End Property

        Friend ReadOnly Property FilterUITypeResolved() As FilterUIType
            Get
                Dim uiType As FilterUIType = Me.FilterUITypeResolvedDefault

                ' A filter row is honoured only when the band's grid is an UltraGrid. Any other
                ' grid type gets header icons instead.
                If _
                    FilterUIType.FilterRow = uiType AndAlso _
                    Not TypeOf Me.Layout.Grid Is UltraGrid _
                Then
                    Return FilterUIType.HeaderIcons
                End If

                ' The unresolved Default also resolves to HeaderIcons. Example: no overrides at
                ' all gives HeaderIcons.
                If FilterUIType.Default = uiType Then
                    Return FilterUIType.HeaderIcons
                End If

                Return uiType
            End Get
        End Property

#End Region ' FilterUIType Related

#Region "Fixed Row Related"

        ''' <summary>
        ''' Defaults to FixedRowIndicator.None when neither override sets a value.
        ''' </summary>
        Friend ReadOnly Property FixedRowIndicatorResolved() As FixedRowIndicator
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFixedRowIndicator() Then
                        Return Me.overrideObj.FixedRowIndicator
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFixedRowIndicator() Then
                        Return Me._layout.Override.FixedRowIndicator
                    End If
                End If

                Return FixedRowIndicator.None
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 when no override sets a limit. This file does not read the value itself.
        ''' </summary>
        Friend ReadOnly Property FixedRowsLimitResolved As Integer
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFixedRowsLimit() Then
                        Return Me.overrideObj.FixedRowsLimit
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFixedRowsLimit() Then
                        Return Me._layout.Override.FixedRowsLimit
                    End If
                End If

                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Defaults to FixedRowSortOrder.Sorted when neither override sets a value.
        ''' </summary>
        Friend ReadOnly Property FixedRowSortOrderResolved() As FixedRowSortOrder
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFixedRowSortOrder() Then
                        Return Me.overrideObj.FixedRowSortOrder
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFixedRowSortOrder() Then
                        Return Me._layout.Override.FixedRowSortOrder
                    End If
                End If

                Return FixedRowSortOrder.Sorted
            End Get
        End Property

        ''' <summary>
        ''' Defaults to FixedRowStyle.Top when neither override sets a value.
        ''' </summary>
        Friend ReadOnly Property FixedRowStyleResolved() As FixedRowStyle
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeFixedRowStyle() Then
                        Return Me.overrideObj.FixedRowStyle
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeFixedRowStyle() Then
                        Return Me._layout.Override.FixedRowStyle
                    End If
                End If

                Return FixedRowStyle.Top
            End Get
        End Property

#End Region ' Fixed Row Related

#Region "Group By Row Related"

        ''' <summary>
        ''' Defaults to GroupBySummaryDisplayStyle.Text when neither override sets a value.
        ''' </summary>
        Friend ReadOnly Property GroupBySummaryDisplayStyleResolved() As GroupBySummaryDisplayStyle
            Get
                If Me.HasOverride Then
                    If Me.overrideObj.ShouldSerializeGroupBySummaryDisplayStyle() Then
                        Return Me.overrideObj.GroupBySummaryDisplayStyle
                    End If
                End If

                If Me._layout.HasOverride Then
                    If Me._layout.Override.ShouldSerializeGroupBySummaryDisplayStyle() Then
                        Return Me._layout.Override.GroupBySummaryDisplayStyle
                    End If
                End If

                Return GroupBySummaryDisplayStyle.Text
            End Get
        End Property

#End Region ' Group By Row Related

#Region "Sequences Related"

        ''' <summary>
        ''' Builds a combined ordering key: the user sequence (default -1) times 256, plus a small
        ''' offset for the row kind and position. Example: no sequence set gives -256 - 3 = -259 on
        ''' top and -256 + 3 = -253 on the bottom. Sequence 2 gives 509 and 515.
        ''' </summary>
        Friend Function GetSequenceSummaryRowResolved(ByVal top As Boolean) As Long
            Dim sequence As Long
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSequenceSummaryRow() Then
                sequence = Me.overrideObj.SequenceSummaryRow
            ElseIf Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeSequenceSummaryRow() Then
                sequence = Me._layout.Override.SequenceSummaryRow
            Else
                sequence = -1
            End If

            ' The offsets are ±3 for summary rows, ±2 for filter rows and ±1 for fixed add-rows.
            ' They stay far below 256, so they only break ties between kinds with the same
            ' sequence and never cross into a neighbouring sequence. On top, summary (-3) is
            ' lowest; on the bottom, fixed add-row (1) is lowest.
            Dim sequenceOffset As Integer = If(top, -3, 3)
            ' The arithmetic is done in Long because sequence is declared Long.
            Return sequence * 256 + sequenceOffset
        End Function ' GetSequenceSummaryRowResolved

        Friend Function GetSequenceFilterRowResolved(ByVal top As Boolean) As Long
            Dim sequence As Long
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSequenceFilterRow() Then
                sequence = Me.overrideObj.SequenceFilterRow
            ElseIf Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeSequenceFilterRow() Then
                sequence = Me._layout.Override.SequenceFilterRow
            Else
                sequence = -1
            End If

            ' Example: filter sequence 1 gives 256 - 2 = 254 on top, which lies between a summary
            ' row's 253 and a fixed add-row's 255 at the same sequence.
            Dim sequenceOffset As Integer = If(top, -2, 2)
            Return sequence * 256 + sequenceOffset
        End Function ' GetSequenceFilterRowResolved

        Friend Function GetSequenceFixedAddRowResolved(ByVal top As Boolean) As Long
            Dim sequence As Long
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSequenceFixedAddRow() Then
                sequence = Me.overrideObj.SequenceFixedAddRow
            ElseIf Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeSequenceFixedAddRow() Then
                sequence = Me._layout.Override.SequenceFixedAddRow
            Else
                sequence = -1
            End If

            ' Example: fixed add-row with no sequence set gives -256 - 1 = -257 on top and -255 on
            ' the bottom.
            Dim sequenceOffset As Integer = If(top, -1, 1)
            Return sequence * 256 + sequenceOffset
        End Function ' GetSequenceFixedAddRowResolved

#End Region ' Sequences Related

#Region "SpecialRowSeparatorHeightResolved"

        ''' <summary>
        ''' Defaults to a height of 6 when neither override sets one.
        ''' </summary>
        Friend ReadOnly Property SpecialRowSeparatorHeightResolved() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSpecialRowSeparatorHeight() Then
                    Return Me.overrideObj.SpecialRowSeparatorHeight
                End If

                If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeSpecialRowSeparatorHeight() Then
                    Return Me._layout.Override.SpecialRowSeparatorHeight
                End If

                Return 6
            End Get
        End Property

#End Region ' SpecialRowSeparatorHeightResolved

#Region "SpecialRowSeparatorResolved"

        ''' <summary>
        ''' The row argument matters only when no override sets a separator. Passing Nothing skips
        ''' the add-row test and returns None.
        ''' </summary>
        Friend Function GetSpecialRowSeparatorResolved(ByVal row As UltraGridRow) As SpecialRowSeparator
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSpecialRowSeparator() Then
                Return Me.overrideObj.SpecialRowSeparator
            End If

            If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeSpecialRowSeparator() Then
                Return Me._layout.Override.SpecialRowSeparator
            End If

            ' If the separator is not set then use TemplateAddRow if AllowAddNew is
            ' set to a fixed template add-row.
            If Not row Is Nothing Then
                ' A separator is implied only for the fixed add-row, and only when AllowAddNew
                ' resolves to one of the two fixed add-row modes. Other add-rows get None.
                If row.ParentCollection.IsFixedAddRow(row) Then
                    Dim allowAddNew As AllowAddNew = Me.AllowAddNewResolved
                    If Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop = allowAddNew OrElse _
                        Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnBottom = allowAddNew Then
                        Return SpecialRowSeparator.TemplateAddRow
                    End If
                End If
            End If

            Return SpecialRowSeparator.None
        End Function ' GetSpecialRowSeparatorResolved()

#End Region ' SpecialRowSeparatorResolved

#Region "ResolveSpecialRowSeparatorAppearance, ResolveFilterClearButtonAppearance"

        ''' <summary>
        ''' Merges the separator appearance from the band and layout overrides into appData.
        ''' Properties already resolved in flags are left to the merge to handle.
        ''' </summary>
        Friend Sub ResolveSpecialRowSeparatorAppearance( _
            ByRef appData As AppearanceData, _
            ByRef flags As AppearancePropFlags)
            Me.MergeBLOverrideAppearances(appData, flags, _
                UltraGridOverride.OverrideAppearanceIndex.SpecialRowSeparatorAppearance)
        End Sub

        ''' <summary>
        ''' Merges the clear-button appearance from both override levels, then centers the image for
        ''' any alignment no level supplied.
        ''' </summary>
        Friend Sub ResolveFilterClearButtonAppearance( _
            ByRef appData As AppearanceData, _
            ByRef flags As AppearancePropFlags)
            Me.MergeBLOverrideAppearances(appData, flags, _
                UltraGridOverride.OverrideAppearanceIndex.FilterClearButtonAppearance)

            ' A bit still set in flags after the merge means no level supplied that value. The
            ' code fills in a default and clears the bit. Xor clears it here only because the If
            ' has just shown the bit is set.
            If 0 <> (AppearancePropFlags.ImageHAlign And flags) Then
                appData.ImageHAlign = HAlign.Center
                flags = flags Xor AppearancePropFlags.ImageHAlign
            End If

            If 0 <> (AppearancePropFlags.ImageVAlign And flags) Then
                appData.ImageVAlign = VAlign.Middle
                flags = flags Xor AppearancePropFlags.ImageVAlign
            End If
        End Sub

#End Region ' ResolveSpecialRowSeparatorAppearance, ResolveFilterClearButtonAppearance

#Region "RowSelectorNumberStyleResolved"

        ''' <summary>
        ''' Unlike most cascades here, this reads the band override's value whenever the override
        ''' object exists, and uses Default as "unset". If both levels leave Default, the result is
        ''' None.
        ''' </summary>
        Friend ReadOnly Property RowSelectorNumberStyleResolved As RowSelectorNumberStyle
            Get
                Dim val As RowSelectorNumberStyle = RowSelectorNumberStyle.Default

                If Me.overrideObj IsNot Nothing Then
                    val = Me.overrideObj.RowSelectorNumberStyle
                End If

                If RowSelectorNumberStyle.Default = val AndAlso Me._layout.HasOverride Then
                    val = Me._layout.Override.RowSelectorNumberStyle
                End If

                If RowSelectorNumberStyle.Default = val Then
                    Return RowSelectorNumberStyle.None
                End If

                Return val
            End Get
        End Property

        ''' <summary>
        ''' Setting -1 forces GetRowSelectorNumberWidth to measure again on its next call.
        ''' </summary>
        Friend Sub DirtyCachedRowSelectorNumberWidth()
            Me.cachedRowSelectorNumberWidth = -1
        End Sub

        ''' <summary>
        ''' Returns the pixel width needed for row numbers in the row selector, cached until the
        ''' cache is dirtied or the layout's RowLayoutVersion changes.
        ''' </summary>
        Friend Function GetRowSelectorNumberWidth() As Integer
            ' If the version changes that means that row layout has changed which means
            ' that width of the row selector will have changed and so we need to recalculate our
            ' cached value. Most importantly fonts of these cells could have changed.
            ' 
            If Me.cachedRowSelectorNumberWidth < 0 OrElse Me.cachedRowSelectorNumberWidth_VerifiedVersion <> Me.Layout.RowLayoutVersion Then
                ' The version is recorded before measuring. A value of None skips font measurement
                ' and gives width 0.
                Me.cachedRowSelectorNumberWidth_VerifiedVersion = Me.Layout.RowLayoutVersion

                If RowSelectorNumberStyle.None = Me.RowSelectorNumberStyleResolved Then
                    Me.cachedRowSelectorNumberWidth = 0
                Else
                    ' The sample text has as many digits as the largest expected row number, with
                    ' a minimum of three. Example: a root band with 12,345 rows gives max(999,
                    ' 12344) = 12344, so the sample is "00000". A child band always uses "000".
                    Dim maxRowIndex As Integer = 999
                    If Me.IsRootBand Then
                        maxRowIndex = Math.Max(maxRowIndex, Me.Layout.Rows.Count - 1)
                    End If

                    Dim str As String = New String("0"c, maxRowIndex.ToString().Length)

                    Dim appData As New AppearanceData()
                    ' Only font data is requested, because the width depends on the row selector's
                    ' font and not on its other appearance properties.
                    Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
                    Me.MergeBLOverrideAppearances(appData, flags, UltraGridOverride.OverrideAppearanceIndex.RowSelector)

                    Dim size As Size = Me.Layout.CalculateFontSize(appData, str)

                    Dim width As Integer = size.Width

                    ' The row layout cache is dirtied only when the measured width actually
                    ' differs from the cached one, so an unchanged width does not trigger
                    ' relayout.
                    If Me.cachedRowSelectorNumberWidth <> width Then
                        Me.cachedRowSelectorNumberWidth = width
                        Me.DirtyRowLayoutCachedInfo()
                    End If
                End If
            End If

            Return Me.cachedRowSelectorNumberWidth
        End Function ' GetRowSelectorNumberWidth

#End Region ' RowSelectorNumberStyleResolved

#Region "CardAreaUIElement"

        ''' <summary>
        ''' Searches the active scroll region intersection element for the card area of this band.
        ''' It returns Nothing for hidden or non-card-view bands, and when the elements have not
        ''' been created yet.
        ''' </summary>
        Friend ReadOnly Property CardAreaUIElement As CardAreaUIElement
            Get
                If Me.HiddenResolved Then
                    Return Nothing
                End If

                If Not Me.CardView Then
                    Return Nothing
                End If

                Dim rowColRegionIntersectionUIElement As RowColRegionIntersectionUIElement = TryCast(Me.Layout.UIElement.GetDescendant(GetType(RowColRegionIntersectionUIElement), New Object() {Me.Layout.ActiveRowScrollRegion, Me.Layout.ActiveColScrollRegion}), RowColRegionIntersectionUIElement)

                If Not rowColRegionIntersectionUIElement Is Nothing Then
                    For Each child As UIElement In rowColRegionIntersectionUIElement.ChildElements
                        Dim cardArea As CardAreaUIElement = TryCast(child, CardAreaUIElement)

                        If Not cardArea Is Nothing Then
                            If cardArea.Band Is Me Then
                                Return cardArea
                            End If
                        End If
                    Next
                End If

                Return Nothing
            End Get
        End Property

#End Region ' CardAreaUIElement

#Region "CopyPrintRelatedProperties"

        ''' <summary>
        ''' Copies the synchronized row height from the source band, but only when RowSizing is
        ''' among the requested categories.
        ''' </summary>
        Friend Sub CopyPrintRelatedProperties( _
        ByVal source As UltraGridBand, _
        ByVal rowPropertyCategories As RowPropertyCategories)
            ' The test (RowSizing And categories) = RowSizing is true only when the RowSizing bit
            ' is set, whatever other bits are present.
            If RowPropertyCategories.RowSizing = (RowPropertyCategories.RowSizing And rowPropertyCategories) Then
                Me.synchronizedRowHeight = source.synchronizedRowHeight
            End If
        End Sub

#End Region ' CopyPrintRelatedProperties

#Region "IndentationGroupByRow Property"

        <Description("The number of pixels that the band's GroupBy rows will be offset."), _
        Category("Display")> _
        Public Property IndentationGroupByRow() As Integer
            Get
                Return Me._indentationGroupByRow
            End Get
            Set(ByVal Value As Integer)

                ' -1 is the lowest allowed value because it is the "unset" marker. Values of 0 and
                ' above are explicit pixel offsets.
                If Value < -1 Then _
                    Throw New ArgumentException(SR.GetString("LE_Band_IndentationGroupByRow_OutOfRange"))

                Me._indentationGroupByRow = Value

                ' The notification is raised on every assignment, even when the value does not
                ' change.
                Me.NotifyPropChange(PropertyIds.IndentationGroupByRow)
            End Set
        End Property

        Protected Function ShouldSerializeIndentationGroupByRow() As Boolean
            ' Only explicit values (0 and above) are serialized. The -1 marker is not.
            Return Me._indentationGroupByRow >= 0
        End Function

        Public Sub ResetIndentationGroupByRow()
            Me.IndentationGroupByRow = -1
        End Sub

        Friend ReadOnly Property IndentationGroupByRowResolved() As Integer
            Get
                ' Example: the unset -1 resolves to 15 pixels, while an explicit 0 stays 0.
                If Me.IndentationGroupByRow = -1 Then
                    Return 15
                End If

                Return Me.IndentationGroupByRow
            End Get
        End Property

#End Region ' IndentationGroupByRow Property

#Region "IndentationGroupByRowExpansionIndicator Property"

        <Category("Display"), _
        Description("The number of pixels that the expansion indicator in the GroupBy rows will be offset.")> _
        Public Property IndentationGroupByRowExpansionIndicator() As Integer
            Get
                Return Me._indentationGroupByRowExpansionIndicator
            End Get
            Set(ByVal Value As Integer)

                ' Same rule as IndentationGroupByRow: -1 means unset, and anything lower throws.
                If Value < -1 Then _
                    Throw New ArgumentException(SR.GetString("LE_Band_IndentationGroupByRowExpansionIndicator_OutOfRange"))

                Me._indentationGroupByRowExpansionIndicator = Value

                Me.NotifyPropChange(PropertyIds.IndentationGroupByRowExpansionIndicator)
            End Set
        End Property

        Protected Function ShouldSerializeIndentationGroupByRowExpansionIndicator() As Boolean
            Return Me._indentationGroupByRowExpansionIndicator >= 0
        End Function

        Public Sub ResetIndentationGroupByRowExpansionIndicator()
            Me.IndentationGroupByRowExpansionIndicator = -1
        End Sub

        Friend ReadOnly Property IndentationGroupByRowExpansionIndicatorResolved() As Integer
            Get
                ' Example: the unset -1 resolves to 2 pixels, while an explicit 0 stays 0.
                If Me.IndentationGroupByRowExpansionIndicator = -1 Then
                    Return 2
                End If

                Return Me.IndentationGroupByRowExpansionIndicator
            End Get
        End Property

#End Region ' IndentationGroupByRowExpansionIndicator Property

#Region "GroupByRowExpansionStyleResolved Property"

        ''' <summary>
        ''' Treats GroupByRowExpansionStyle.Default as "unset" at each level. With nothing set, both
        ''' the indicator and double-click expand rows.
        ''' </summary>
        Friend ReadOnly Property GroupByRowExpansionStyleResolved() As GroupByRowExpansionStyle
            Get
                If Me.HasOverride AndAlso Me.Override.GroupByRowExpansionStyle <> GroupByRowExpansionStyle.Default Then
                    Return Me.Override.GroupByRowExpansionStyle
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.GroupByRowExpansionStyle <> GroupByRowExpansionStyle.Default Then
                    Return Me.Layout.Override.GroupByRowExpansionStyle
                Else
                    Return GroupByRowExpansionStyle.ExpansionIndicatorAndDoubleClick
                End If
            End Get
        End Property

#End Region ' GroupByRowExpansionStyleResolved Property

#Region "GroupByRowInitialExpansionStateResolved Property"

        Friend ReadOnly Property GroupByRowInitialExpansionStateResolved() As GroupByRowInitialExpansionState
            Get
                If Me.HasOverride AndAlso Me.Override.GroupByRowInitialExpansionState <> GroupByRowInitialExpansionState.Default Then
                    Return Me.Override.GroupByRowInitialExpansionState
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.GroupByRowInitialExpansionState <> GroupByRowInitialExpansionState.Default Then
                    Return Me.Layout.Override.GroupByRowInitialExpansionState
                Else
                    ' With no explicit setting, group-by rows start collapsed, except when
                    ' expansion is Disabled. In that case they start expanded, because they could
                    ' not be opened later.
                    Return If(Me.GroupByRowExpansionStyleResolved <> GroupByRowExpansionStyle.Disabled, _
                        GroupByRowInitialExpansionState.Collapsed, _
                        GroupByRowInitialExpansionState.Expanded)
                End If
            End Get
        End Property

#End Region ' GroupByRowInitialExpansionStateResolved Property

#Region "HeaderStyleResolved Property"

        Friend ReadOnly Property HeaderStyleResolved() As HeaderStyle
            Get
                ' Default resolves to Standard in card view and XPThemed otherwise.
                Dim style As HeaderStyle = Me.HeaderStyleUnresolved
                If HeaderStyle.Default <> style Then
                    Return style
                End If

                ' Set the default HeaderStyle to Standard when in CardView.
                Return If(Me.CardView, HeaderStyle.Standard, HeaderStyle.XPThemed)
            End Get
        End Property

        ''' <summary>
        ''' Returns Default when neither override sets a header style. RowSelectorStyleResolved
        ''' relies on this to tell "unset" apart from a resolved XPThemed.
        ''' </summary>
        Friend ReadOnly Property HeaderStyleUnresolved() As HeaderStyle
            Get
                If _
                    Me.HasOverride AndAlso _
                    Me.Override.HeaderStyle <> HeaderStyle.Default _
                Then
                    Return Me.Override.HeaderStyle

                ElseIf _
                    Me.Layout.HasOverride AndAlso _
                    Me.Layout.Override.HeaderStyle <> HeaderStyle.Default _
                Then
                    Return Me.Layout.Override.HeaderStyle

                End If

                Return HeaderStyle.Default
            End Get
        End Property

        ''' <summary>
        ''' An explicit row selector style wins first. Otherwise it follows an explicitly set header
        ''' style. Only if neither is set does it use Standard, which differs from the header's
        ''' XPThemed default outside card view.
        ''' </summary>
        Friend ReadOnly Property RowSelectorStyleResolved() As HeaderStyle
            Get
                If Me.HasOverride AndAlso Me.Override.RowSelectorStyle <> HeaderStyle.Default Then
                    Return Me.Override.RowSelectorStyle
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.RowSelectorStyle <> HeaderStyle.Default Then
                    Return Me.Layout.Override.RowSelectorStyle
                Else
                    Dim style As HeaderStyle = Me.HeaderStyleUnresolved
                    If style <> HeaderStyle.Default Then
                        Return style
                    Else
                        Return HeaderStyle.Standard
                    End If
                End If
            End Get
        End Property

#End Region ' HeaderStyleResolved Property

#Region "HeaderBorderThickness Property"

        ' Returns the left border width of the header border.
        Friend ReadOnly Property HeaderBorderThickness() As Integer
            Get
                ' The XP command style measures the button border in the MouseOver state and uses
                ' its left edge. Other styles ask the layout for the width of the resolved header
                ' border. With no layout the result is 0.
                If Me.HeaderStyleResolved = HeaderStyle.WindowsXPCommand Then
                    Return DrawUtility.CalculateButtonBorderWidths(UIElementButtonStyle.WindowsXPCommandButton, UIElementButtonState.MouseOver).Left
                ElseIf Me.Layout IsNot Nothing Then
                    Return Me.Layout.GetBorderThickness(Me.BorderStyleHeaderResolved)
                Else
                    Return 0
                End If
            End Get
        End Property

#End Region  ' HeaderBorderThickness Property

#Region "ButtonStyleResolved Property"

        Friend ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                If Me.HasOverride AndAlso Me.Override.ButtonStyle <> UIElementButtonStyle.Default Then
                    Return Me.Override.ButtonStyle
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.ButtonStyle <> UIElementButtonStyle.Default Then
                    Return Me.Layout.Override.ButtonStyle
                Else
                    Dim buttonStyle As UIElementButtonStyle

                    ' Derives a button style from the resolved header style when neither override
                    ' sets one. Example: Standard headers give Button, XPThemed gives Button3D,
                    ' and WindowsXPCommand gives WindowsXPCommandButton.
                    Select Case Me.HeaderStyleResolved
                        Case HeaderStyle.Standard
                            buttonStyle = UIElementButtonStyle.Button

                        Case HeaderStyle.XPThemed, HeaderStyle.Default
                            buttonStyle = UIElementButtonStyle.Button3D

                        Case HeaderStyle.WindowsXPCommand
                            buttonStyle = UIElementButtonStyle.WindowsXPCommandButton

                        Case Else
                            buttonStyle = UIElementButtonStyle.Button3D

                    End Select

                    Return buttonStyle
                End If
            End Get
        End Property

#End Region ' ButtonStyleResolved Property

#Region "WrapHeaderTextResolved Property"

        Friend ReadOnly Property WrapHeaderTextResolved() As Boolean
            Get
                ' DefaultableBoolean.Default at a level passes the decision to the next level. If
                ' neither level decides, header text does not wrap.
                If Me.HasOverride AndAlso Me.Override.WrapHeaderText <> DefaultableBoolean.Default Then
                    Return Me.Override.WrapHeaderText = DefaultableBoolean.True
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.WrapHeaderText <> DefaultableBoolean.Default Then
                    Return Me.Layout.Override.WrapHeaderText = DefaultableBoolean.True
                End If

                Return False
            End Get
        End Property

#End Region  ' WrapHeaderTextResolved Property

#Region "Properties to control maximum and minimum row counts"

#Region "MinRows property"

        <Description("The minimum number of rows allowed in the band."), _
        Category("Behavior")> _
        Public Property MinRows() As Integer
            Get
                Return _minRows
            End Get
            Set(ByVal value As Integer)

                ' Only negative values are rejected. The value is not checked against MaxRows.
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException("MinRows", value, "")
                End If

                _minRows = value

                ' An explicit assignment replaces any schema-derived minimum, so the MinRows bit
                ' is cleared and the other flag bits are kept.
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MinRows) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MinRows)
                End If

                Me.NotifyPropChange(PropertyIds.MinRows)
            End Set
        End Property

        Protected Function ShouldSerializeMinRows() As Boolean
            Return Me._minRows > 0
        End Function

        Public Sub ResetMinRows()
            Me.MinRows = 0
        End Sub

#End Region ' MinRows property

#Region "MaxRows property"

        <Description("The maximum number of rows allowed in the band."), _
        Category("Behavior")> _
        Public Property MaxRows() As Integer
            Get
                Return _maxRows
            End Get
            Set(ByVal value As Integer)

                ' Only negative values are rejected. The value is not checked against MinRows.
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException("MaxRows", value, "")
                End If

                _maxRows = value

                ' An explicit assignment replaces any schema-derived maximum, so the MaxRows bit
                ' is cleared and the other flag bits are kept.
                If (Me.XsdSuppliedConstraints And XsdConstraintFlags.MaxRows) <> 0 Then
                    Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And (Not XsdConstraintFlags.MaxRows)
                End If

                Me.NotifyPropChange(PropertyIds.MaxRows)
            End Set
        End Property

        Protected Function ShouldSerializeMaxRows() As Boolean
            Return Me._maxRows < Integer.MaxValue
        End Function

        Public Sub ResetMaxRows()
            Me.MaxRows = Integer.MaxValue
        End Sub

#End Region ' MaxRows property

        ''' <summary>
        ''' Set directly without a change notification, unlike MinRows and MaxRows. Those setters
        ''' clear their own bit through this property.
        ''' </summary>
        Friend Property XsdSuppliedConstraints() As XsdConstraintFlags
            Get

                Return Me._xsdSuppliedConstraints

            End Get
            Set(ByVal value As XsdConstraintFlags)

                Me._xsdSuppliedConstraints = value

            End Set
        End Property

#End Region ' Properties to control maximum and minimum row counts

    End Class

End Namespace
