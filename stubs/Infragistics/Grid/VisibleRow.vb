' Stand-in for the control vendor's VisibleRow (Infragistics.Win.UltraWinGrid), which is not in the code base: a row as
' a row scroll region shows it, with the band header shown above it (HasHeader), its top in the region, its tier
' (its line in a multi-row view style), the spacing after it, and the visible row of its parent row. Written from
' the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid

    Public Class VisibleRow
        Inherits Infragistics.Shared.SubObjectBase

        Private _rowScrollRegion As RowScrollRegion
        Private _row As UltraGridRow
        Private _parentVisibleRow As VisibleRow
        Private _top As Integer
        Private _origTop As Integer

        Friend Tier As Integer
        Friend HasHeader As Boolean
        Friend PostRowSpacing As Integer
        Friend SpecialFlags As ViewStyleSpecialFlags

        Public Sub New(ByVal rowScrollRegion As RowScrollRegion)
            Me._rowScrollRegion = rowScrollRegion
        End Sub

        ''' <summary>Shows the row under the parent visible row (Nothing for a top level row).</summary>
        Friend Sub Initialize(ByVal row As UltraGridRow, ByVal parentVisibleRow As VisibleRow)
            Me._row = row
            Me._parentVisibleRow = parentVisibleRow
            Me.Tier = 0
            Me.HasHeader = False
            Me.PostRowSpacing = 0
            Me.SpecialFlags = CType(0, ViewStyleSpecialFlags)
            Me._top = 0
            Me._origTop = 0
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return If(Me._row Is Nothing, Nothing, Me._row.Band)
            End Get
        End Property

        Public ReadOnly Property ParentVisibleRow() As VisibleRow
            Get
                Return Me._parentVisibleRow
            End Get
        End Property

        Public ReadOnly Property RowScrollRegion() As RowScrollRegion
            Get
                Return Me._rowScrollRegion
            End Get
        End Property

        Friend Sub InternalSetRowScrollRegion(ByVal rowScrollRegion As RowScrollRegion)
            Me._rowScrollRegion = rowScrollRegion
        End Sub

        Friend ReadOnly Property IsCardArea() As Boolean
            Get
                Return Me._row IsNot Nothing AndAlso Me._row.IsCard
            End Get
        End Property

        Friend ReadOnly Property HasPrevSibling() As Boolean
            Get
                Return Me._row IsNot Nothing AndAlso Me._row.HasPrevSibling(False, IncludeRowTypes.SpecialRows)
            End Get
        End Property

        ''' <summary>The top of the visible row (its header, when it has one) in the region.</summary>
        Friend Function GetTop() As Integer
            Return Me._top
        End Function

        ''' <summary>Puts the visible row at the top; the first top given is kept as OrigTop.</summary>
        Friend Sub SetTop(ByVal top As Integer)
            Me._top = top
            Me._origTop = top
        End Sub

        ''' <summary>The top the visible row was put at before any later move.</summary>
        Friend ReadOnly Property OrigTop() As Integer
            Get
                Return Me._origTop
            End Get
        End Property

        Private ReadOnly Property HeaderHeight() As Integer
            Get
                Return If(Me.HasHeader AndAlso Me.Band IsNot Nothing, Me.Band.GetTotalHeaderHeight(), 0)
            End Get
        End Property

        ''' <summary>The top of the row itself (below its header; with or without the spacing before it).</summary>
        Friend Function GetTopOfRow(ByVal includePreRowSpacing As Boolean) As Integer
            Dim top As Integer = Me._top + Me.HeaderHeight
            If Not includePreRowSpacing AndAlso Me._row IsNot Nothing Then top += Me._row.RowSpacingBeforeResolvedBase
            Return top
        End Function

        Friend Sub SetTopOfRow(ByVal top As Integer, ByVal includesPreRowSpacing As Boolean)
            Dim t As Integer = top - Me.HeaderHeight
            If Not includesPreRowSpacing AndAlso Me._row IsNot Nothing Then t -= Me._row.RowSpacingBeforeResolvedBase
            Me._top = t
        End Sub

        ''' <summary>The height the visible row takes: its header, the row with its spacing, and (when
        ''' includePostRowSpacing) the spacing after it.</summary>
        Friend Function GetTotalHeight(ByVal includePostRowSpacing As Boolean) As Integer
            Dim height As Integer = Me.HeaderHeight
            If Me._row IsNot Nothing Then height += Me._row.RowSpacingBeforeResolvedBase + Me._row.BaseHeight + Me._row.RowSpacingAfterResolvedBase
            If includePostRowSpacing Then height += Me.PostRowSpacing
            Return height
        End Function

        Friend Function GetTotalHeight() As Integer
            Return Me.GetTotalHeight(True)
        End Function

        Friend Sub UnhookFromRowNotifications()
            Me._row = Nothing
            Me._parentVisibleRow = Nothing
        End Sub
    End Class

End Namespace
