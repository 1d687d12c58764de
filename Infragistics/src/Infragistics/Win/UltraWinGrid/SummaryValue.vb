' Keeps one summary result for a rows collection under a SummarySettings. The result is
' recalculated lazily when Value is read, and it is cached against the settings'
' SummaryCalculationsVersion and the rows' DataChangedVersion. Non-formula summaries are computed
' by an ICustomSummaryCalculator that RowCallback feeds during a row traversal. When the computed
' result changes, the calc reference is notified and SummaryValueChanged is raised. Formula
' summaries bypass the cache and read from the calc reference through RefUtils. Appearance is
' resolved from this object's appearances, then the settings' appearances, band overrides and
' finally the parent collection.
#Region "Imports Statements"
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms
Imports System.Drawing
#End Region

Namespace Infragistics.Win.UltraWinGrid

#Region "SummaryValue class"
    ''' <summary>
    ''' Each instance is bound to one SummaryValuesCollection and one SummarySettings, both fixed in
    ''' the constructor and never reassigned, so members that dereference SummarySettings without a
    ''' check rely on that binding.
    ''' </summary>
    Public Class SummaryValue
        Inherits Infragistics.Shared.SubObjectBase

        ' 2007 Vol2
#Region "Constructor"

        ''' <summary>
        ''' Both arguments are required; a Nothing argument throws ArgumentNullException before
        ''' either field is set.
        ''' </summary>
        Friend Sub New(ByVal parentCollection As SummaryValuesCollection, ByVal summarySettings As SummarySettings)
            If parentCollection Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_43"), SR.GetString("LE_ArgumentNullException_358"))
            End If

            If summarySettings Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_359"), SR.GetString("LE_ArgumentNullException_360"))
            End If

            Me.parentCollectionValue = parentCollection
            Me.summarySettingsValue = summarySettings
        End Sub

#End Region 'Constructor

#Region "Private Members"

        Private parentCollectionValue As SummaryValuesCollection = Nothing
        Private appearanceValue As Appearance = Nothing
        Private summarySettingsValue As SummarySettings = Nothing
        ''' <summary>
        ''' Cached result of the last non-formula calculation; Value returns it after
        ''' CalculateSummaryValue decides whether it is stale.
        ''' </summary>
        Private calculatedSummaryValue As Object = Nothing
        ''' <summary>
        ''' Starting at -1 means the first CalculateSummaryValue call recalculates unless the
        ''' settings' version also happens to be -1; DirtySummaryValue decrements this to force a
        ''' recalculation.
        ''' </summary>
        Private verifiedSummaryCalculationsVersion As Integer = -1
        ''' <summary>
        ''' Paired with the field above: the cache counts as current only when both stored versions
        ''' equal the live ones.
        ''' </summary>
        Private verifiedDataChangedVersion As Integer = -1

        ' 11/25/03 Add Row Summaries Functionality
        ' Added a way to prevent recalculating the summary while in the process of doing that.
        ' This is because the PrepareFormulaReferences may call new SummaryValueReference()
        ' which uses Value property which may result in recursive calls into calculating the
        ' summary here.
        '
        Private inCalculateSummary As Boolean = False

        ' 1/26/04 UWG2942
        ' Added CalcReference and related code to support that. The CalcReference property
        ' is used in the SummaryValueUIElement to automatically fill in the formula 
        ' textbox when the summary is selected.
        Private calcReferenceValue As SummaryValueReference = Nothing

        ' 3/21/06 - NAS 6.2
        ' Added abiliity to set an appearance object for each summary
        ' that is only used for group by row summaries.
        '
        Private groupBySummaryValueAppearanceValue As AppearanceBase = Nothing

#End Region 'Private Members

#Region "Properties"

        ' 3/21/06 - NAS 6.2
        ' Added abiliity to set an appearance object for each summary
        ' that is only used for group by row summaries.
        '
        Public Property GroupBySummaryValueAppearance As AppearanceBase
            Get
                ' Reading the getter creates the appearance on demand, so callers that only want
                ' to test for one use HasGroupBySummaryValueAppearance to avoid allocating it. The
                ' handler routes its changes into OnSubObjectPropChanged.
                If Nothing Is Me.groupBySummaryValueAppearanceValue Then
                    Me.groupBySummaryValueAppearanceValue = New Appearance()
                    AddHandler Me.groupBySummaryValueAppearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.groupBySummaryValueAppearanceValue
            End Get


            Set(ByVal Value As AppearanceBase)
                ' The old appearance is unhooked before the new one is hooked, so only the current
                ' object raises notifications here; assigning Nothing is allowed, and the next get
                ' then creates a fresh empty appearance.
                If Me.groupBySummaryValueAppearanceValue IsNot Value Then
                    If Nothing IsNot Me.groupBySummaryValueAppearanceValue Then
                        RemoveHandler Me.groupBySummaryValueAppearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.groupBySummaryValueAppearanceValue = Value

                    If Nothing IsNot Me.groupBySummaryValueAppearanceValue Then
                        AddHandler Me.groupBySummaryValueAppearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.NotifyPropChange(PropertyIds.GroupBySummaryValueAppearance, Nothing)
                End If
            End Set
        End Property

        ' 3/21/06 - NAS 6.2
        ' Added abiliity to set an appearance object for each summary
        ' that is only used for group by row summaries.
        '
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasGroupBySummaryValueAppearance As Boolean
            Get
                ' Tests the field directly so the check never creates an appearance as a side
                ' effect.
                Return Not (Nothing Is Me.groupBySummaryValueAppearanceValue)
            End Get
        End Property


        ''' <summary>
        ''' Same lazy-create and hook/unhook pattern as GroupBySummaryValueAppearance, but used in
        ''' every display area rather than only group-by row summaries.
        ''' </summary>
        Public Property Appearance() As Appearance
            Get
                If Me.appearanceValue Is Nothing Then
                    Me.appearanceValue = New Appearance()
                    AddHandler Me.appearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.appearanceValue
            End Get
            Set(ByVal Value As Appearance)
                If Me.appearanceValue IsNot Value Then

                    If Not (Me.appearanceValue Is Nothing) Then
                        RemoveHandler Me.appearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceValue = Value

                    If Not (Me.appearanceValue Is Nothing) Then
                        AddHandler Me.appearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.NotifyPropChange(PropertyIds.Appearance, Nothing)
                End If
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Not (Nothing Is Me.appearanceValue)
            End Get
        End Property

        ''' <summary>
        ''' CalculateSummaryValue treats a Nothing result here as a reason to skip calculating.
        ''' </summary>
        Public ReadOnly Property ParentRows() As RowsCollection
            Get
                Return Me.ParentCollection.Rows
            End Get
        End Property

        Public ReadOnly Property SummarySettings As SummarySettings
            Get
                Return Me.summarySettingsValue
            End Get
        End Property


        ''' <summary>
        ''' With an active formula the result comes from the calc reference and the error flag is
        ''' ignored; otherwise the cached value is refreshed first when either version has moved.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                If (Me.SummarySettings.HasActiveFormula) Then
                    Dim isError As Boolean
                    Return RefUtils.GetFormulaCalcValue(Me.CalcReference, isError, Me.FormatProviderResolved)
                End If

                ' refresh this summary value 
                '
                Me.CalculateSummaryValue()

                Return Me.calculatedSummaryValue
            End Get
        End Property

        ' NAS v5.1 - Print Layout
        Public ReadOnly Property SummaryText As String
            Get
                Dim isError As Boolean
                Dim formulaText As Object

                ' A formula error is returned as its text at once, skipping null substitution and
                ' formatting.
                If (Me.SummarySettings.HasActiveFormula) Then
                    formulaText = RefUtils.GetFormulaCalcValue(Me.CalcReference, isError, Me.FormatProviderResolved)
                    If (isError) Then
                        Return formulaText.ToString()
                    End If
                End If


                ' Reading Value evaluates the formula again when one is active, so the formula
                ' path calls GetFormulaCalcValue twice.
                Dim val As Object = Me.Value

                ' Nothing and DBNull are replaced by the source column's null text, which is then
                ' formatted like any other value; without a source column the null value goes on
                ' unchanged.
                If val Is Nothing OrElse val Is System.DBNull.Value Then
                    ' 7/27/06 - NAS 6.2 - New feature to handle null values for columns
                    '
                    If Not Me.SummarySettings.SourceColumn Is Nothing Then
                        val = Me.SummarySettings.SourceColumn.NullTextResolved
                    End If
                End If


                ' 2/12/07 - BR19649
                ' 
                Dim formatProvider As System.IFormatProvider = Me.FormatProviderResolved
                Dim formatString As String = Me.FormatResolved

                ' With no format string, an IFormattable value is formatted with its default
                ' format under the column's provider, so a Decimal 1234.5 follows the column
                ' culture's decimal separator. A Nothing value gives an empty string.
                If formatString Is Nothing OrElse formatString.Length = 0 Then
                    If TypeOf val Is IFormattable Then
                        Return CType(val, IFormattable).ToString(Nothing, formatProvider)
                    Else
                        Return If(val Is Nothing, String.Empty, val.ToString())
                    End If
                Else
                    ' The format string is a composite format with the value as argument 0; for
                    ' example "Sum = {0:N2}" with 1234.5 under an en-US provider gives "Sum =
                    ' 1,234.50". A bad format string's exception is caught and turned into a
                    ' localized message, so drawing or measuring never throws here.
                    Dim text As String = Nothing
                    Try
                        text = String.Format(formatProvider, formatString, val)
                    Catch ex As Exception
                        text = SR.GetString("SummaryValueInvalidDisplayFormat", formatString, ex.Message)
                    End Try

                    Return text
                End If
            End Get
        End Property

        ' 4/15/05 - NAS 5.2 Filter Row

        Public ReadOnly Property Key As String
            Get
                ' Returns an empty string instead of throwing when there are no settings.
                If (Me.SummarySettings Is Nothing) Then
                    Return ""
                End If

                Return Me.SummarySettings.Key
            End Get
        End Property

#End Region 'Properties

#Region "Methods"


        ''' <summary>
        ''' Resets the existing appearance's contents rather than detaching it, and does nothing
        ''' when none was created, so it never allocates.
        ''' </summary>
        Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me.appearanceValue.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub


        ' 3/21/06 - NAS 6.2
        ' Added abiliity to set an appearance object for each summary
        ' that is only used for group by row summaries.
        '
        Public Sub ResetGroupBySummaryValueAppearance()
            ' Mirrors ResetAppearance for the group-by-only appearance.
            If Me.HasGroupBySummaryValueAppearance Then
                Me.groupBySummaryValueAppearanceValue.Reset()
                Me.NotifyPropChange(PropertyIds.GroupBySummaryValueAppearance)
            End If
        End Sub

#End Region  ' Methods

#Region "Base Class Overrides"

        ' 12/20/01
        ' Overrode SubObjectHasChanged and call NotifyPropChange if
        ' any sub objects have changed
        '
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)

            ' The Has checks run first so the getters never create an appearance just to compare
            ' it. Changes from either appearance are re-raised under the single SummaryValue id,
            ' with the original change attached.
            If (Me.HasAppearance AndAlso (propChange.Source Is Me.Appearance)) OrElse _
               (Me.HasGroupBySummaryValueAppearance AndAlso (propChange.Source Is Me.GroupBySummaryValueAppearance)) Then
                ' 3/21/06 - NAS 6.2
                ' Fire a SummaryValue prop changed notification on a change in either appearance
                Me.NotifyPropChange(PropertyIds.SummaryValue, propChange)
            End If

        End Sub

#End Region  ' Base Class Overrides

#Region "Non-Public Properties & Methods"

#Region "Non-Public Properties"

#End Region ' Non-Public Properties

#Region "Non-Public Methods"

        ' 9/12/06 BR13995
        ' Added DirtySummaryValue method.
        ' 
        Friend Sub DirtySummaryValue()
            ' With both versions at 5, this makes the stored one 4, so the next
            ' CalculateSummaryValue sees a mismatch and recalculates even though the data has not
            ' changed.
            Me.verifiedSummaryCalculationsVersion -= 1
        End Sub

#End Region 'Non-Public Methods

#End Region ' Non-Public Properties & Methods

#Region "Internal Properties"

        Friend ReadOnly Property ParentCollection As SummaryValuesCollection
            Get
                Return Me.parentCollectionValue
            End Get
        End Property

#End Region 'Internal Properties

#Region "Internal Methods"

        ''' <summary>
        ''' Runs from Value. It returns early when the rows are gone, when both versions match, or
        ''' on re-entry. Otherwise it recomputes the value, and on a change it notifies the calc
        ''' reference and raises SummaryValueChanged.
        ''' </summary>
        Friend Sub CalculateSummaryValue()
            Dim rows As RowsCollection = Me.ParentRows

            ' Exit if the parent row is null, usually the case if we 
            ' are being disposed.
            '
            If rows Is Nothing Then
                Return
            End If

            ' Both versions must match for the cache to be reused; a change to either the settings
            ' or the row data forces a recalculation.
            If Me.SummarySettings.SummaryCalculationsVersion = Me.verifiedSummaryCalculationsVersion AndAlso _
                rows.DataChangedVersion = Me.verifiedDataChangedVersion Then
                Return
            End If

            ' 11/25/03 Add Row Summaries Functionality
            ' Prevent recalculating while in the process of recalculating.
            ' 
            If Me.inCalculateSummary Then
                Return
            End If

            Me.inCalculateSummary = True

            Try
                ' Set the version number to the latest value so we don't continue to 
                ' unnecessarily calculate summaries.
                '
                Me.verifiedSummaryCalculationsVersion = Me.SummarySettings.SummaryCalculationsVersion
                Me.verifiedDataChangedVersion = rows.DataChangedVersion

                ' Kept so the new result can be compared against it below.
                Dim oldCalculatedSummaryValue As Object = Me.calculatedSummaryValue

                ' Calculate the summary value.
                '
                Me.calculatedSummaryValue = Me.CalculateSummaryValue( _
                    rows, _
                    Me.SummarySettings _
                    )

                ' Notify the calc engine and fire the SummaryValueChanged event
                ' if the value has changed.
                '
                Dim grid As UltraGrid = If(Not rows.Band Is Nothing AndAlso Not rows.Band.Layout Is Nothing, _
                    TryCast(rows.Band.Layout.Grid, UltraGrid), Nothing)

                If Not grid Is Nothing Then
                    Dim valueChanged As Boolean = True

                    ' The same reference counts as unchanged, which covers Nothing to Nothing. Two
                    ' non-Nothing values count as unchanged only if their types match and Equals
                    ' holds. A boxed Decimal 10 against another boxed Decimal 10 is unchanged, but
                    ' Integer 10 against Decimal 10 counts as changed.
                    If oldCalculatedSummaryValue Is Me.calculatedSummaryValue Then
                        valueChanged = False
                    ElseIf Not oldCalculatedSummaryValue Is Nothing AndAlso Not Me.calculatedSummaryValue Is Nothing _
                        AndAlso oldCalculatedSummaryValue.GetType() Is Me.calculatedSummaryValue.GetType() _
                        AndAlso oldCalculatedSummaryValue.Equals(Me.calculatedSummaryValue) Then
                        valueChanged = False
                    End If

                    If valueChanged Then
                        ' Only an already-created reference is notified, since HasCalcReference
                        ' does not create one. A reference that holds its own formula is skipped,
                        ' and so is every reference while layout notifications are suspended.
                        If Me.HasCalcReference AndAlso Not Me.CalcReference.HasFormula _
                            AndAlso Not Me.Layout.CalcManagerNotificationsSuspended Then
                            Me.CalcReference.NotifyCalcEngineValueChanged()
                        End If

                        ' The event is raised whenever the value changed, whether or not the calc
                        ' reference was notified.
                        grid.FireEvent(GridEventIds.SummaryValueChanged, New SummaryValueChangedEventArgs(Me))
                    End If
                End If

            Finally
                ' Cleared in Finally so an exception during calculation cannot leave the re-entry
                ' guard stuck, which would block all later recalculation.
                Me.inCalculateSummary = False
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing for any case it cannot compute; Value then returns that Nothing and
        ''' SummaryText shows the column's null text.
        ''' </summary>
        Private Function CalculateSummaryValue(ByVal rows As RowsCollection, ByVal summarySettings As SummarySettings) As Object
            ' A Custom summary without a calculator yields Nothing rather than an error.
            If SummaryType.Custom = summarySettings.SummaryType AndAlso summarySettings.CustomSummaryCalculator Is Nothing Then
                Return Nothing
            End If

            Dim calculator As ICustomSummaryCalculator = Nothing

            ' Built-in types get a fresh calculator on every calculation, so no totals carry over
            ' between runs. Formula summaries return Nothing here because their values come
            ' through the calc reference in Value.
            Select Case summarySettings.SummaryType
                Case SummaryType.Average
                    calculator = New AverageSummaryCalculator()
                Case SummaryType.Count
                    calculator = New CountSummaryCalculator()
                Case SummaryType.Maximum
                    calculator = New MaximumSummaryCalculator()
                Case SummaryType.Minimum
                    calculator = New MinimumSummaryCalculator()
                Case SummaryType.Sum
                    calculator = New SumSummaryCalculator()
                Case SummaryType.Custom
                    calculator = summarySettings.CustomSummaryCalculator
                Case SummaryType.Formula
                    Return Nothing
                Case Else
                    Return Nothing
            End Select

            If summarySettings.SourceColumn Is Nothing Then
                Return Nothing
            End If

            ' The source column must be in the settings' band or one of its descendants; a column
            ' from an unrelated band yields Nothing.
            If Not summarySettings.SourceColumn.Band Is summarySettings.ParentCollection.Band AndAlso _
                Not summarySettings.SourceColumn.Band.IsDescendantOfBand(summarySettings.ParentCollection.Band) Then
                Return Nothing
            End If

            ' Begin resets the calculator and End produces the result. The traversal walks rows of
            ' the source column's band, and RowCallback aggregates every visible data row in
            ' between.
            calculator.BeginCustomSummary(summarySettings, rows)
            rows.InternalTraverseRowsHelper(summarySettings.SourceColumn.Band, New SummaryValue.RowCallback(calculator, summarySettings), True)
            Return calculator.EndCustomSummary(summarySettings, rows)
        End Function

        ''' <summary>
        ''' Public entry for a caller that knows only the display area; it wraps the area in a
        ''' context.
        ''' </summary>
        Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef propFlags As AppearancePropFlags, ByVal summaryDisplayArea As SummaryDisplayAreas)
            Me.ResolveAppearance(appData, propFlags, New SummaryDisplayAreaContext(summaryDisplayArea))
        End Sub

        ''' <summary>
        ''' Without a display area, the bottom scrolling summaries context is assumed.
        ''' </summary>
        Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef propFlags As AppearancePropFlags)
            Me.ResolveAppearance(appData, propFlags, SummaryDisplayAreaContext.BottomScrollingSummariesContext)
        End Sub

        ''' <summary>
        ''' Sources are tried from most specific to most general, with propFlags carrying the
        ''' properties still unresolved between steps. For group-by rows the order is selection,
        ''' this value's group-by appearance, Appearance, the settings' group-by appearance, band
        ''' overrides, error appearance and transparency. Elsewhere it is Appearance, the settings'
        ''' Appearance, then the error appearance. The parent collection comes last in both cases.
        ''' </summary>
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef propFlags As AppearancePropFlags, ByVal summaryDisplayAreaContext As SummaryDisplayAreaContext)
            Dim summaryBand As UltraGridBand = Me.Band
            Dim context As ResolveAppearanceContext

            If Not summaryDisplayAreaContext Is Nothing AndAlso summaryDisplayAreaContext.IsGroupByRowSummaries Then
                ' A selected group-by row first takes the band's selected group-by row appearance,
                ' and propFlags is replaced by whatever that step left unresolved.
                If Not summaryDisplayAreaContext.GroupByRowContext Is Nothing AndAlso summaryDisplayAreaContext.GroupByRowContext.Selected Then
                    context = New ResolveAppearanceContext(GetType(UltraGridGroupByRow), propFlags)
                    context.IsSelected = True
                    summaryBand.ResolveAppearance(appData, context)
                    propFlags = context.UnresolvedProps

                    ' If border colour is still unresolved, its bit is cleared from propFlags and
                    ' the border takes the fore colour, so the border matches the selected text.
                    If 0 <> (propFlags And AppearancePropFlags.BorderColor) Then
                        propFlags = propFlags Xor AppearancePropFlags.BorderColor
                        appData.BorderColor = appData.ForeColor
                    End If
                End If

                If Me.HasGroupBySummaryValueAppearance Then
                    Me.GroupBySummaryValueAppearance.MergeData(appData, propFlags)
                End If
            End If

            If Me.HasAppearance Then
                Me.Appearance.MergeData(appData, propFlags)
            End If

            Dim settings As SummarySettings = Me.SummarySettings

            ' Both branches fall through to the parent collection unless an early Return below
            ' finds nothing left to resolve.
            If Not summaryDisplayAreaContext Is Nothing AndAlso summaryDisplayAreaContext.IsGroupByRowSummaries Then
                If settings.HasGroupBySummaryValueAppearance Then
                    settings.GroupBySummaryValueAppearance.MergeData(appData, propFlags)
                End If

                summaryBand.MergeBLOverrideAppearances(appData, propFlags, UltraGridOverride.OverrideAppearanceIndex.GroupBySummaryValueAppearance)

                If Me.HasFormulaCalcError Then
                    summaryBand.MergeBLOverrideAppearances(appData, propFlags, UltraGridOverride.OverrideAppearanceIndex.FormulaErrorAppearance)
                End If

                ' Runs last in the group-by branch, after every appearance source has been merged.
                GridUtils.ResolveBackColorsToTransparent(appData, propFlags)
            Else
                If settings.HasAppearance Then
                    settings.Appearance.MergeData(appData, propFlags)
                End If

                ' Stops as soon as every requested property is resolved, skipping the error
                ' appearance and the parent collection.
                If 0 = propFlags Then
                    Return
                End If

                ' The formula error appearance only fills properties that the value and settings
                ' appearances left unset.
                If Me.HasFormulaCalcError Then
                    summaryBand.MergeBLOverrideAppearances(appData, propFlags, UltraGridOverride.OverrideAppearanceIndex.FormulaErrorAppearance)

                    If 0 = propFlags Then
                        Return
                    End If
                End If
            End If

            ' Final fallback for whatever is still unresolved.
            If Not Me.ParentCollection Is Nothing Then
                Me.ParentCollection.ResolveSummaryValueAppearance(summaryDisplayAreaContext, appData, propFlags)
            End If
        End Sub

        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Taken from the band of the parent rows, not from the settings' band.
                Return Me.ParentRows.Band.BorderStyleSummaryValueResolved
            End Get
        End Property

        ''' <summary>
        ''' Measures SummaryText in the resolved font. It returns Size.Empty when there is no grid
        ''' or no Graphics.
        ''' </summary>
        Friend Function GetRequiredSize(ByVal gr As Graphics) As Size
            Dim text As String = Me.SummaryText
            Dim grid As UltraGridBase = If(Not Me.ParentCollection.Band Is Nothing AndAlso Not Me.ParentCollection.Band.Layout.Grid Is Nothing, _
                Me.ParentCollection.Band.Layout.Grid, Nothing)

            If grid Is Nothing Then
                Return Size.Empty
            End If

            If gr Is Nothing Then
                Return Size.Empty
            End If

            Dim lines As Integer = Me.SummarySettings.Lines
            Dim measureFormat As StringFormat = New StringFormat()

            ' A Lines setting above 1 allows wrapping; 1, 0 or negative values measure a single
            ' unwrapped line.
            If lines > 1 Then
                measureFormat.FormatFlags = measureFormat.FormatFlags And Not StringFormatFlags.NoWrap
            Else
                measureFormat.FormatFlags = measureFormat.FormatFlags Or StringFormatFlags.NoWrap
            End If

            ' Trailing spaces and glyph overhang are included so the measured width does not clip
            ' the text.
            measureFormat.FormatFlags = measureFormat.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.FitBlackBox

            Dim appData As AppearanceData
            ' Only font data is requested, so the appearance chain is walked just for font
            ' properties.
            Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
            Me.ResolveAppearance(appData, flags)

            Dim baseFont As Font = grid.Font
            ' CreateFont gives Nothing when no font is overridden; the grid's own font is then
            ' used and must not be disposed, which is why only createdFont is disposed below.
            Dim createdFont As Font = appData.CreateFont(baseFont)

            If Not createdFont Is Nothing Then
                baseFont = createdFont
            End If

            Dim requiredSize As Size = DrawUtility.MeasureString(gr, text, baseFont, PointF.Empty, measureFormat).ToSize()
            ' One extra pixel of width is added to the measured text size.
            requiredSize.Width += 1

            If Not createdFont Is Nothing Then
                createdFont.Dispose()
            End If
            createdFont = Nothing

            If Not measureFormat Is Nothing Then
                measureFormat.Dispose()
            End If
            measureFormat = Nothing

            Return requiredSize
        End Function

#Region "RowCallback class"

        ''' <summary>
        ''' Passed to the row traversal; it holds the calculator and settings for one calculation
        ''' and feeds each qualifying row to the calculator.
        ''' </summary>
        Private Class RowCallback
            Implements RowsCollection.IRowCallback

            Private summarySettings As SummarySettings = Nothing
            Private summaryCalculator As ICustomSummaryCalculator = Nothing

            Friend Sub New(ByVal summaryCalculator As ICustomSummaryCalculator, ByVal summarySettings As SummarySettings)
                Me.summarySettings = summarySettings
                Me.summaryCalculator = summaryCalculator
            End Sub

            Private Function ProcessRow(ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow) As Boolean Implements RowsCollection.IRowCallback.ProcessRow
                ' The exact type test skips any row whose runtime type is a subclass of
                ' UltraGridRow, so only plain data rows are aggregated.
                If GetType(UltraGridRow) Is row.GetType() Then
                    ' Even if a particular row is hidden, other rows may be un-hidden
                    ' and their values have to be taken into account.
                    '
                    Dim hidden As Boolean = row.HiddenInternal
                    Dim ancestorRow As UltraGridRow = row.ParentRow
                    While Not ancestorRow Is Nothing
                        If Not (ancestorRow.Band Is Me.summarySettings.Band) AndAlso _
                            Not ancestorRow.Band.IsDescendantOfBand(Me.summarySettings.Band) Then

                            Exit While
                        End If

                        If ancestorRow.HiddenInternal Then
                            hidden = True
                            Exit While
                        End If

                        ancestorRow = ancestorRow.ParentRow
                    End While

                    If Not hidden Then
                        Me.summaryCalculator.AggregateCustomSummary(Me.summarySettings, row)
                    End If
                End If

                ' Returns True for every row, whether or not it was aggregated.
                Return True
            End Function
        End Class

#End Region ' RowCallback class

        ''' <summary>
        ''' Comes from the settings rather than from ParentRows, so it can differ from the band used
        ''' by BorderStyleResolved.
        ''' </summary>
        Friend ReadOnly Property Band() As UltraGridBand
            Get
                If Me.SummarySettings Is Nothing Then
                    Return Nothing
                End If

                Return Me.SummarySettings.Band
            End Get
        End Property


        Friend ReadOnly Property Layout() As UltraGridLayout
            Get
                If Me.Band Is Nothing Then
                    Return Nothing
                End If

                Return Me.Band.Layout
            End Get
        End Property

        ' 1/26/04 UWG2942
        ' 
        Friend ReadOnly Property CalcReference() As SummaryValueReference
            Get
                ' Created lazily and only when a layout exists; without a layout this returns
                ' Nothing, which the formula path then passes on to RefUtils.
                If Nothing Is Me.calcReferenceValue AndAlso Not Nothing Is Me.Layout Then
                    Me.calcReferenceValue = New SummaryValueReference(Me)
                End If

                Return Me.calcReferenceValue
            End Get
        End Property

        ' 6/24/04 UWG3443
        ' As a part of partial support for formulas, we have to support calculation
        ' engine. To do that we need to implement ISupportsCalcReference interface
        ' which requires HasCalcReference property.
        '
        Friend ReadOnly Property HasCalcReference() As Boolean
            Get
                ' Tests the field without creating the reference, so CalculateSummaryValue can
                ' check it cheaply.
                Return Not Nothing Is Me.calcReferenceValue
            End Get
        End Property

        ' 6/25/04 UWG3479
        ' Added HasFormulaCalcError property.
        '
        Friend ReadOnly Property HasFormulaCalcError() As Boolean
            Get
                ' The error text is thrown away; only the error flag matters here.
                Dim dummyErrorInfoText As String
                Return Me.GetFormulaCalcError(dummyErrorInfoText)
            End Get
        End Property

        ' 3/20/06 BR10811
        ' Added GetFormulaCalcError method.
        '
        Friend Function GetFormulaCalcError(ByRef errorInfoText As String) As Boolean
            ' The text is cleared first, so callers get Nothing whenever there is no active
            ' formula or no error.
            errorInfoText = Nothing

            If Me.SummarySettings.HasActiveFormula Then
                Dim isError As Boolean

                RefUtils.GetFormulaCalcValue( _
                    Me.CalcReference, isError, errorInfoText, Me.FormatProviderResolved)

                Return isError
            End If

            Return False
        End Function

        ' 1/26/04 UWG2942
        '
        Friend ReadOnly Property FormatResolved() As String
            Get
                ' 2/12/07 BR19649
                ' Moved the code into SummarySettings and use that here.
                ' 
                Return Me.SummarySettings.DisplayFormatResolved
            End Get
        End Property

        ''' <summary>
        ''' The source column's culture info is used for both formula results and formatted text; it
        ''' is Nothing without a source column.
        ''' </summary>
        Friend ReadOnly Property FormatProviderResolved() As System.IFormatProvider
            Get
                ' 8/16/06 XlsExport
                ' Use the source column's culture format info.
                ' 
                Return If(Me.SummarySettings.SourceColumn Is Nothing, Nothing, Me.SummarySettings.SourceColumn.FormatInfo)
            End Get
        End Property

        ' 2/9/05 - IDataErrorInfo Support
        ' Added ToolTipTextResolved property.
        '
        Friend ReadOnly Property ToolTipTextResolved() As String
            Get
                ' A tooltip is shown only for a formula error, and it shows that error's text.
                Dim errorInfoText As String
                If Me.GetFormulaCalcError(errorInfoText) Then
                    Return errorInfoText
                End If

                Return Nothing
            End Get
        End Property

        ' 7/27/05 - BR04544
        '
        Friend Sub InvalidateItemAllRegions()
            ' Invalidates the on-screen elements showing this value. Nothing is done without a
            ' layout, or when the top-level rows cannot be on screen.
            If Not Me.Layout Is Nothing Then
                ' 8/2/05 BR05413
                ' Don't bother dirtying the summary values of rows that are not visible.
                '
                If Not Me.ParentRows Is Nothing AndAlso Not Me.ParentRows.TopLevelRowsCollection.IsPotentiallyVisibleOnScreen Then
                    Return
                End If

                ' 9/14/06 BR06007
                ' Group-by rows can't be visible if they are filtered out. So we need to dirty the 
                ' ui elements of the group-by rows in the data area rather than dirting the ui 
                ' elements in the summary areas. The dirtying the ui elements in summary areas was
                ' the broken part of the fix for BR06007.
                '
                If Not Me.Layout Is Nothing AndAlso Me.Band.HasGroupBySortColumns _
                    AndAlso Not Me.SummarySettings Is Nothing AndAlso SummaryDisplayAreaContext.InGroupByRowsSummariesContext.DoesSummaryMatch(Me.SummarySettings) _
                    AndAlso Not Me.ParentRows Is Nothing AndAlso Me.ParentRows.TopLevelRowsCollection.IsPotentiallyVisibleOnScreen Then

                    Me.Layout.DirtyDataAreaElement()
                    Return
                End If


                Dim scrollRegions As RowScrollRegionsCollection = Me.Layout.RowScrollRegions
                Dim colScrollRegions As ColScrollRegionsCollection = Me.Layout.ColScrollRegions
                Dim layoutElement As UIElement = Me.Layout.UIElement

                If Not scrollRegions Is Nothing AndAlso Not colScrollRegions Is Nothing _
                    AndAlso Not layoutElement Is Nothing Then

                    ' Every pair of row and column scroll regions is visited, because the same
                    ' summary can be shown in each intersection; each matching element has its
                    ' children dirtied.
                    For i As Integer = 0 To scrollRegions.Count - 1
                        For j As Integer = 0 To colScrollRegions.Count - 1

                            Dim element As UIElement = layoutElement.GetDescendant(GetType(SummaryValueUIElement), _
                                                                                   Me, scrollRegions.Item(i), _
                                                                                   colScrollRegions.Item(j))

                            If Not element Is Nothing Then
                                element.DirtyChildElements()
                            End If
                        Next
                    Next
                End If
            End If
        End Sub

        ' 1/27/06 BR09462
        ' Added IsStillValid property.
        '
        Friend ReadOnly Property IsStillValid() As Boolean
            Get
                ' Valid only while not disposed, the settings are still valid, this value is still
                ' in its parent collection, and the parent rows are still valid; the checks
                ' short-circuit in that order.
                Return Not Me.Disposed _
                    AndAlso Me.SummarySettings.IsStillValid _
                    AndAlso Not Me.ParentCollection Is Nothing AndAlso Me.ParentCollection.IndexOf(Me) >= 0 _
                    AndAlso Not Me.ParentRows Is Nothing AndAlso Me.ParentRows.IsStillValid
            End Get
        End Property

#End Region 'Internal Methods

    End Class
#End Region 'SummaryValue class

End Namespace
