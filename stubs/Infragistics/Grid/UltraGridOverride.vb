' Stand-in for the control vendor's UltraGridOverride (Infragistics.Win.UltraWinGrid), which is not in the code base:
' the behaviour and appearance settings a layout or a band overrides. Each setting keeps a "not set" default until
' it is assigned (ShouldSerializeX tells whether it is set, ResetX unsets it); the band and layout resolve unset
' ones from their defaults. Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinGrid

    <Serializable()> _
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class UltraGridOverride
        Inherits Infragistics.Shared.SubObjectBase

        Public Enum OverrideAppearanceIndex
            [FilterOperatorAppearance]
            [GroupBySummaryValueAppearance]
            [FormulaErrorAppearance]
            [FilterRowAppearanceActive]
            [SpecialRowSeparatorAppearance]
            [FilterClearButtonAppearance]
            [RowSelector]
            [RowPreview]
            [EditCell]
            [ActiveCell]
            [ActiveRow]
            [ActiveCardCaption]
            [SelectedCardCaption]
            [SelectedCell]
            [SelectedRow]
            [FixedHeaderAppearance]
            [FixedCellAppearance]
            [GroupByColumnHeader]
            [GroupByColumn]
            [CardCaption]
            [CardArea]
            [Header]
            [Cell]
            [RowAlternate]
            [Row]
            [SummaryFooterAppearance]
            [SummaryFooterCaptionAppearance]
            [SummaryValueAppearance]
            [MaskLiterals]
            [RowSelectorHeader]
            [FilterRowAppearance]
        End Enum

        Private _layout As UltraGridLayout
        Private ReadOnly _appearanceHolders As AppearanceHolder() = New AppearanceHolder([Enum].GetValues(GetType(OverrideAppearanceIndex)).Length - 1) {}

        Public Sub New()
        End Sub

        Public Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._layout
            End Get
        End Property

        Friend Sub InitLayout(ByVal layout As UltraGridLayout)
            Me.InitLayout(layout, False)
        End Sub

        Friend Sub InitLayout(ByVal layout As UltraGridLayout, ByVal calledFromEndInit As Boolean)
            Me._layout = layout
            For Each holder As AppearanceHolder In Me._appearanceHolders
                If holder IsNot Nothing AndAlso layout IsNot Nothing Then holder.Collection = layout.Appearances
            Next
        End Sub

#Region "Appearances"

        Private Function GetAppearance(ByVal index As OverrideAppearanceIndex) As AppearanceBase
            If Me._appearanceHolders(index) Is Nothing Then
                Me._appearanceHolders(index) = New AppearanceHolder()
                If Me._layout IsNot Nothing Then Me._appearanceHolders(index).Collection = Me._layout.Appearances
            End If
            Return Me._appearanceHolders(index).Appearance
        End Function

        Private Sub SetAppearance(ByVal index As OverrideAppearanceIndex, ByVal value As AppearanceBase)
            If Me._appearanceHolders(index) Is Nothing Then
                Me._appearanceHolders(index) = New AppearanceHolder()
                If Me._layout IsNot Nothing Then Me._appearanceHolders(index).Collection = Me._layout.Appearances
            End If
            Me._appearanceHolders(index).Appearance = value
            Me.NotifyPropChange(PropertyIds.Appearance)
        End Sub

        Private Sub ResetAppearance(ByVal index As OverrideAppearanceIndex)
            If Me._appearanceHolders(index) IsNot Nothing Then
                Me._appearanceHolders(index).Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

        ''' <summary>True when the appearance of the index has been made (and so may hold settings).</summary>
        Public Function HasAppearance(ByVal index As OverrideAppearanceIndex) As Boolean
            Return Me._appearanceHolders(index) IsNot Nothing AndAlso Me._appearanceHolders(index).HasAppearance
        End Function

        ''' <summary>The appearance of the index, or Nothing when it has not been made.</summary>
        Friend Function GetAppearanceIfAllocated(ByVal index As OverrideAppearanceIndex) As AppearanceBase
            If Not Me.HasAppearance(index) Then Return Nothing
            Return Me._appearanceHolders(index).Appearance
        End Function

        ''' <summary>The height of the font the appearance of the index sets, 0 when it sets none.</summary>
        Friend Function GetAppearenceFontHeight(ByVal index As OverrideAppearanceIndex) As Integer
            Dim appearance As AppearanceBase = Me.GetAppearanceIfAllocated(index)
            If appearance Is Nothing Then Return 0
            Dim appData As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
            appearance.MergeData(appData, flags)
            Dim fd As FontData = appData.FontData
            If fd Is Nothing OrElse (String.IsNullOrEmpty(fd.Name) AndAlso fd.SizeInPoints <= 0) Then Return 0
            Dim baseFont As Font = Control.DefaultFont
            Using font As New Font(If(String.IsNullOrEmpty(fd.Name), baseFont.Name, fd.Name), If(fd.SizeInPoints > 0, fd.SizeInPoints, baseFont.SizeInPoints))
                Return font.Height
            End Using
        End Function

        Public Property FilterOperatorAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.FilterOperatorAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.FilterOperatorAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasFilterOperatorAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.FilterOperatorAppearance)
            End Get
        End Property

        Public Function ShouldSerializeFilterOperatorAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.FilterOperatorAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.FilterOperatorAppearance).ShouldSerialize()
        End Function

        Public Sub ResetFilterOperatorAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.FilterOperatorAppearance)
        End Sub
        Public Property GroupBySummaryValueAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.GroupBySummaryValueAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.GroupBySummaryValueAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasGroupBySummaryValueAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.GroupBySummaryValueAppearance)
            End Get
        End Property

        Public Function ShouldSerializeGroupBySummaryValueAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.GroupBySummaryValueAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.GroupBySummaryValueAppearance).ShouldSerialize()
        End Function

        Public Sub ResetGroupBySummaryValueAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.GroupBySummaryValueAppearance)
        End Sub
        Public Property FormulaErrorAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.FormulaErrorAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.FormulaErrorAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasFormulaErrorAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.FormulaErrorAppearance)
            End Get
        End Property

        Public Function ShouldSerializeFormulaErrorAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.FormulaErrorAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.FormulaErrorAppearance).ShouldSerialize()
        End Function

        Public Sub ResetFormulaErrorAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.FormulaErrorAppearance)
        End Sub
        Public Property FilterRowAppearanceActiveAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.FilterRowAppearanceActive)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.FilterRowAppearanceActive, value)
            End Set
        End Property

        Public ReadOnly Property HasFilterRowAppearanceActiveAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.FilterRowAppearanceActive)
            End Get
        End Property

        Public Function ShouldSerializeFilterRowAppearanceActiveAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.FilterRowAppearanceActive) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.FilterRowAppearanceActive).ShouldSerialize()
        End Function

        Public Sub ResetFilterRowAppearanceActiveAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.FilterRowAppearanceActive)
        End Sub
        Public Property SpecialRowSeparatorAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SpecialRowSeparatorAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SpecialRowSeparatorAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSpecialRowSeparatorAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SpecialRowSeparatorAppearance)
            End Get
        End Property

        Public Function ShouldSerializeSpecialRowSeparatorAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SpecialRowSeparatorAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SpecialRowSeparatorAppearance).ShouldSerialize()
        End Function

        Public Sub ResetSpecialRowSeparatorAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SpecialRowSeparatorAppearance)
        End Sub
        Public Property FilterClearButtonAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.FilterClearButtonAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.FilterClearButtonAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasFilterClearButtonAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.FilterClearButtonAppearance)
            End Get
        End Property

        Public Function ShouldSerializeFilterClearButtonAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.FilterClearButtonAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.FilterClearButtonAppearance).ShouldSerialize()
        End Function

        Public Sub ResetFilterClearButtonAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.FilterClearButtonAppearance)
        End Sub
        Public Property RowSelectorAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.RowSelector)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.RowSelector, value)
            End Set
        End Property

        Public ReadOnly Property HasRowSelectorAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.RowSelector)
            End Get
        End Property

        Public Function ShouldSerializeRowSelectorAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.RowSelector) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.RowSelector).ShouldSerialize()
        End Function

        Public Sub ResetRowSelectorAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.RowSelector)
        End Sub
        Public Property RowPreviewAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.RowPreview)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.RowPreview, value)
            End Set
        End Property

        Public ReadOnly Property HasRowPreviewAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.RowPreview)
            End Get
        End Property

        Public Function ShouldSerializeRowPreviewAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.RowPreview) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.RowPreview).ShouldSerialize()
        End Function

        Public Sub ResetRowPreviewAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.RowPreview)
        End Sub
        Public Property EditCellAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.EditCell)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.EditCell, value)
            End Set
        End Property

        Public ReadOnly Property HasEditCellAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.EditCell)
            End Get
        End Property

        Public Function ShouldSerializeEditCellAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.EditCell) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.EditCell).ShouldSerialize()
        End Function

        Public Sub ResetEditCellAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.EditCell)
        End Sub
        Public Property ActiveCellAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.ActiveCell)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.ActiveCell, value)
            End Set
        End Property

        Public ReadOnly Property HasActiveCellAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.ActiveCell)
            End Get
        End Property

        Public Function ShouldSerializeActiveCellAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.ActiveCell) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.ActiveCell).ShouldSerialize()
        End Function

        Public Sub ResetActiveCellAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.ActiveCell)
        End Sub
        Public Property ActiveRowAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.ActiveRow)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.ActiveRow, value)
            End Set
        End Property

        Public ReadOnly Property HasActiveRowAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.ActiveRow)
            End Get
        End Property

        Public Function ShouldSerializeActiveRowAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.ActiveRow) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.ActiveRow).ShouldSerialize()
        End Function

        Public Sub ResetActiveRowAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.ActiveRow)
        End Sub
        Public Property ActiveCardCaptionAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.ActiveCardCaption)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.ActiveCardCaption, value)
            End Set
        End Property

        Public ReadOnly Property HasActiveCardCaptionAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.ActiveCardCaption)
            End Get
        End Property

        Public Function ShouldSerializeActiveCardCaptionAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.ActiveCardCaption) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.ActiveCardCaption).ShouldSerialize()
        End Function

        Public Sub ResetActiveCardCaptionAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.ActiveCardCaption)
        End Sub
        Public Property SelectedCardCaptionAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SelectedCardCaption)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SelectedCardCaption, value)
            End Set
        End Property

        Public ReadOnly Property HasSelectedCardCaptionAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SelectedCardCaption)
            End Get
        End Property

        Public Function ShouldSerializeSelectedCardCaptionAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SelectedCardCaption) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SelectedCardCaption).ShouldSerialize()
        End Function

        Public Sub ResetSelectedCardCaptionAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SelectedCardCaption)
        End Sub
        Public Property SelectedCellAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SelectedCell)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SelectedCell, value)
            End Set
        End Property

        Public ReadOnly Property HasSelectedCellAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SelectedCell)
            End Get
        End Property

        Public Function ShouldSerializeSelectedCellAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SelectedCell) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SelectedCell).ShouldSerialize()
        End Function

        Public Sub ResetSelectedCellAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SelectedCell)
        End Sub
        Public Property SelectedRowAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SelectedRow)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SelectedRow, value)
            End Set
        End Property

        Public ReadOnly Property HasSelectedRowAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SelectedRow)
            End Get
        End Property

        Public Function ShouldSerializeSelectedRowAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SelectedRow) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SelectedRow).ShouldSerialize()
        End Function

        Public Sub ResetSelectedRowAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SelectedRow)
        End Sub
        Public Property FixedHeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.FixedHeaderAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.FixedHeaderAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasFixedHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.FixedHeaderAppearance)
            End Get
        End Property

        Public Function ShouldSerializeFixedHeaderAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.FixedHeaderAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.FixedHeaderAppearance).ShouldSerialize()
        End Function

        Public Sub ResetFixedHeaderAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.FixedHeaderAppearance)
        End Sub
        Public Property FixedCellAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.FixedCellAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.FixedCellAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasFixedCellAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.FixedCellAppearance)
            End Get
        End Property

        Public Function ShouldSerializeFixedCellAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.FixedCellAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.FixedCellAppearance).ShouldSerialize()
        End Function

        Public Sub ResetFixedCellAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.FixedCellAppearance)
        End Sub
        Public Property GroupByColumnHeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.GroupByColumnHeader)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.GroupByColumnHeader, value)
            End Set
        End Property

        Public ReadOnly Property HasGroupByColumnHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.GroupByColumnHeader)
            End Get
        End Property

        Public Function ShouldSerializeGroupByColumnHeaderAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.GroupByColumnHeader) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.GroupByColumnHeader).ShouldSerialize()
        End Function

        Public Sub ResetGroupByColumnHeaderAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.GroupByColumnHeader)
        End Sub
        Public Property GroupByColumnAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.GroupByColumn)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.GroupByColumn, value)
            End Set
        End Property

        Public ReadOnly Property HasGroupByColumnAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.GroupByColumn)
            End Get
        End Property

        Public Function ShouldSerializeGroupByColumnAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.GroupByColumn) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.GroupByColumn).ShouldSerialize()
        End Function

        Public Sub ResetGroupByColumnAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.GroupByColumn)
        End Sub
        Public Property CardCaptionAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.CardCaption)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.CardCaption, value)
            End Set
        End Property

        Public ReadOnly Property HasCardCaptionAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.CardCaption)
            End Get
        End Property

        Public Function ShouldSerializeCardCaptionAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.CardCaption) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.CardCaption).ShouldSerialize()
        End Function

        Public Sub ResetCardCaptionAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.CardCaption)
        End Sub
        Public Property CardAreaAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.CardArea)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.CardArea, value)
            End Set
        End Property

        Public ReadOnly Property HasCardAreaAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.CardArea)
            End Get
        End Property

        Public Function ShouldSerializeCardAreaAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.CardArea) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.CardArea).ShouldSerialize()
        End Function

        Public Sub ResetCardAreaAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.CardArea)
        End Sub
        Public Property HeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.Header)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.Header, value)
            End Set
        End Property

        Public ReadOnly Property HasHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.Header)
            End Get
        End Property

        Public Function ShouldSerializeHeaderAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.Header) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.Header).ShouldSerialize()
        End Function

        Public Sub ResetHeaderAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.Header)
        End Sub
        Public Property CellAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.Cell)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.Cell, value)
            End Set
        End Property

        Public ReadOnly Property HasCellAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.Cell)
            End Get
        End Property

        Public Function ShouldSerializeCellAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.Cell) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.Cell).ShouldSerialize()
        End Function

        Public Sub ResetCellAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.Cell)
        End Sub
        Public Property RowAlternateAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.RowAlternate)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.RowAlternate, value)
            End Set
        End Property

        Public ReadOnly Property HasRowAlternateAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.RowAlternate)
            End Get
        End Property

        Public Function ShouldSerializeRowAlternateAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.RowAlternate) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.RowAlternate).ShouldSerialize()
        End Function

        Public Sub ResetRowAlternateAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.RowAlternate)
        End Sub
        Public Property RowAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.Row)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.Row, value)
            End Set
        End Property

        Public ReadOnly Property HasRowAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.Row)
            End Get
        End Property

        Public Function ShouldSerializeRowAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.Row) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.Row).ShouldSerialize()
        End Function

        Public Sub ResetRowAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.Row)
        End Sub
        Public Property SummaryFooterAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SummaryFooterAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SummaryFooterAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSummaryFooterAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SummaryFooterAppearance)
            End Get
        End Property

        Public Function ShouldSerializeSummaryFooterAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SummaryFooterAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SummaryFooterAppearance).ShouldSerialize()
        End Function

        Public Sub ResetSummaryFooterAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SummaryFooterAppearance)
        End Sub
        Public Property SummaryFooterCaptionAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SummaryFooterCaptionAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SummaryFooterCaptionAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSummaryFooterCaptionAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SummaryFooterCaptionAppearance)
            End Get
        End Property

        Public Function ShouldSerializeSummaryFooterCaptionAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SummaryFooterCaptionAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SummaryFooterCaptionAppearance).ShouldSerialize()
        End Function

        Public Sub ResetSummaryFooterCaptionAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SummaryFooterCaptionAppearance)
        End Sub
        Public Property SummaryValueAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.SummaryValueAppearance)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.SummaryValueAppearance, value)
            End Set
        End Property

        Public ReadOnly Property HasSummaryValueAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.SummaryValueAppearance)
            End Get
        End Property

        Public Function ShouldSerializeSummaryValueAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.SummaryValueAppearance) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.SummaryValueAppearance).ShouldSerialize()
        End Function

        Public Sub ResetSummaryValueAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.SummaryValueAppearance)
        End Sub
        Public Property MaskLiteralsAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.MaskLiterals)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.MaskLiterals, value)
            End Set
        End Property

        Public ReadOnly Property HasMaskLiteralsAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.MaskLiterals)
            End Get
        End Property

        Public Function ShouldSerializeMaskLiteralsAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.MaskLiterals) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.MaskLiterals).ShouldSerialize()
        End Function

        Public Sub ResetMaskLiteralsAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.MaskLiterals)
        End Sub
        Public Property RowSelectorHeaderAppearance() As AppearanceBase
            Get
                Return Me.GetAppearance(OverrideAppearanceIndex.RowSelectorHeader)
            End Get
            Set(ByVal value As AppearanceBase)
                Me.SetAppearance(OverrideAppearanceIndex.RowSelectorHeader, value)
            End Set
        End Property

        Public ReadOnly Property HasRowSelectorHeaderAppearance() As Boolean
            Get
                Return Me.HasAppearance(OverrideAppearanceIndex.RowSelectorHeader)
            End Get
        End Property

        Public Function ShouldSerializeRowSelectorHeaderAppearance() As Boolean
            Return Me.HasAppearance(OverrideAppearanceIndex.RowSelectorHeader) AndAlso Me._appearanceHolders(OverrideAppearanceIndex.RowSelectorHeader).ShouldSerialize()
        End Function

        Public Sub ResetRowSelectorHeaderAppearance()
            Me.ResetAppearance(OverrideAppearanceIndex.RowSelectorHeader)
        End Sub

#End Region

#Region "Settings"

        Private _allowAddNew As AllowAddNew = AllowAddNew.[Default]

        Public Property AllowAddNew() As AllowAddNew
            Get
                Return Me._allowAddNew
            End Get
            Set(ByVal value As AllowAddNew)
                If Not Object.Equals(value, Me._allowAddNew) Then
                    Me._allowAddNew = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowAddNew() As Boolean
            Return Me._allowAddNew <> AllowAddNew.[Default]
        End Function

        Public Sub ResetAllowAddNew()
            Me.AllowAddNew = AllowAddNew.[Default]
        End Sub

        Private _allowColMoving As AllowColMoving = AllowColMoving.[Default]

        Public Property AllowColMoving() As AllowColMoving
            Get
                Return Me._allowColMoving
            End Get
            Set(ByVal value As AllowColMoving)
                If Not Object.Equals(value, Me._allowColMoving) Then
                    Me._allowColMoving = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowColMoving() As Boolean
            Return Me._allowColMoving <> AllowColMoving.[Default]
        End Function

        Public Sub ResetAllowColMoving()
            Me.AllowColMoving = AllowColMoving.[Default]
        End Sub

        Private _allowColSizing As AllowColSizing = AllowColSizing.[Default]

        Public Property AllowColSizing() As AllowColSizing
            Get
                Return Me._allowColSizing
            End Get
            Set(ByVal value As AllowColSizing)
                If Not Object.Equals(value, Me._allowColSizing) Then
                    Me._allowColSizing = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowColSizing() As Boolean
            Return Me._allowColSizing <> AllowColSizing.[Default]
        End Function

        Public Sub ResetAllowColSizing()
            Me.AllowColSizing = AllowColSizing.[Default]
        End Sub

        Private _allowColSwapping As AllowColSwapping = AllowColSwapping.[Default]

        Public Property AllowColSwapping() As AllowColSwapping
            Get
                Return Me._allowColSwapping
            End Get
            Set(ByVal value As AllowColSwapping)
                If Not Object.Equals(value, Me._allowColSwapping) Then
                    Me._allowColSwapping = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowColSwapping() As Boolean
            Return Me._allowColSwapping <> AllowColSwapping.[Default]
        End Function

        Public Sub ResetAllowColSwapping()
            Me.AllowColSwapping = AllowColSwapping.[Default]
        End Sub

        Private _allowDelete As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property AllowDelete() As DefaultableBoolean
            Get
                Return Me._allowDelete
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowDelete) Then
                    Me._allowDelete = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowDelete() As Boolean
            Return Me._allowDelete <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetAllowDelete()
            Me.AllowDelete = DefaultableBoolean.[Default]
        End Sub

        Private _allowGroupBy As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property AllowGroupBy() As DefaultableBoolean
            Get
                Return Me._allowGroupBy
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowGroupBy) Then
                    Me._allowGroupBy = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowGroupBy() As Boolean
            Return Me._allowGroupBy <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetAllowGroupBy()
            Me.AllowGroupBy = DefaultableBoolean.[Default]
        End Sub

        Private _allowGroupMoving As AllowGroupMoving = AllowGroupMoving.[Default]

        Public Property AllowGroupMoving() As AllowGroupMoving
            Get
                Return Me._allowGroupMoving
            End Get
            Set(ByVal value As AllowGroupMoving)
                If Not Object.Equals(value, Me._allowGroupMoving) Then
                    Me._allowGroupMoving = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowGroupMoving() As Boolean
            Return Me._allowGroupMoving <> AllowGroupMoving.[Default]
        End Function

        Public Sub ResetAllowGroupMoving()
            Me.AllowGroupMoving = AllowGroupMoving.[Default]
        End Sub

        Private _allowGroupSwapping As AllowGroupSwapping = AllowGroupSwapping.[Default]

        Public Property AllowGroupSwapping() As AllowGroupSwapping
            Get
                Return Me._allowGroupSwapping
            End Get
            Set(ByVal value As AllowGroupSwapping)
                If Not Object.Equals(value, Me._allowGroupSwapping) Then
                    Me._allowGroupSwapping = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowGroupSwapping() As Boolean
            Return Me._allowGroupSwapping <> AllowGroupSwapping.[Default]
        End Function

        Public Sub ResetAllowGroupSwapping()
            Me.AllowGroupSwapping = AllowGroupSwapping.[Default]
        End Sub

        Private _allowRowFiltering As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property AllowRowFiltering() As DefaultableBoolean
            Get
                Return Me._allowRowFiltering
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowRowFiltering) Then
                    Me._allowRowFiltering = value
                    Me.NotifyPropChange(PropertyIds.AllowRowFiltering)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowRowFiltering() As Boolean
            Return Me._allowRowFiltering <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetAllowRowFiltering()
            Me.AllowRowFiltering = DefaultableBoolean.[Default]
        End Sub

        Private _allowRowLayoutCellSpanSizing As GridBagLayoutAllowSpanSizing = CType(0, GridBagLayoutAllowSpanSizing)

        Public Property AllowRowLayoutCellSpanSizing() As GridBagLayoutAllowSpanSizing
            Get
                Return Me._allowRowLayoutCellSpanSizing
            End Get
            Set(ByVal value As GridBagLayoutAllowSpanSizing)
                If Not Object.Equals(value, Me._allowRowLayoutCellSpanSizing) Then
                    Me._allowRowLayoutCellSpanSizing = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowRowLayoutCellSpanSizing() As Boolean
            Return Me._allowRowLayoutCellSpanSizing <> CType(0, GridBagLayoutAllowSpanSizing)
        End Function

        Public Sub ResetAllowRowLayoutCellSpanSizing()
            Me.AllowRowLayoutCellSpanSizing = CType(0, GridBagLayoutAllowSpanSizing)
        End Sub

        Private _allowRowLayoutColMoving As GridBagLayoutAllowMoving = CType(0, GridBagLayoutAllowMoving)

        Public Property AllowRowLayoutColMoving() As GridBagLayoutAllowMoving
            Get
                Return Me._allowRowLayoutColMoving
            End Get
            Set(ByVal value As GridBagLayoutAllowMoving)
                If Not Object.Equals(value, Me._allowRowLayoutColMoving) Then
                    Me._allowRowLayoutColMoving = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowRowLayoutColMoving() As Boolean
            Return Me._allowRowLayoutColMoving <> CType(0, GridBagLayoutAllowMoving)
        End Function

        Public Sub ResetAllowRowLayoutColMoving()
            Me.AllowRowLayoutColMoving = CType(0, GridBagLayoutAllowMoving)
        End Sub

        Private _allowRowLayoutLabelSpanSizing As GridBagLayoutAllowSpanSizing = CType(0, GridBagLayoutAllowSpanSizing)

        Public Property AllowRowLayoutLabelSpanSizing() As GridBagLayoutAllowSpanSizing
            Get
                Return Me._allowRowLayoutLabelSpanSizing
            End Get
            Set(ByVal value As GridBagLayoutAllowSpanSizing)
                If Not Object.Equals(value, Me._allowRowLayoutLabelSpanSizing) Then
                    Me._allowRowLayoutLabelSpanSizing = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowRowLayoutLabelSpanSizing() As Boolean
            Return Me._allowRowLayoutLabelSpanSizing <> CType(0, GridBagLayoutAllowSpanSizing)
        End Function

        Public Sub ResetAllowRowLayoutLabelSpanSizing()
            Me.AllowRowLayoutLabelSpanSizing = CType(0, GridBagLayoutAllowSpanSizing)
        End Sub

        Private _allowRowSummaries As AllowRowSummaries = AllowRowSummaries.[Default]

        Public Property AllowRowSummaries() As AllowRowSummaries
            Get
                Return Me._allowRowSummaries
            End Get
            Set(ByVal value As AllowRowSummaries)
                If Not Object.Equals(value, Me._allowRowSummaries) Then
                    Me._allowRowSummaries = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowRowSummaries() As Boolean
            Return Me._allowRowSummaries <> AllowRowSummaries.[Default]
        End Function

        Public Sub ResetAllowRowSummaries()
            Me.AllowRowSummaries = AllowRowSummaries.[Default]
        End Sub

        Private _allowUpdate As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property AllowUpdate() As DefaultableBoolean
            Get
                Return Me._allowUpdate
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowUpdate) Then
                    Me._allowUpdate = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowUpdate() As Boolean
            Return Me._allowUpdate <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetAllowUpdate()
            Me.AllowUpdate = DefaultableBoolean.[Default]
        End Sub

        Private _borderStyleCardArea As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleCardArea() As UIElementBorderStyle
            Get
                Return Me._borderStyleCardArea
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleCardArea) Then
                    Me._borderStyleCardArea = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleCardArea() As Boolean
            Return Me._borderStyleCardArea <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleCardArea()
            Me.BorderStyleCardArea = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleCell As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleCell() As UIElementBorderStyle
            Get
                Return Me._borderStyleCell
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleCell) Then
                    Me._borderStyleCell = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleCell() As Boolean
            Return Me._borderStyleCell <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleCell()
            Me.BorderStyleCell = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleFilterCell As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleFilterCell() As UIElementBorderStyle
            Get
                Return Me._borderStyleFilterCell
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleFilterCell) Then
                    Me._borderStyleFilterCell = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleFilterCell() As Boolean
            Return Me._borderStyleFilterCell <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleFilterCell()
            Me.BorderStyleFilterCell = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleFilterOperator As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleFilterOperator() As UIElementBorderStyle
            Get
                Return Me._borderStyleFilterOperator
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleFilterOperator) Then
                    Me._borderStyleFilterOperator = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleFilterOperator() As Boolean
            Return Me._borderStyleFilterOperator <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleFilterOperator()
            Me.BorderStyleFilterOperator = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleFilterRow As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleFilterRow() As UIElementBorderStyle
            Get
                Return Me._borderStyleFilterRow
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleFilterRow) Then
                    Me._borderStyleFilterRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleFilterRow() As Boolean
            Return Me._borderStyleFilterRow <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleFilterRow()
            Me.BorderStyleFilterRow = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleHeader As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleHeader() As UIElementBorderStyle
            Get
                Return Me._borderStyleHeader
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleHeader) Then
                    Me._borderStyleHeader = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleHeader() As Boolean
            Return Me._borderStyleHeader <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleHeader()
            Me.BorderStyleHeader = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleRow As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleRow() As UIElementBorderStyle
            Get
                Return Me._borderStyleRow
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleRow) Then
                    Me._borderStyleRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleRow() As Boolean
            Return Me._borderStyleRow <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleRow()
            Me.BorderStyleRow = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleRowSelector As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleRowSelector() As UIElementBorderStyle
            Get
                Return Me._borderStyleRowSelector
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleRowSelector) Then
                    Me._borderStyleRowSelector = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleRowSelector() As Boolean
            Return Me._borderStyleRowSelector <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleRowSelector()
            Me.BorderStyleRowSelector = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleSpecialRowSeparator As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleSpecialRowSeparator() As UIElementBorderStyle
            Get
                Return Me._borderStyleSpecialRowSeparator
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleSpecialRowSeparator) Then
                    Me._borderStyleSpecialRowSeparator = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleSpecialRowSeparator() As Boolean
            Return Me._borderStyleSpecialRowSeparator <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleSpecialRowSeparator()
            Me.BorderStyleSpecialRowSeparator = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleSummaryFooter As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleSummaryFooter() As UIElementBorderStyle
            Get
                Return Me._borderStyleSummaryFooter
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleSummaryFooter) Then
                    Me._borderStyleSummaryFooter = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleSummaryFooter() As Boolean
            Return Me._borderStyleSummaryFooter <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleSummaryFooter()
            Me.BorderStyleSummaryFooter = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleSummaryFooterCaption As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleSummaryFooterCaption() As UIElementBorderStyle
            Get
                Return Me._borderStyleSummaryFooterCaption
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleSummaryFooterCaption) Then
                    Me._borderStyleSummaryFooterCaption = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleSummaryFooterCaption() As Boolean
            Return Me._borderStyleSummaryFooterCaption <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleSummaryFooterCaption()
            Me.BorderStyleSummaryFooterCaption = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleSummaryValue As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleSummaryValue() As UIElementBorderStyle
            Get
                Return Me._borderStyleSummaryValue
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleSummaryValue) Then
                    Me._borderStyleSummaryValue = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleSummaryValue() As Boolean
            Return Me._borderStyleSummaryValue <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleSummaryValue()
            Me.BorderStyleSummaryValue = UIElementBorderStyle.[Default]
        End Sub

        Private _borderStyleTemplateAddRow As UIElementBorderStyle = UIElementBorderStyle.[Default]

        Public Property BorderStyleTemplateAddRow() As UIElementBorderStyle
            Get
                Return Me._borderStyleTemplateAddRow
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleTemplateAddRow) Then
                    Me._borderStyleTemplateAddRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBorderStyleTemplateAddRow() As Boolean
            Return Me._borderStyleTemplateAddRow <> UIElementBorderStyle.[Default]
        End Function

        Public Sub ResetBorderStyleTemplateAddRow()
            Me.BorderStyleTemplateAddRow = UIElementBorderStyle.[Default]
        End Sub

        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.[Default]

        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                If Not Object.Equals(value, Me._buttonStyle) Then
                    Me._buttonStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeButtonStyle() As Boolean
            Return Me._buttonStyle <> UIElementButtonStyle.[Default]
        End Function

        Public Sub ResetButtonStyle()
            Me.ButtonStyle = UIElementButtonStyle.[Default]
        End Sub

        Private _cardSpacing As Integer = -1

        Public Property CardSpacing() As Integer
            Get
                Return Me._cardSpacing
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._cardSpacing) Then
                    Me._cardSpacing = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeCardSpacing() As Boolean
            Return Me._cardSpacing <> -1
        End Function

        Public Sub ResetCardSpacing()
            Me.CardSpacing = -1
        End Sub

        Private _cellClickAction As CellClickAction = CellClickAction.[Default]

        Public Property CellClickAction() As CellClickAction
            Get
                Return Me._cellClickAction
            End Get
            Set(ByVal value As CellClickAction)
                If Not Object.Equals(value, Me._cellClickAction) Then
                    Me._cellClickAction = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeCellClickAction() As Boolean
            Return Me._cellClickAction <> CellClickAction.[Default]
        End Function

        Public Sub ResetCellClickAction()
            Me.CellClickAction = CellClickAction.[Default]
        End Sub

        Private _cellDisplayStyle As CellDisplayStyle = CellDisplayStyle.[Default]

        Public Property CellDisplayStyle() As CellDisplayStyle
            Get
                Return Me._cellDisplayStyle
            End Get
            Set(ByVal value As CellDisplayStyle)
                If Not Object.Equals(value, Me._cellDisplayStyle) Then
                    Me._cellDisplayStyle = value
                    Me.NotifyPropChange(PropertyIds.CellDisplayStyle)
                End If
            End Set
        End Property

        Public Function ShouldSerializeCellDisplayStyle() As Boolean
            Return Me._cellDisplayStyle <> CellDisplayStyle.[Default]
        End Function

        Public Sub ResetCellDisplayStyle()
            Me.CellDisplayStyle = CellDisplayStyle.[Default]
        End Sub

        Private _cellMultiLine As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property CellMultiLine() As DefaultableBoolean
            Get
                Return Me._cellMultiLine
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._cellMultiLine) Then
                    Me._cellMultiLine = value
                    Me.NotifyPropChange(PropertyIds.CellMultiLine)
                End If
            End Set
        End Property

        Public Function ShouldSerializeCellMultiLine() As Boolean
            Return Me._cellMultiLine <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetCellMultiLine()
            Me.CellMultiLine = DefaultableBoolean.[Default]
        End Sub

        Private _cellPadding As Integer = -1

        Public Property CellPadding() As Integer
            Get
                Return Me._cellPadding
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._cellPadding) Then
                    Me._cellPadding = value
                    Me.NotifyPropChange(PropertyIds.CellPadding)
                End If
            End Set
        End Property

        Public Function ShouldSerializeCellPadding() As Boolean
            Return Me._cellPadding <> -1
        End Function

        Public Sub ResetCellPadding()
            Me.CellPadding = -1
        End Sub

        Private _cellSpacing As Integer = -1

        Public Property CellSpacing() As Integer
            Get
                Return Me._cellSpacing
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._cellSpacing) Then
                    Me._cellSpacing = value
                    Me.NotifyPropChange(PropertyIds.CellSpacing)
                End If
            End Set
        End Property

        Public Function ShouldSerializeCellSpacing() As Boolean
            Return Me._cellSpacing <> -1
        End Function

        Public Sub ResetCellSpacing()
            Me.CellSpacing = -1
        End Sub

        Private _columnAutoSizeMode As ColumnAutoSizeMode = ColumnAutoSizeMode.[Default]

        Public Property ColumnAutoSizeMode() As ColumnAutoSizeMode
            Get
                Return Me._columnAutoSizeMode
            End Get
            Set(ByVal value As ColumnAutoSizeMode)
                If Not Object.Equals(value, Me._columnAutoSizeMode) Then
                    Me._columnAutoSizeMode = value
                    Me.NotifyPropChange(PropertyIds.ColumnAutoSizeMode)
                End If
            End Set
        End Property

        Public Function ShouldSerializeColumnAutoSizeMode() As Boolean
            Return Me._columnAutoSizeMode <> ColumnAutoSizeMode.[Default]
        End Function

        Public Sub ResetColumnAutoSizeMode()
            Me.ColumnAutoSizeMode = ColumnAutoSizeMode.[Default]
        End Sub

        Private _columnSizingArea As ColumnSizingArea = ColumnSizingArea.[Default]

        Public Property ColumnSizingArea() As ColumnSizingArea
            Get
                Return Me._columnSizingArea
            End Get
            Set(ByVal value As ColumnSizingArea)
                If Not Object.Equals(value, Me._columnSizingArea) Then
                    Me._columnSizingArea = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeColumnSizingArea() As Boolean
            Return Me._columnSizingArea <> ColumnSizingArea.[Default]
        End Function

        Public Sub ResetColumnSizingArea()
            Me.ColumnSizingArea = ColumnSizingArea.[Default]
        End Sub

        Private _defaultColWidth As Integer = -1

        Public Property DefaultColWidth() As Integer
            Get
                Return Me._defaultColWidth
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._defaultColWidth) Then
                    Me._defaultColWidth = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeDefaultColWidth() As Boolean
            Return Me._defaultColWidth <> -1
        End Function

        Public Sub ResetDefaultColWidth()
            Me.DefaultColWidth = -1
        End Sub

        Private _defaultRowHeight As Integer = -1

        Public Property DefaultRowHeight() As Integer
            Get
                Return Me._defaultRowHeight
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._defaultRowHeight) Then
                    Me._defaultRowHeight = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeDefaultRowHeight() As Boolean
            Return Me._defaultRowHeight <> -1
        End Function

        Public Sub ResetDefaultRowHeight()
            Me.DefaultRowHeight = -1
        End Sub

        Private _expansionIndicator As ShowExpansionIndicator = ShowExpansionIndicator.[Default]

        Public Property ExpansionIndicator() As ShowExpansionIndicator
            Get
                Return Me._expansionIndicator
            End Get
            Set(ByVal value As ShowExpansionIndicator)
                If Not Object.Equals(value, Me._expansionIndicator) Then
                    Me._expansionIndicator = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeExpansionIndicator() As Boolean
            Return Me._expansionIndicator <> ShowExpansionIndicator.[Default]
        End Function

        Public Sub ResetExpansionIndicator()
            Me.ExpansionIndicator = ShowExpansionIndicator.[Default]
        End Sub

        Private _filterClearButtonLocation As FilterClearButtonLocation = CType(0, FilterClearButtonLocation)

        Public Property FilterClearButtonLocation() As FilterClearButtonLocation
            Get
                Return Me._filterClearButtonLocation
            End Get
            Set(ByVal value As FilterClearButtonLocation)
                If Not Object.Equals(value, Me._filterClearButtonLocation) Then
                    Me._filterClearButtonLocation = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterClearButtonLocation() As Boolean
            Return Me._filterClearButtonLocation <> CType(0, FilterClearButtonLocation)
        End Function

        Public Sub ResetFilterClearButtonLocation()
            Me.FilterClearButtonLocation = CType(0, FilterClearButtonLocation)
        End Sub

        Private _filterComparisonType As FilterComparisonType = FilterComparisonType.[Default]

        Public Property FilterComparisonType() As FilterComparisonType
            Get
                Return Me._filterComparisonType
            End Get
            Set(ByVal value As FilterComparisonType)
                If Not Object.Equals(value, Me._filterComparisonType) Then
                    Me._filterComparisonType = value
                    Me.NotifyPropChange(PropertyIds.FilterComparisonType)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterComparisonType() As Boolean
            Return Me._filterComparisonType <> FilterComparisonType.[Default]
        End Function

        Public Sub ResetFilterComparisonType()
            Me.FilterComparisonType = FilterComparisonType.[Default]
        End Sub

        Private _filterEvaluationTrigger As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.[Default]

        Public Property FilterEvaluationTrigger() As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger
            Get
                Return Me._filterEvaluationTrigger
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger)
                If Not Object.Equals(value, Me._filterEvaluationTrigger) Then
                    Me._filterEvaluationTrigger = value
                    Me.NotifyPropChange(PropertyIds.FilterEvaluationTrigger)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterEvaluationTrigger() As Boolean
            Return Me._filterEvaluationTrigger <> Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.[Default]
        End Function

        Public Sub ResetFilterEvaluationTrigger()
            Me.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.[Default]
        End Sub

        Private _filterOperandStyle As Infragistics.Win.UltraWinGrid.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.[Default]

        Public Property FilterOperandStyle() As Infragistics.Win.UltraWinGrid.FilterOperandStyle
            Get
                Return Me._filterOperandStyle
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterOperandStyle)
                If Not Object.Equals(value, Me._filterOperandStyle) Then
                    Me._filterOperandStyle = value
                    Me.NotifyPropChange(PropertyIds.FilterOperandStyle)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterOperandStyle() As Boolean
            Return Me._filterOperandStyle <> Infragistics.Win.UltraWinGrid.FilterOperandStyle.[Default]
        End Function

        Public Sub ResetFilterOperandStyle()
            Me.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.[Default]
        End Sub

        Private _filterOperatorDefaultValue As FilterOperatorDefaultValue = FilterOperatorDefaultValue.[Default]

        Public Property FilterOperatorDefaultValue() As FilterOperatorDefaultValue
            Get
                Return Me._filterOperatorDefaultValue
            End Get
            Set(ByVal value As FilterOperatorDefaultValue)
                If Not Object.Equals(value, Me._filterOperatorDefaultValue) Then
                    Me._filterOperatorDefaultValue = value
                    Me.NotifyPropChange(PropertyIds.FilterOperatorDefaultValue)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterOperatorDefaultValue() As Boolean
            Return Me._filterOperatorDefaultValue <> FilterOperatorDefaultValue.[Default]
        End Function

        Public Sub ResetFilterOperatorDefaultValue()
            Me.FilterOperatorDefaultValue = FilterOperatorDefaultValue.[Default]
        End Sub

        Private _filterOperatorDropDownItems As FilterOperatorDropDownItems = FilterOperatorDropDownItems.[Default]

        Public Property FilterOperatorDropDownItems() As FilterOperatorDropDownItems
            Get
                Return Me._filterOperatorDropDownItems
            End Get
            Set(ByVal value As FilterOperatorDropDownItems)
                If Not Object.Equals(value, Me._filterOperatorDropDownItems) Then
                    Me._filterOperatorDropDownItems = value
                    Me.NotifyPropChange(PropertyIds.FilterOperatorDropDownItems)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterOperatorDropDownItems() As Boolean
            Return Me._filterOperatorDropDownItems <> FilterOperatorDropDownItems.[Default]
        End Function

        Public Sub ResetFilterOperatorDropDownItems()
            Me.FilterOperatorDropDownItems = FilterOperatorDropDownItems.[Default]
        End Sub

        Private _filterOperatorLocation As FilterOperatorLocation = FilterOperatorLocation.[Default]

        Public Property FilterOperatorLocation() As FilterOperatorLocation
            Get
                Return Me._filterOperatorLocation
            End Get
            Set(ByVal value As FilterOperatorLocation)
                If Not Object.Equals(value, Me._filterOperatorLocation) Then
                    Me._filterOperatorLocation = value
                    Me.NotifyPropChange(PropertyIds.FilterOperatorLocation)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterOperatorLocation() As Boolean
            Return Me._filterOperatorLocation <> FilterOperatorLocation.[Default]
        End Function

        Public Sub ResetFilterOperatorLocation()
            Me.FilterOperatorLocation = FilterOperatorLocation.[Default]
        End Sub

        Private _filterRowPrompt As String = Nothing

        Public Property FilterRowPrompt() As String
            Get
                Return Me._filterRowPrompt
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._filterRowPrompt) Then
                    Me._filterRowPrompt = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterRowPrompt() As Boolean
            Return Me._filterRowPrompt IsNot Nothing
        End Function

        Public Sub ResetFilterRowPrompt()
            Me.FilterRowPrompt = Nothing
        End Sub

        Private _filterRowSpacingAfter As Integer = -1

        Public Property FilterRowSpacingAfter() As Integer
            Get
                Return Me._filterRowSpacingAfter
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._filterRowSpacingAfter) Then
                    Me._filterRowSpacingAfter = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterRowSpacingAfter() As Boolean
            Return Me._filterRowSpacingAfter <> -1
        End Function

        Public Sub ResetFilterRowSpacingAfter()
            Me.FilterRowSpacingAfter = -1
        End Sub

        Private _filterRowSpacingBefore As Integer = -1

        Public Property FilterRowSpacingBefore() As Integer
            Get
                Return Me._filterRowSpacingBefore
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._filterRowSpacingBefore) Then
                    Me._filterRowSpacingBefore = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterRowSpacingBefore() As Boolean
            Return Me._filterRowSpacingBefore <> -1
        End Function

        Public Sub ResetFilterRowSpacingBefore()
            Me.FilterRowSpacingBefore = -1
        End Sub

        Private _filterUIType As FilterUIType = FilterUIType.[Default]

        Public Property FilterUIType() As FilterUIType
            Get
                Return Me._filterUIType
            End Get
            Set(ByVal value As FilterUIType)
                If Not Object.Equals(value, Me._filterUIType) Then
                    Me._filterUIType = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFilterUIType() As Boolean
            Return Me._filterUIType <> FilterUIType.[Default]
        End Function

        Public Sub ResetFilterUIType()
            Me.FilterUIType = FilterUIType.[Default]
        End Sub

        Private _fixedCellSeparatorColor As Color = Color.Empty

        Public Property FixedCellSeparatorColor() As Color
            Get
                Return Me._fixedCellSeparatorColor
            End Get
            Set(ByVal value As Color)
                If Not Object.Equals(value, Me._fixedCellSeparatorColor) Then
                    Me._fixedCellSeparatorColor = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFixedCellSeparatorColor() As Boolean
            Return Not Me._fixedCellSeparatorColor.IsEmpty
        End Function

        Public Sub ResetFixedCellSeparatorColor()
            Me.FixedCellSeparatorColor = Color.Empty
        End Sub

        Private _fixedRowIndicator As FixedRowIndicator = FixedRowIndicator.[Default]

        Public Property FixedRowIndicator() As FixedRowIndicator
            Get
                Return Me._fixedRowIndicator
            End Get
            Set(ByVal value As FixedRowIndicator)
                If Not Object.Equals(value, Me._fixedRowIndicator) Then
                    Me._fixedRowIndicator = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFixedRowIndicator() As Boolean
            Return Me._fixedRowIndicator <> FixedRowIndicator.[Default]
        End Function

        Public Sub ResetFixedRowIndicator()
            Me.FixedRowIndicator = FixedRowIndicator.[Default]
        End Sub

        Private _fixedRowSortOrder As FixedRowSortOrder = FixedRowSortOrder.[Default]

        Public Property FixedRowSortOrder() As FixedRowSortOrder
            Get
                Return Me._fixedRowSortOrder
            End Get
            Set(ByVal value As FixedRowSortOrder)
                If Not Object.Equals(value, Me._fixedRowSortOrder) Then
                    Me._fixedRowSortOrder = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFixedRowSortOrder() As Boolean
            Return Me._fixedRowSortOrder <> FixedRowSortOrder.[Default]
        End Function

        Public Sub ResetFixedRowSortOrder()
            Me.FixedRowSortOrder = FixedRowSortOrder.[Default]
        End Sub

        Private _fixedRowStyle As FixedRowStyle = FixedRowStyle.[Default]

        Public Property FixedRowStyle() As FixedRowStyle
            Get
                Return Me._fixedRowStyle
            End Get
            Set(ByVal value As FixedRowStyle)
                If Not Object.Equals(value, Me._fixedRowStyle) Then
                    Me._fixedRowStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFixedRowStyle() As Boolean
            Return Me._fixedRowStyle <> FixedRowStyle.[Default]
        End Function

        Public Sub ResetFixedRowStyle()
            Me.FixedRowStyle = FixedRowStyle.[Default]
        End Sub

        Private _fixedRowsLimit As Integer = -1

        Public Property FixedRowsLimit() As Integer
            Get
                Return Me._fixedRowsLimit
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._fixedRowsLimit) Then
                    Me._fixedRowsLimit = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFixedRowsLimit() As Boolean
            Return Me._fixedRowsLimit <> -1
        End Function

        Public Sub ResetFixedRowsLimit()
            Me.FixedRowsLimit = -1
        End Sub

        Private _formulaRowIndexSource As FormulaRowIndexSource = FormulaRowIndexSource.[Default]

        Public Property FormulaRowIndexSource() As FormulaRowIndexSource
            Get
                Return Me._formulaRowIndexSource
            End Get
            Set(ByVal value As FormulaRowIndexSource)
                If Not Object.Equals(value, Me._formulaRowIndexSource) Then
                    Me._formulaRowIndexSource = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeFormulaRowIndexSource() As Boolean
            Return Me._formulaRowIndexSource <> FormulaRowIndexSource.[Default]
        End Function

        Public Sub ResetFormulaRowIndexSource()
            Me.FormulaRowIndexSource = FormulaRowIndexSource.[Default]
        End Sub

        Private _groupByColumnsHidden As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property GroupByColumnsHidden() As DefaultableBoolean
            Get
                Return Me._groupByColumnsHidden
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._groupByColumnsHidden) Then
                    Me._groupByColumnsHidden = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByColumnsHidden() As Boolean
            Return Me._groupByColumnsHidden <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetGroupByColumnsHidden()
            Me.GroupByColumnsHidden = DefaultableBoolean.[Default]
        End Sub

        Private _groupByRowDescriptionMask As String = Nothing

        Public Property GroupByRowDescriptionMask() As String
            Get
                Return Me._groupByRowDescriptionMask
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._groupByRowDescriptionMask) Then
                    Me._groupByRowDescriptionMask = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByRowDescriptionMask() As Boolean
            Return Me._groupByRowDescriptionMask IsNot Nothing
        End Function

        Public Sub ResetGroupByRowDescriptionMask()
            Me.GroupByRowDescriptionMask = Nothing
        End Sub

        Private _groupByRowExpansionStyle As GroupByRowExpansionStyle = GroupByRowExpansionStyle.[Default]

        Public Property GroupByRowExpansionStyle() As GroupByRowExpansionStyle
            Get
                Return Me._groupByRowExpansionStyle
            End Get
            Set(ByVal value As GroupByRowExpansionStyle)
                If Not Object.Equals(value, Me._groupByRowExpansionStyle) Then
                    Me._groupByRowExpansionStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByRowExpansionStyle() As Boolean
            Return Me._groupByRowExpansionStyle <> GroupByRowExpansionStyle.[Default]
        End Function

        Public Sub ResetGroupByRowExpansionStyle()
            Me.GroupByRowExpansionStyle = GroupByRowExpansionStyle.[Default]
        End Sub

        Private _groupByRowInitialExpansionState As GroupByRowInitialExpansionState = GroupByRowInitialExpansionState.[Default]

        Public Property GroupByRowInitialExpansionState() As GroupByRowInitialExpansionState
            Get
                Return Me._groupByRowInitialExpansionState
            End Get
            Set(ByVal value As GroupByRowInitialExpansionState)
                If Not Object.Equals(value, Me._groupByRowInitialExpansionState) Then
                    Me._groupByRowInitialExpansionState = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByRowInitialExpansionState() As Boolean
            Return Me._groupByRowInitialExpansionState <> GroupByRowInitialExpansionState.[Default]
        End Function

        Public Sub ResetGroupByRowInitialExpansionState()
            Me.GroupByRowInitialExpansionState = GroupByRowInitialExpansionState.[Default]
        End Sub

        Private _groupByRowPadding As Integer = -1

        Public Property GroupByRowPadding() As Integer
            Get
                Return Me._groupByRowPadding
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._groupByRowPadding) Then
                    Me._groupByRowPadding = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByRowPadding() As Boolean
            Return Me._groupByRowPadding <> -1
        End Function

        Public Sub ResetGroupByRowPadding()
            Me.GroupByRowPadding = -1
        End Sub

        Private _groupByRowSpacingAfter As Integer = -1

        Public Property GroupByRowSpacingAfter() As Integer
            Get
                Return Me._groupByRowSpacingAfter
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._groupByRowSpacingAfter) Then
                    Me._groupByRowSpacingAfter = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByRowSpacingAfter() As Boolean
            Return Me._groupByRowSpacingAfter <> -1
        End Function

        Public Sub ResetGroupByRowSpacingAfter()
            Me.GroupByRowSpacingAfter = -1
        End Sub

        Private _groupByRowSpacingBefore As Integer = -1

        Public Property GroupByRowSpacingBefore() As Integer
            Get
                Return Me._groupByRowSpacingBefore
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._groupByRowSpacingBefore) Then
                    Me._groupByRowSpacingBefore = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupByRowSpacingBefore() As Boolean
            Return Me._groupByRowSpacingBefore <> -1
        End Function

        Public Sub ResetGroupByRowSpacingBefore()
            Me.GroupByRowSpacingBefore = -1
        End Sub

        Private _groupBySummaryDisplayStyle As GroupBySummaryDisplayStyle = GroupBySummaryDisplayStyle.[Default]

        Public Property GroupBySummaryDisplayStyle() As GroupBySummaryDisplayStyle
            Get
                Return Me._groupBySummaryDisplayStyle
            End Get
            Set(ByVal value As GroupBySummaryDisplayStyle)
                If Not Object.Equals(value, Me._groupBySummaryDisplayStyle) Then
                    Me._groupBySummaryDisplayStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeGroupBySummaryDisplayStyle() As Boolean
            Return Me._groupBySummaryDisplayStyle <> GroupBySummaryDisplayStyle.[Default]
        End Function

        Public Sub ResetGroupBySummaryDisplayStyle()
            Me.GroupBySummaryDisplayStyle = GroupBySummaryDisplayStyle.[Default]
        End Sub

        Private _headerClickAction As HeaderClickAction = HeaderClickAction.[Default]

        Public Property HeaderClickAction() As HeaderClickAction
            Get
                Return Me._headerClickAction
            End Get
            Set(ByVal value As HeaderClickAction)
                If Not Object.Equals(value, Me._headerClickAction) Then
                    Me._headerClickAction = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeHeaderClickAction() As Boolean
            Return Me._headerClickAction <> HeaderClickAction.[Default]
        End Function

        Public Sub ResetHeaderClickAction()
            Me.HeaderClickAction = HeaderClickAction.[Default]
        End Sub

        Private _headerStyle As HeaderStyle = HeaderStyle.[Default]

        Public Property HeaderStyle() As HeaderStyle
            Get
                Return Me._headerStyle
            End Get
            Set(ByVal value As HeaderStyle)
                If Not Object.Equals(value, Me._headerStyle) Then
                    Me._headerStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeHeaderStyle() As Boolean
            Return Me._headerStyle <> HeaderStyle.[Default]
        End Function

        Public Sub ResetHeaderStyle()
            Me.HeaderStyle = HeaderStyle.[Default]
        End Sub

        Private _maxSelectedCells As Integer = -1

        Public Property MaxSelectedCells() As Integer
            Get
                Return Me._maxSelectedCells
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._maxSelectedCells) Then
                    Me._maxSelectedCells = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeMaxSelectedCells() As Boolean
            Return Me._maxSelectedCells <> -1
        End Function

        Public Sub ResetMaxSelectedCells()
            Me.MaxSelectedCells = -1
        End Sub

        Private _maxSelectedRows As Integer = -1

        Public Property MaxSelectedRows() As Integer
            Get
                Return Me._maxSelectedRows
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._maxSelectedRows) Then
                    Me._maxSelectedRows = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeMaxSelectedRows() As Boolean
            Return Me._maxSelectedRows <> -1
        End Function

        Public Sub ResetMaxSelectedRows()
            Me.MaxSelectedRows = -1
        End Sub

        Private _mergedCellContentArea As Infragistics.Win.UltraWinGrid.MergedCellContentArea = Infragistics.Win.UltraWinGrid.MergedCellContentArea.[Default]

        Public Property MergedCellContentArea() As Infragistics.Win.UltraWinGrid.MergedCellContentArea
            Get
                Return Me._mergedCellContentArea
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.MergedCellContentArea)
                If Not Object.Equals(value, Me._mergedCellContentArea) Then
                    Me._mergedCellContentArea = value
                    Me.NotifyPropChange(PropertyIds.MergedCellContentArea)
                End If
            End Set
        End Property

        Public Function ShouldSerializeMergedCellContentArea() As Boolean
            Return Me._mergedCellContentArea <> Infragistics.Win.UltraWinGrid.MergedCellContentArea.[Default]
        End Function

        Public Sub ResetMergedCellContentArea()
            Me.MergedCellContentArea = Infragistics.Win.UltraWinGrid.MergedCellContentArea.[Default]
        End Sub

        Private _mergedCellStyle As Infragistics.Win.UltraWinGrid.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.[Default]

        Public Property MergedCellStyle() As Infragistics.Win.UltraWinGrid.MergedCellStyle
            Get
                Return Me._mergedCellStyle
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.MergedCellStyle)
                If Not Object.Equals(value, Me._mergedCellStyle) Then
                    Me._mergedCellStyle = value
                    Me.NotifyPropChange(PropertyIds.MergedCellStyle)
                End If
            End Set
        End Property

        Public Function ShouldSerializeMergedCellStyle() As Boolean
            Return Me._mergedCellStyle <> Infragistics.Win.UltraWinGrid.MergedCellStyle.[Default]
        End Function

        Public Sub ResetMergedCellStyle()
            Me.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.[Default]
        End Sub

        Private _nullText As String = Nothing

        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._nullText) Then
                    Me._nullText = value
                    Me.NotifyPropChange(PropertyIds.NullText)
                End If
            End Set
        End Property

        Public Function ShouldSerializeNullText() As Boolean
            Return Me._nullText IsNot Nothing
        End Function

        Public Sub ResetNullText()
            Me.NullText = Nothing
        End Sub

        Private _rowFilterAction As RowFilterAction = RowFilterAction.[Default]

        Public Property RowFilterAction() As RowFilterAction
            Get
                Return Me._rowFilterAction
            End Get
            Set(ByVal value As RowFilterAction)
                If Not Object.Equals(value, Me._rowFilterAction) Then
                    Me._rowFilterAction = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowFilterAction() As Boolean
            Return Me._rowFilterAction <> RowFilterAction.[Default]
        End Function

        Public Sub ResetRowFilterAction()
            Me.RowFilterAction = RowFilterAction.[Default]
        End Sub

        Private _rowFilterMode As RowFilterMode = RowFilterMode.[Default]

        Public Property RowFilterMode() As RowFilterMode
            Get
                Return Me._rowFilterMode
            End Get
            Set(ByVal value As RowFilterMode)
                If Not Object.Equals(value, Me._rowFilterMode) Then
                    Me._rowFilterMode = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowFilterMode() As Boolean
            Return Me._rowFilterMode <> RowFilterMode.[Default]
        End Function

        Public Sub ResetRowFilterMode()
            Me.RowFilterMode = RowFilterMode.[Default]
        End Sub

        Private _rowSelectorHeaderStyle As RowSelectorHeaderStyle = RowSelectorHeaderStyle.[Default]

        Public Property RowSelectorHeaderStyle() As RowSelectorHeaderStyle
            Get
                Return Me._rowSelectorHeaderStyle
            End Get
            Set(ByVal value As RowSelectorHeaderStyle)
                If Not Object.Equals(value, Me._rowSelectorHeaderStyle) Then
                    Me._rowSelectorHeaderStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSelectorHeaderStyle() As Boolean
            Return Me._rowSelectorHeaderStyle <> RowSelectorHeaderStyle.[Default]
        End Function

        Public Sub ResetRowSelectorHeaderStyle()
            Me.RowSelectorHeaderStyle = RowSelectorHeaderStyle.[Default]
        End Sub

        Private _rowSelectorNumberStyle As RowSelectorNumberStyle = RowSelectorNumberStyle.[Default]

        Public Property RowSelectorNumberStyle() As RowSelectorNumberStyle
            Get
                Return Me._rowSelectorNumberStyle
            End Get
            Set(ByVal value As RowSelectorNumberStyle)
                If Not Object.Equals(value, Me._rowSelectorNumberStyle) Then
                    Me._rowSelectorNumberStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSelectorNumberStyle() As Boolean
            Return Me._rowSelectorNumberStyle <> RowSelectorNumberStyle.[Default]
        End Function

        Public Sub ResetRowSelectorNumberStyle()
            Me.RowSelectorNumberStyle = RowSelectorNumberStyle.[Default]
        End Sub

        Private _rowSelectorStyle As HeaderStyle = HeaderStyle.[Default]

        Public Property RowSelectorStyle() As HeaderStyle
            Get
                Return Me._rowSelectorStyle
            End Get
            Set(ByVal value As HeaderStyle)
                If Not Object.Equals(value, Me._rowSelectorStyle) Then
                    Me._rowSelectorStyle = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSelectorStyle() As Boolean
            Return Me._rowSelectorStyle <> HeaderStyle.[Default]
        End Function

        Public Sub ResetRowSelectorStyle()
            Me.RowSelectorStyle = HeaderStyle.[Default]
        End Sub

        Private _rowSelectorWidth As Integer = -1

        Public Property RowSelectorWidth() As Integer
            Get
                Return Me._rowSelectorWidth
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._rowSelectorWidth) Then
                    Me._rowSelectorWidth = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSelectorWidth() As Boolean
            Return Me._rowSelectorWidth <> -1
        End Function

        Public Sub ResetRowSelectorWidth()
            Me.RowSelectorWidth = -1
        End Sub

        Private _rowSelectors As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property RowSelectors() As DefaultableBoolean
            Get
                Return Me._rowSelectors
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._rowSelectors) Then
                    Me._rowSelectors = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSelectors() As Boolean
            Return Me._rowSelectors <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetRowSelectors()
            Me.RowSelectors = DefaultableBoolean.[Default]
        End Sub

        Private _rowSizing As RowSizing = RowSizing.[Default]

        Public Property RowSizing() As RowSizing
            Get
                Return Me._rowSizing
            End Get
            Set(ByVal value As RowSizing)
                If Not Object.Equals(value, Me._rowSizing) Then
                    Me._rowSizing = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSizing() As Boolean
            Return Me._rowSizing <> RowSizing.[Default]
        End Function

        Public Sub ResetRowSizing()
            Me.RowSizing = RowSizing.[Default]
        End Sub

        Private _rowSizingArea As RowSizingArea = RowSizingArea.[Default]

        Public Property RowSizingArea() As RowSizingArea
            Get
                Return Me._rowSizingArea
            End Get
            Set(ByVal value As RowSizingArea)
                If Not Object.Equals(value, Me._rowSizingArea) Then
                    Me._rowSizingArea = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSizingArea() As Boolean
            Return Me._rowSizingArea <> RowSizingArea.[Default]
        End Function

        Public Sub ResetRowSizingArea()
            Me.RowSizingArea = RowSizingArea.[Default]
        End Sub

        Private _rowSizingAutoMaxLines As Integer = -1

        Public Property RowSizingAutoMaxLines() As Integer
            Get
                Return Me._rowSizingAutoMaxLines
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._rowSizingAutoMaxLines) Then
                    Me._rowSizingAutoMaxLines = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSizingAutoMaxLines() As Boolean
            Return Me._rowSizingAutoMaxLines <> -1
        End Function

        Public Sub ResetRowSizingAutoMaxLines()
            Me.RowSizingAutoMaxLines = -1
        End Sub

        Private _rowSpacingAfter As Integer = -1

        Public Property RowSpacingAfter() As Integer
            Get
                Return Me._rowSpacingAfter
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._rowSpacingAfter) Then
                    Me._rowSpacingAfter = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSpacingAfter() As Boolean
            Return Me._rowSpacingAfter <> -1
        End Function

        Public Sub ResetRowSpacingAfter()
            Me.RowSpacingAfter = -1
        End Sub

        Private _rowSpacingBefore As Integer = -1

        Public Property RowSpacingBefore() As Integer
            Get
                Return Me._rowSpacingBefore
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._rowSpacingBefore) Then
                    Me._rowSpacingBefore = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeRowSpacingBefore() As Boolean
            Return Me._rowSpacingBefore <> -1
        End Function

        Public Sub ResetRowSpacingBefore()
            Me.RowSpacingBefore = -1
        End Sub

        Private _selectTypeCell As SelectType = SelectType.[Default]

        Public Property SelectTypeCell() As SelectType
            Get
                Return Me._selectTypeCell
            End Get
            Set(ByVal value As SelectType)
                If Not Object.Equals(value, Me._selectTypeCell) Then
                    Me._selectTypeCell = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSelectTypeCell() As Boolean
            Return Me._selectTypeCell <> SelectType.[Default]
        End Function

        Public Sub ResetSelectTypeCell()
            Me.SelectTypeCell = SelectType.[Default]
        End Sub

        Private _selectTypeCol As SelectType = SelectType.[Default]

        Public Property SelectTypeCol() As SelectType
            Get
                Return Me._selectTypeCol
            End Get
            Set(ByVal value As SelectType)
                If Not Object.Equals(value, Me._selectTypeCol) Then
                    Me._selectTypeCol = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSelectTypeCol() As Boolean
            Return Me._selectTypeCol <> SelectType.[Default]
        End Function

        Public Sub ResetSelectTypeCol()
            Me.SelectTypeCol = SelectType.[Default]
        End Sub

        Private _selectTypeGroupByRow As SelectType = SelectType.[Default]

        Public Property SelectTypeGroupByRow() As SelectType
            Get
                Return Me._selectTypeGroupByRow
            End Get
            Set(ByVal value As SelectType)
                If Not Object.Equals(value, Me._selectTypeGroupByRow) Then
                    Me._selectTypeGroupByRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSelectTypeGroupByRow() As Boolean
            Return Me._selectTypeGroupByRow <> SelectType.[Default]
        End Function

        Public Sub ResetSelectTypeGroupByRow()
            Me.SelectTypeGroupByRow = SelectType.[Default]
        End Sub

        Private _selectTypeRow As SelectType = SelectType.[Default]

        Public Property SelectTypeRow() As SelectType
            Get
                Return Me._selectTypeRow
            End Get
            Set(ByVal value As SelectType)
                If Not Object.Equals(value, Me._selectTypeRow) Then
                    Me._selectTypeRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSelectTypeRow() As Boolean
            Return Me._selectTypeRow <> SelectType.[Default]
        End Function

        Public Sub ResetSelectTypeRow()
            Me.SelectTypeRow = SelectType.[Default]
        End Sub

        Private _sequenceFilterRow As Integer = -1

        Public Property SequenceFilterRow() As Integer
            Get
                Return Me._sequenceFilterRow
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._sequenceFilterRow) Then
                    Me._sequenceFilterRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSequenceFilterRow() As Boolean
            Return Me._sequenceFilterRow <> -1
        End Function

        Public Sub ResetSequenceFilterRow()
            Me.SequenceFilterRow = -1
        End Sub

        Private _sequenceFixedAddRow As Integer = -1

        Public Property SequenceFixedAddRow() As Integer
            Get
                Return Me._sequenceFixedAddRow
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._sequenceFixedAddRow) Then
                    Me._sequenceFixedAddRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSequenceFixedAddRow() As Boolean
            Return Me._sequenceFixedAddRow <> -1
        End Function

        Public Sub ResetSequenceFixedAddRow()
            Me.SequenceFixedAddRow = -1
        End Sub

        Private _sequenceSummaryRow As Integer = -1

        Public Property SequenceSummaryRow() As Integer
            Get
                Return Me._sequenceSummaryRow
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._sequenceSummaryRow) Then
                    Me._sequenceSummaryRow = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSequenceSummaryRow() As Boolean
            Return Me._sequenceSummaryRow <> -1
        End Function

        Public Sub ResetSequenceSummaryRow()
            Me.SequenceSummaryRow = -1
        End Sub

        Private _showCalculatingText As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property ShowCalculatingText() As DefaultableBoolean
            Get
                Return Me._showCalculatingText
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._showCalculatingText) Then
                    Me._showCalculatingText = value
                    Me.NotifyPropChange(PropertyIds.ShowCalculatingText)
                End If
            End Set
        End Property

        Public Function ShouldSerializeShowCalculatingText() As Boolean
            Return Me._showCalculatingText <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetShowCalculatingText()
            Me.ShowCalculatingText = DefaultableBoolean.[Default]
        End Sub

        Private _showInkButton As ShowInkButton = CType(0, ShowInkButton)

        Public Property ShowInkButton() As ShowInkButton
            Get
                Return Me._showInkButton
            End Get
            Set(ByVal value As ShowInkButton)
                If Not Object.Equals(value, Me._showInkButton) Then
                    Me._showInkButton = value
                    Me.NotifyPropChange(PropertyIds.ShowInkButton)
                End If
            End Set
        End Property

        Public Function ShouldSerializeShowInkButton() As Boolean
            Return Me._showInkButton <> CType(0, ShowInkButton)
        End Function

        Public Sub ResetShowInkButton()
            Me.ShowInkButton = CType(0, ShowInkButton)
        End Sub

        Private _sortComparisonType As SortComparisonType = SortComparisonType.[Default]

        Public Property SortComparisonType() As SortComparisonType
            Get
                Return Me._sortComparisonType
            End Get
            Set(ByVal value As SortComparisonType)
                If Not Object.Equals(value, Me._sortComparisonType) Then
                    Me._sortComparisonType = value
                    Me.NotifyPropChange(PropertyIds.SortComparisonType)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSortComparisonType() As Boolean
            Return Me._sortComparisonType <> SortComparisonType.[Default]
        End Function

        Public Sub ResetSortComparisonType()
            Me.SortComparisonType = SortComparisonType.[Default]
        End Sub

        Private _specialRowSeparator As SpecialRowSeparator = SpecialRowSeparator.[Default]

        Public Property SpecialRowSeparator() As SpecialRowSeparator
            Get
                Return Me._specialRowSeparator
            End Get
            Set(ByVal value As SpecialRowSeparator)
                If Not Object.Equals(value, Me._specialRowSeparator) Then
                    Me._specialRowSeparator = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSpecialRowSeparator() As Boolean
            Return Me._specialRowSeparator <> SpecialRowSeparator.[Default]
        End Function

        Public Sub ResetSpecialRowSeparator()
            Me.SpecialRowSeparator = SpecialRowSeparator.[Default]
        End Sub

        Private _specialRowSeparatorHeight As Integer = -1

        Public Property SpecialRowSeparatorHeight() As Integer
            Get
                Return Me._specialRowSeparatorHeight
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._specialRowSeparatorHeight) Then
                    Me._specialRowSeparatorHeight = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSpecialRowSeparatorHeight() As Boolean
            Return Me._specialRowSeparatorHeight <> -1
        End Function

        Public Sub ResetSpecialRowSeparatorHeight()
            Me.SpecialRowSeparatorHeight = -1
        End Sub

        Private _supportDataErrorInfo As SupportDataErrorInfo = CType(0, SupportDataErrorInfo)

        Public Property SupportDataErrorInfo() As SupportDataErrorInfo
            Get
                Return Me._supportDataErrorInfo
            End Get
            Set(ByVal value As SupportDataErrorInfo)
                If Not Object.Equals(value, Me._supportDataErrorInfo) Then
                    Me._supportDataErrorInfo = value
                    Me.NotifyPropChange(PropertyIds.SupportDataErrorInfo)
                End If
            End Set
        End Property

        Public Function ShouldSerializeSupportDataErrorInfo() As Boolean
            Return Me._supportDataErrorInfo <> CType(0, SupportDataErrorInfo)
        End Function

        Public Sub ResetSupportDataErrorInfo()
            Me.SupportDataErrorInfo = CType(0, SupportDataErrorInfo)
        End Sub

        Private _templateAddRowPrompt As String = Nothing

        Public Property TemplateAddRowPrompt() As String
            Get
                Return Me._templateAddRowPrompt
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._templateAddRowPrompt) Then
                    Me._templateAddRowPrompt = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTemplateAddRowPrompt() As Boolean
            Return Me._templateAddRowPrompt IsNot Nothing
        End Function

        Public Sub ResetTemplateAddRowPrompt()
            Me.TemplateAddRowPrompt = Nothing
        End Sub

        Private _templateAddRowSpacingAfter As Integer = -1

        Public Property TemplateAddRowSpacingAfter() As Integer
            Get
                Return Me._templateAddRowSpacingAfter
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._templateAddRowSpacingAfter) Then
                    Me._templateAddRowSpacingAfter = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTemplateAddRowSpacingAfter() As Boolean
            Return Me._templateAddRowSpacingAfter <> -1
        End Function

        Public Sub ResetTemplateAddRowSpacingAfter()
            Me.TemplateAddRowSpacingAfter = -1
        End Sub

        Private _templateAddRowSpacingBefore As Integer = -1

        Public Property TemplateAddRowSpacingBefore() As Integer
            Get
                Return Me._templateAddRowSpacingBefore
            End Get
            Set(ByVal value As Integer)
                If Not Object.Equals(value, Me._templateAddRowSpacingBefore) Then
                    Me._templateAddRowSpacingBefore = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTemplateAddRowSpacingBefore() As Boolean
            Return Me._templateAddRowSpacingBefore <> -1
        End Function

        Public Sub ResetTemplateAddRowSpacingBefore()
            Me.TemplateAddRowSpacingBefore = -1
        End Sub

        Private _tipStyleCell As TipStyle = TipStyle.[Default]

        Public Property TipStyleCell() As TipStyle
            Get
                Return Me._tipStyleCell
            End Get
            Set(ByVal value As TipStyle)
                If Not Object.Equals(value, Me._tipStyleCell) Then
                    Me._tipStyleCell = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTipStyleCell() As Boolean
            Return Me._tipStyleCell <> TipStyle.[Default]
        End Function

        Public Sub ResetTipStyleCell()
            Me.TipStyleCell = TipStyle.[Default]
        End Sub

        Private _tipStyleRowConnector As TipStyle = TipStyle.[Default]

        Public Property TipStyleRowConnector() As TipStyle
            Get
                Return Me._tipStyleRowConnector
            End Get
            Set(ByVal value As TipStyle)
                If Not Object.Equals(value, Me._tipStyleRowConnector) Then
                    Me._tipStyleRowConnector = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTipStyleRowConnector() As Boolean
            Return Me._tipStyleRowConnector <> TipStyle.[Default]
        End Function

        Public Sub ResetTipStyleRowConnector()
            Me.TipStyleRowConnector = TipStyle.[Default]
        End Sub

        Private _tipStyleScroll As TipStyle = TipStyle.[Default]

        Public Property TipStyleScroll() As TipStyle
            Get
                Return Me._tipStyleScroll
            End Get
            Set(ByVal value As TipStyle)
                If Not Object.Equals(value, Me._tipStyleScroll) Then
                    Me._tipStyleScroll = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTipStyleScroll() As Boolean
            Return Me._tipStyleScroll <> TipStyle.[Default]
        End Function

        Public Sub ResetTipStyleScroll()
            Me.TipStyleScroll = TipStyle.[Default]
        End Sub

        Private _wrapHeaderText As DefaultableBoolean = DefaultableBoolean.[Default]

        Public Property WrapHeaderText() As DefaultableBoolean
            Get
                Return Me._wrapHeaderText
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._wrapHeaderText) Then
                    Me._wrapHeaderText = value
                    Me.NotifyPropChange(PropertyIds.Override)
                End If
            End Set
        End Property

        Public Function ShouldSerializeWrapHeaderText() As Boolean
            Return Me._wrapHeaderText <> DefaultableBoolean.[Default]
        End Function

        Public Sub ResetWrapHeaderText()
            Me.WrapHeaderText = DefaultableBoolean.[Default]
        End Sub

#End Region

        ''' <summary>True when any setting or appearance is set.</summary>
        Public Function ShouldSerialize() As Boolean
            If Me.ShouldSerializeAllowAddNew() Then Return True
            If Me.ShouldSerializeAllowColMoving() Then Return True
            If Me.ShouldSerializeAllowColSizing() Then Return True
            If Me.ShouldSerializeAllowColSwapping() Then Return True
            If Me.ShouldSerializeAllowDelete() Then Return True
            If Me.ShouldSerializeAllowGroupBy() Then Return True
            If Me.ShouldSerializeAllowGroupMoving() Then Return True
            If Me.ShouldSerializeAllowGroupSwapping() Then Return True
            If Me.ShouldSerializeAllowRowFiltering() Then Return True
            If Me.ShouldSerializeAllowRowLayoutCellSpanSizing() Then Return True
            If Me.ShouldSerializeAllowRowLayoutColMoving() Then Return True
            If Me.ShouldSerializeAllowRowLayoutLabelSpanSizing() Then Return True
            If Me.ShouldSerializeAllowRowSummaries() Then Return True
            If Me.ShouldSerializeAllowUpdate() Then Return True
            If Me.ShouldSerializeBorderStyleCardArea() Then Return True
            If Me.ShouldSerializeBorderStyleCell() Then Return True
            If Me.ShouldSerializeBorderStyleFilterCell() Then Return True
            If Me.ShouldSerializeBorderStyleFilterOperator() Then Return True
            If Me.ShouldSerializeBorderStyleFilterRow() Then Return True
            If Me.ShouldSerializeBorderStyleHeader() Then Return True
            If Me.ShouldSerializeBorderStyleRow() Then Return True
            If Me.ShouldSerializeBorderStyleRowSelector() Then Return True
            If Me.ShouldSerializeBorderStyleSpecialRowSeparator() Then Return True
            If Me.ShouldSerializeBorderStyleSummaryFooter() Then Return True
            If Me.ShouldSerializeBorderStyleSummaryFooterCaption() Then Return True
            If Me.ShouldSerializeBorderStyleSummaryValue() Then Return True
            If Me.ShouldSerializeBorderStyleTemplateAddRow() Then Return True
            If Me.ShouldSerializeButtonStyle() Then Return True
            If Me.ShouldSerializeCardSpacing() Then Return True
            If Me.ShouldSerializeCellClickAction() Then Return True
            If Me.ShouldSerializeCellDisplayStyle() Then Return True
            If Me.ShouldSerializeCellMultiLine() Then Return True
            If Me.ShouldSerializeCellPadding() Then Return True
            If Me.ShouldSerializeCellSpacing() Then Return True
            If Me.ShouldSerializeColumnAutoSizeMode() Then Return True
            If Me.ShouldSerializeColumnSizingArea() Then Return True
            If Me.ShouldSerializeDefaultColWidth() Then Return True
            If Me.ShouldSerializeDefaultRowHeight() Then Return True
            If Me.ShouldSerializeExpansionIndicator() Then Return True
            If Me.ShouldSerializeFilterClearButtonLocation() Then Return True
            If Me.ShouldSerializeFilterComparisonType() Then Return True
            If Me.ShouldSerializeFilterEvaluationTrigger() Then Return True
            If Me.ShouldSerializeFilterOperandStyle() Then Return True
            If Me.ShouldSerializeFilterOperatorDefaultValue() Then Return True
            If Me.ShouldSerializeFilterOperatorDropDownItems() Then Return True
            If Me.ShouldSerializeFilterOperatorLocation() Then Return True
            If Me.ShouldSerializeFilterRowPrompt() Then Return True
            If Me.ShouldSerializeFilterRowSpacingAfter() Then Return True
            If Me.ShouldSerializeFilterRowSpacingBefore() Then Return True
            If Me.ShouldSerializeFilterUIType() Then Return True
            If Me.ShouldSerializeFixedCellSeparatorColor() Then Return True
            If Me.ShouldSerializeFixedRowIndicator() Then Return True
            If Me.ShouldSerializeFixedRowSortOrder() Then Return True
            If Me.ShouldSerializeFixedRowStyle() Then Return True
            If Me.ShouldSerializeFixedRowsLimit() Then Return True
            If Me.ShouldSerializeFormulaRowIndexSource() Then Return True
            If Me.ShouldSerializeGroupByColumnsHidden() Then Return True
            If Me.ShouldSerializeGroupByRowDescriptionMask() Then Return True
            If Me.ShouldSerializeGroupByRowExpansionStyle() Then Return True
            If Me.ShouldSerializeGroupByRowInitialExpansionState() Then Return True
            If Me.ShouldSerializeGroupByRowPadding() Then Return True
            If Me.ShouldSerializeGroupByRowSpacingAfter() Then Return True
            If Me.ShouldSerializeGroupByRowSpacingBefore() Then Return True
            If Me.ShouldSerializeGroupBySummaryDisplayStyle() Then Return True
            If Me.ShouldSerializeHeaderClickAction() Then Return True
            If Me.ShouldSerializeHeaderStyle() Then Return True
            If Me.ShouldSerializeMaxSelectedCells() Then Return True
            If Me.ShouldSerializeMaxSelectedRows() Then Return True
            If Me.ShouldSerializeMergedCellContentArea() Then Return True
            If Me.ShouldSerializeMergedCellStyle() Then Return True
            If Me.ShouldSerializeNullText() Then Return True
            If Me.ShouldSerializeRowFilterAction() Then Return True
            If Me.ShouldSerializeRowFilterMode() Then Return True
            If Me.ShouldSerializeRowSelectorHeaderStyle() Then Return True
            If Me.ShouldSerializeRowSelectorNumberStyle() Then Return True
            If Me.ShouldSerializeRowSelectorStyle() Then Return True
            If Me.ShouldSerializeRowSelectorWidth() Then Return True
            If Me.ShouldSerializeRowSelectors() Then Return True
            If Me.ShouldSerializeRowSizing() Then Return True
            If Me.ShouldSerializeRowSizingArea() Then Return True
            If Me.ShouldSerializeRowSizingAutoMaxLines() Then Return True
            If Me.ShouldSerializeRowSpacingAfter() Then Return True
            If Me.ShouldSerializeRowSpacingBefore() Then Return True
            If Me.ShouldSerializeSelectTypeCell() Then Return True
            If Me.ShouldSerializeSelectTypeCol() Then Return True
            If Me.ShouldSerializeSelectTypeGroupByRow() Then Return True
            If Me.ShouldSerializeSelectTypeRow() Then Return True
            If Me.ShouldSerializeSequenceFilterRow() Then Return True
            If Me.ShouldSerializeSequenceFixedAddRow() Then Return True
            If Me.ShouldSerializeSequenceSummaryRow() Then Return True
            If Me.ShouldSerializeShowCalculatingText() Then Return True
            If Me.ShouldSerializeShowInkButton() Then Return True
            If Me.ShouldSerializeSortComparisonType() Then Return True
            If Me.ShouldSerializeSpecialRowSeparator() Then Return True
            If Me.ShouldSerializeSpecialRowSeparatorHeight() Then Return True
            If Me.ShouldSerializeSupportDataErrorInfo() Then Return True
            If Me.ShouldSerializeTemplateAddRowPrompt() Then Return True
            If Me.ShouldSerializeTemplateAddRowSpacingAfter() Then Return True
            If Me.ShouldSerializeTemplateAddRowSpacingBefore() Then Return True
            If Me.ShouldSerializeTipStyleCell() Then Return True
            If Me.ShouldSerializeTipStyleRowConnector() Then Return True
            If Me.ShouldSerializeTipStyleScroll() Then Return True
            If Me.ShouldSerializeWrapHeaderText() Then Return True
            For i As Integer = 0 To Me._appearanceHolders.Length - 1
                If Me.HasAppearance(CType(i, OverrideAppearanceIndex)) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Unsets every setting and appearance.</summary>
        Public Sub Reset()
            Me.ResetAllowAddNew()
            Me.ResetAllowColMoving()
            Me.ResetAllowColSizing()
            Me.ResetAllowColSwapping()
            Me.ResetAllowDelete()
            Me.ResetAllowGroupBy()
            Me.ResetAllowGroupMoving()
            Me.ResetAllowGroupSwapping()
            Me.ResetAllowRowFiltering()
            Me.ResetAllowRowLayoutCellSpanSizing()
            Me.ResetAllowRowLayoutColMoving()
            Me.ResetAllowRowLayoutLabelSpanSizing()
            Me.ResetAllowRowSummaries()
            Me.ResetAllowUpdate()
            Me.ResetBorderStyleCardArea()
            Me.ResetBorderStyleCell()
            Me.ResetBorderStyleFilterCell()
            Me.ResetBorderStyleFilterOperator()
            Me.ResetBorderStyleFilterRow()
            Me.ResetBorderStyleHeader()
            Me.ResetBorderStyleRow()
            Me.ResetBorderStyleRowSelector()
            Me.ResetBorderStyleSpecialRowSeparator()
            Me.ResetBorderStyleSummaryFooter()
            Me.ResetBorderStyleSummaryFooterCaption()
            Me.ResetBorderStyleSummaryValue()
            Me.ResetBorderStyleTemplateAddRow()
            Me.ResetButtonStyle()
            Me.ResetCardSpacing()
            Me.ResetCellClickAction()
            Me.ResetCellDisplayStyle()
            Me.ResetCellMultiLine()
            Me.ResetCellPadding()
            Me.ResetCellSpacing()
            Me.ResetColumnAutoSizeMode()
            Me.ResetColumnSizingArea()
            Me.ResetDefaultColWidth()
            Me.ResetDefaultRowHeight()
            Me.ResetExpansionIndicator()
            Me.ResetFilterClearButtonLocation()
            Me.ResetFilterComparisonType()
            Me.ResetFilterEvaluationTrigger()
            Me.ResetFilterOperandStyle()
            Me.ResetFilterOperatorDefaultValue()
            Me.ResetFilterOperatorDropDownItems()
            Me.ResetFilterOperatorLocation()
            Me.ResetFilterRowPrompt()
            Me.ResetFilterRowSpacingAfter()
            Me.ResetFilterRowSpacingBefore()
            Me.ResetFilterUIType()
            Me.ResetFixedCellSeparatorColor()
            Me.ResetFixedRowIndicator()
            Me.ResetFixedRowSortOrder()
            Me.ResetFixedRowStyle()
            Me.ResetFixedRowsLimit()
            Me.ResetFormulaRowIndexSource()
            Me.ResetGroupByColumnsHidden()
            Me.ResetGroupByRowDescriptionMask()
            Me.ResetGroupByRowExpansionStyle()
            Me.ResetGroupByRowInitialExpansionState()
            Me.ResetGroupByRowPadding()
            Me.ResetGroupByRowSpacingAfter()
            Me.ResetGroupByRowSpacingBefore()
            Me.ResetGroupBySummaryDisplayStyle()
            Me.ResetHeaderClickAction()
            Me.ResetHeaderStyle()
            Me.ResetMaxSelectedCells()
            Me.ResetMaxSelectedRows()
            Me.ResetMergedCellContentArea()
            Me.ResetMergedCellStyle()
            Me.ResetNullText()
            Me.ResetRowFilterAction()
            Me.ResetRowFilterMode()
            Me.ResetRowSelectorHeaderStyle()
            Me.ResetRowSelectorNumberStyle()
            Me.ResetRowSelectorStyle()
            Me.ResetRowSelectorWidth()
            Me.ResetRowSelectors()
            Me.ResetRowSizing()
            Me.ResetRowSizingArea()
            Me.ResetRowSizingAutoMaxLines()
            Me.ResetRowSpacingAfter()
            Me.ResetRowSpacingBefore()
            Me.ResetSelectTypeCell()
            Me.ResetSelectTypeCol()
            Me.ResetSelectTypeGroupByRow()
            Me.ResetSelectTypeRow()
            Me.ResetSequenceFilterRow()
            Me.ResetSequenceFixedAddRow()
            Me.ResetSequenceSummaryRow()
            Me.ResetShowCalculatingText()
            Me.ResetShowInkButton()
            Me.ResetSortComparisonType()
            Me.ResetSpecialRowSeparator()
            Me.ResetSpecialRowSeparatorHeight()
            Me.ResetSupportDataErrorInfo()
            Me.ResetTemplateAddRowPrompt()
            Me.ResetTemplateAddRowSpacingAfter()
            Me.ResetTemplateAddRowSpacingBefore()
            Me.ResetTipStyleCell()
            Me.ResetTipStyleRowConnector()
            Me.ResetTipStyleScroll()
            Me.ResetWrapHeaderText()
            For i As Integer = 0 To Me._appearanceHolders.Length - 1
                Me.ResetAppearance(CType(i, OverrideAppearanceIndex))
            Next
        End Sub

        ''' <summary>Takes the settings and appearances of source.</summary>
        Friend Sub InitializeFrom(ByVal source As UltraGridOverride, ByVal categories As PropertyCategories)
            Me.InitializeFrom(source)
        End Sub

        Friend Sub InitializeFrom(ByVal source As UltraGridOverride)
            Me._allowAddNew = source._allowAddNew
            Me._allowColMoving = source._allowColMoving
            Me._allowColSizing = source._allowColSizing
            Me._allowColSwapping = source._allowColSwapping
            Me._allowDelete = source._allowDelete
            Me._allowGroupBy = source._allowGroupBy
            Me._allowGroupMoving = source._allowGroupMoving
            Me._allowGroupSwapping = source._allowGroupSwapping
            Me._allowRowFiltering = source._allowRowFiltering
            Me._allowRowLayoutCellSpanSizing = source._allowRowLayoutCellSpanSizing
            Me._allowRowLayoutColMoving = source._allowRowLayoutColMoving
            Me._allowRowLayoutLabelSpanSizing = source._allowRowLayoutLabelSpanSizing
            Me._allowRowSummaries = source._allowRowSummaries
            Me._allowUpdate = source._allowUpdate
            Me._borderStyleCardArea = source._borderStyleCardArea
            Me._borderStyleCell = source._borderStyleCell
            Me._borderStyleFilterCell = source._borderStyleFilterCell
            Me._borderStyleFilterOperator = source._borderStyleFilterOperator
            Me._borderStyleFilterRow = source._borderStyleFilterRow
            Me._borderStyleHeader = source._borderStyleHeader
            Me._borderStyleRow = source._borderStyleRow
            Me._borderStyleRowSelector = source._borderStyleRowSelector
            Me._borderStyleSpecialRowSeparator = source._borderStyleSpecialRowSeparator
            Me._borderStyleSummaryFooter = source._borderStyleSummaryFooter
            Me._borderStyleSummaryFooterCaption = source._borderStyleSummaryFooterCaption
            Me._borderStyleSummaryValue = source._borderStyleSummaryValue
            Me._borderStyleTemplateAddRow = source._borderStyleTemplateAddRow
            Me._buttonStyle = source._buttonStyle
            Me._cardSpacing = source._cardSpacing
            Me._cellClickAction = source._cellClickAction
            Me._cellDisplayStyle = source._cellDisplayStyle
            Me._cellMultiLine = source._cellMultiLine
            Me._cellPadding = source._cellPadding
            Me._cellSpacing = source._cellSpacing
            Me._columnAutoSizeMode = source._columnAutoSizeMode
            Me._columnSizingArea = source._columnSizingArea
            Me._defaultColWidth = source._defaultColWidth
            Me._defaultRowHeight = source._defaultRowHeight
            Me._expansionIndicator = source._expansionIndicator
            Me._filterClearButtonLocation = source._filterClearButtonLocation
            Me._filterComparisonType = source._filterComparisonType
            Me._filterEvaluationTrigger = source._filterEvaluationTrigger
            Me._filterOperandStyle = source._filterOperandStyle
            Me._filterOperatorDefaultValue = source._filterOperatorDefaultValue
            Me._filterOperatorDropDownItems = source._filterOperatorDropDownItems
            Me._filterOperatorLocation = source._filterOperatorLocation
            Me._filterRowPrompt = source._filterRowPrompt
            Me._filterRowSpacingAfter = source._filterRowSpacingAfter
            Me._filterRowSpacingBefore = source._filterRowSpacingBefore
            Me._filterUIType = source._filterUIType
            Me._fixedCellSeparatorColor = source._fixedCellSeparatorColor
            Me._fixedRowIndicator = source._fixedRowIndicator
            Me._fixedRowSortOrder = source._fixedRowSortOrder
            Me._fixedRowStyle = source._fixedRowStyle
            Me._fixedRowsLimit = source._fixedRowsLimit
            Me._formulaRowIndexSource = source._formulaRowIndexSource
            Me._groupByColumnsHidden = source._groupByColumnsHidden
            Me._groupByRowDescriptionMask = source._groupByRowDescriptionMask
            Me._groupByRowExpansionStyle = source._groupByRowExpansionStyle
            Me._groupByRowInitialExpansionState = source._groupByRowInitialExpansionState
            Me._groupByRowPadding = source._groupByRowPadding
            Me._groupByRowSpacingAfter = source._groupByRowSpacingAfter
            Me._groupByRowSpacingBefore = source._groupByRowSpacingBefore
            Me._groupBySummaryDisplayStyle = source._groupBySummaryDisplayStyle
            Me._headerClickAction = source._headerClickAction
            Me._headerStyle = source._headerStyle
            Me._maxSelectedCells = source._maxSelectedCells
            Me._maxSelectedRows = source._maxSelectedRows
            Me._mergedCellContentArea = source._mergedCellContentArea
            Me._mergedCellStyle = source._mergedCellStyle
            Me._nullText = source._nullText
            Me._rowFilterAction = source._rowFilterAction
            Me._rowFilterMode = source._rowFilterMode
            Me._rowSelectorHeaderStyle = source._rowSelectorHeaderStyle
            Me._rowSelectorNumberStyle = source._rowSelectorNumberStyle
            Me._rowSelectorStyle = source._rowSelectorStyle
            Me._rowSelectorWidth = source._rowSelectorWidth
            Me._rowSelectors = source._rowSelectors
            Me._rowSizing = source._rowSizing
            Me._rowSizingArea = source._rowSizingArea
            Me._rowSizingAutoMaxLines = source._rowSizingAutoMaxLines
            Me._rowSpacingAfter = source._rowSpacingAfter
            Me._rowSpacingBefore = source._rowSpacingBefore
            Me._selectTypeCell = source._selectTypeCell
            Me._selectTypeCol = source._selectTypeCol
            Me._selectTypeGroupByRow = source._selectTypeGroupByRow
            Me._selectTypeRow = source._selectTypeRow
            Me._sequenceFilterRow = source._sequenceFilterRow
            Me._sequenceFixedAddRow = source._sequenceFixedAddRow
            Me._sequenceSummaryRow = source._sequenceSummaryRow
            Me._showCalculatingText = source._showCalculatingText
            Me._showInkButton = source._showInkButton
            Me._sortComparisonType = source._sortComparisonType
            Me._specialRowSeparator = source._specialRowSeparator
            Me._specialRowSeparatorHeight = source._specialRowSeparatorHeight
            Me._supportDataErrorInfo = source._supportDataErrorInfo
            Me._templateAddRowPrompt = source._templateAddRowPrompt
            Me._templateAddRowSpacingAfter = source._templateAddRowSpacingAfter
            Me._templateAddRowSpacingBefore = source._templateAddRowSpacingBefore
            Me._tipStyleCell = source._tipStyleCell
            Me._tipStyleRowConnector = source._tipStyleRowConnector
            Me._tipStyleScroll = source._tipStyleScroll
            Me._wrapHeaderText = source._wrapHeaderText
            For i As Integer = 0 To Me._appearanceHolders.Length - 1
                Me._appearanceHolders(i) = If(source._appearanceHolders(i) Is Nothing, Nothing, source._appearanceHolders(i).Clone())
            Next
            Me.NotifyPropChange(PropertyIds.Override)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Empty
        End Function
    End Class

End Namespace
