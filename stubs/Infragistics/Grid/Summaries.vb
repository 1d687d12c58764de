' Stand-in for the control vendor's grid classes SummarySettings, SummarySettingsCollection, SummaryValuesCollection, SummaryDisplayAreaContext (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>A summary of a band: the type of calculation over the values of a source column, where it shows,
    ''' its display format and appearances.</summary>
    Public Class SummarySettings
        Inherits Infragistics.Shared.KeyedSubObjectBase

        Private _summaryType As SummaryType = SummaryType.Sum
        Private _sourceColumn As UltraGridColumn
        Private _customSummaryCalculator As ICustomSummaryCalculator
        Private _displayFormat As String
        Private _summaryDisplayArea As SummaryDisplayAreas = SummaryDisplayAreas.Bottom
        Private _lines As Integer = 1
        Private _summaryCalculationsVersion As Integer
        Private _appearance As AppearanceHolder
        Private _groupBySummaryValueAppearance As AppearanceHolder

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn)
            MyBase.New(key)
            Me._summaryType = summaryType
            Me._sourceColumn = sourceColumn
        End Sub

        Public ReadOnly Property ParentCollection() As SummarySettingsCollection
            Get
                Return TryCast(Me.PrimaryCollection, SummarySettingsCollection)
            End Get
        End Property

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return If(Me.ParentCollection Is Nothing, Nothing, Me.ParentCollection.Band)
            End Get
        End Property

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return If(Me.Band Is Nothing, Nothing, Me.Band.Layout)
            End Get
        End Property

        Friend ReadOnly Property IsStillValid() As Boolean
            Get
                Return Not Me.Disposed AndAlso Me.Band IsNot Nothing
            End Get
        End Property

        Public Property SummaryType() As SummaryType
            Get
                Return Me._summaryType
            End Get
            Set(ByVal value As SummaryType)
                Me._summaryType = value
                Me.BumpCalculationsVersion()
            End Set
        End Property

        Public Property SourceColumn() As UltraGridColumn
            Get
                Return Me._sourceColumn
            End Get
            Set(ByVal value As UltraGridColumn)
                Me._sourceColumn = value
                Me.BumpCalculationsVersion()
            End Set
        End Property

        Public Property CustomSummaryCalculator() As ICustomSummaryCalculator
            Get
                Return Me._customSummaryCalculator
            End Get
            Set(ByVal value As ICustomSummaryCalculator)
                Me._customSummaryCalculator = value
                Me.BumpCalculationsVersion()
            End Set
        End Property

        Public Property SummaryDisplayArea() As SummaryDisplayAreas
            Get
                Return Me._summaryDisplayArea
            End Get
            Set(ByVal value As SummaryDisplayAreas)
                Me._summaryDisplayArea = value
                Me.NotifyPropChange(PropertyIds.Summaries)
            End Set
        End Property

        Public Property DisplayFormat() As String
            Get
                Return Me._displayFormat
            End Get
            Set(ByVal value As String)
                Me._displayFormat = value
                Me.NotifyPropChange(PropertyIds.Summaries)
            End Set
        End Property

        ''' <summary>The format of the summary's text: its own, else "{0}" after the summary type's name.</summary>
        Friend ReadOnly Property DisplayFormatResolved() As String
            Get
                If Not String.IsNullOrEmpty(Me._displayFormat) Then Return Me._displayFormat
                Return Me._summaryType.ToString() & " = {0}"
            End Get
        End Property

        Public Property Lines() As Integer
            Get
                Return Me._lines
            End Get
            Set(ByVal value As Integer)
                Me._lines = Math.Max(1, value)
            End Set
        End Property

        ''' <summary>Changes each time what the summary calculates changes.</summary>
        Friend ReadOnly Property SummaryCalculationsVersion() As Integer
            Get
                Return Me._summaryCalculationsVersion
            End Get
        End Property

        Friend Sub BumpCalculationsVersion()
            Me._summaryCalculationsVersion += 1
            Me.NotifyPropChange(PropertyIds.Summaries)
        End Sub

        ''' <summary>A formula summary is not calculated here: no calculation manager is in the code base.</summary>
        Friend ReadOnly Property HasActiveFormula() As Boolean
            Get
                Return False
            End Get
        End Property

        Private _formulaHolder As FormulaHolder

        Friend ReadOnly Property FormulaHolder() As FormulaHolder
            Get
                If Me._formulaHolder Is Nothing Then Me._formulaHolder = New FormulaHolder(Me)
                Return Me._formulaHolder
            End Get
        End Property

        Friend ReadOnly Property CalcReference() As Object
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Appearance() As AppearanceBase
            Get
                If Me._appearance Is Nothing Then Me._appearance = New AppearanceHolder()
                Return Me._appearance.Appearance
            End Get
        End Property

        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearance IsNot Nothing AndAlso Me._appearance.HasAppearance
            End Get
        End Property

        Public ReadOnly Property GroupBySummaryValueAppearance() As AppearanceBase
            Get
                If Me._groupBySummaryValueAppearance Is Nothing Then Me._groupBySummaryValueAppearance = New AppearanceHolder()
                Return Me._groupBySummaryValueAppearance.Appearance
            End Get
        End Property

        Public ReadOnly Property HasGroupBySummaryValueAppearance() As Boolean
            Get
                Return Me._groupBySummaryValueAppearance IsNot Nothing AndAlso Me._groupBySummaryValueAppearance.HasAppearance
            End Get
        End Property
    End Class

    Public Class SummarySettingsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

        Private ReadOnly _band As UltraGridBand

        Public Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Friend Sub InternalClearAll()
            Me.InternalClear()
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As SummarySettings
            Get
                Return DirectCast(Me.GetItem(index), SummarySettings)
            End Get
        End Property

    End Class

    ''' <summary>The summary values of a rows collection: one for each summary of its band.</summary>
    Public Class SummaryValuesCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Private ReadOnly _rows As RowsCollection

        Public Sub New(ByVal rows As RowsCollection)
            Me._rows = rows
        End Sub

        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return If(Me._rows Is Nothing, Nothing, Me._rows.Band)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SummaryValue
            Get
                Return DirectCast(Me.GetItem(index), SummaryValue)
            End Get
        End Property

        ''' <summary>Resolves a summary value's appearance from the band's overrides.</summary>
        Friend Sub ResolveSummaryValueAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            If Me.Band IsNot Nothing Then Me.Band.MergeOverrideAppearances(appData, flags, UltraGridOverride.OverrideAppearanceIndex.SummaryValueAppearance)
        End Sub
    End Class

    ''' <summary>Where a summary is shown: in the footers of the scrolling rows (at the bottom), or in the group-by
    ''' rows (of a group-by row when GroupByRowContext is set).</summary>
    Public Class SummaryDisplayAreaContext
        Private ReadOnly _summaryDisplayArea As SummaryDisplayAreas
        Private ReadOnly _groupByRow As UltraGridGroupByRow

        Public Shared ReadOnly BottomScrollingSummariesContext As New SummaryDisplayAreaContext(SummaryDisplayAreas.Bottom)
        Public Shared ReadOnly InGroupByRowsSummariesContext As New SummaryDisplayAreaContext(SummaryDisplayAreas.InGroupByRows)

        Public Sub New(ByVal summaryDisplayArea As SummaryDisplayAreas)
            Me._summaryDisplayArea = summaryDisplayArea
        End Sub

        Public Sub New(ByVal summaryDisplayArea As SummaryDisplayAreas, ByVal groupByRow As UltraGridGroupByRow)
            Me._summaryDisplayArea = summaryDisplayArea
            Me._groupByRow = groupByRow
        End Sub

        Public ReadOnly Property SummaryDisplayArea() As SummaryDisplayAreas
            Get
                Return Me._summaryDisplayArea
            End Get
        End Property

        ''' <summary>The group-by row whose summaries these are, Nothing for the scrolling rows.</summary>
        Public ReadOnly Property GroupByRowContext() As UltraGridGroupByRow
            Get
                Return Me._groupByRow
            End Get
        End Property

        Public ReadOnly Property IsGroupByRowSummaries() As Boolean
            Get
                Return (Me._summaryDisplayArea And (SummaryDisplayAreas.InGroupByRows Or SummaryDisplayAreas.GroupByRowsFooter)) <> 0
            End Get
        End Property

        ''' <summary>True when the summary is shown in this area.</summary>
        Public Function DoesSummaryMatch(ByVal summary As SummarySettings) As Boolean
            Return summary IsNot Nothing AndAlso (summary.SummaryDisplayArea And Me._summaryDisplayArea) <> 0
        End Function
    End Class

End Namespace
