' Further members of UltraGridColumn (Infragistics' UltraWinGrid/UltraGridColumn*.vb) that its files and callers use but that
' no file of the code base holds: the column's own AllowGroupBy, AllowRowFiltering and AllowRowSummaries settings (the
' band's when the column's are Default), and the serialization tests and resets of its settings. Written from the
' callers.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn

        Public Property AllowGroupBy() As DefaultableBoolean
            Get
                Return Me._allowGroupBy
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._allowGroupBy Then
                    Me._allowGroupBy = value
                    Me.NotifyPropChange(PropertyIds.GroupByMode)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowGroupBy() As Boolean
            Return Me._allowGroupBy <> DefaultableBoolean.Default
        End Function

        Public Sub ResetAllowGroupBy()
            Me.AllowGroupBy = DefaultableBoolean.Default
        End Sub

        Public Property AllowRowFiltering() As DefaultableBoolean
            Get
                Return Me._allowRowFiltering
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._allowRowFiltering Then
                    Me._allowRowFiltering = value
                    Me.NotifyPropChange(PropertyIds.AllowRowFiltering)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowRowFiltering() As Boolean
            Return Me._allowRowFiltering <> DefaultableBoolean.Default
        End Function

        Public Sub ResetAllowRowFiltering()
            Me.AllowRowFiltering = DefaultableBoolean.Default
        End Sub

        ''' <summary>Whether the column's rows may be filtered: the column's setting, else the band's.</summary>
        Friend ReadOnly Property AllowRowFilteringResolved() As DefaultableBoolean
            Get
                If Me._allowRowFiltering <> DefaultableBoolean.Default Then Return Me._allowRowFiltering
                Return If(Me._band Is Nothing, DefaultableBoolean.False, Me._band.AllowRowFilteringResolved)
            End Get
        End Property

        Public Property AllowRowSummaries() As AllowRowSummaries
            Get
                Return Me._allowRowSummaries
            End Get
            Set(ByVal value As AllowRowSummaries)
                If value <> Me._allowRowSummaries Then
                    Me._allowRowSummaries = value
                    Me.NotifyPropChange(PropertyIds.Summaries)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowRowSummaries() As Boolean
            Return Me._allowRowSummaries <> AllowRowSummaries.Default
        End Function

        Public Sub ResetAllowRowSummaries()
            Me.AllowRowSummaries = AllowRowSummaries.Default
        End Sub

        Protected Function ShouldSerializeVertScrollBar() As Boolean
            Return Me._vertScrollBar
        End Function

        Protected Function ShouldSerializeProportionalResize() As Boolean
            Return Me._proportionalResize
        End Function

        Protected Function ShouldSerializeLockedWidth() As Boolean
            Return Me._lockedWidth
        End Function

        Protected Function ShouldSerializeHidden() As Boolean
            Return Me._hidden
        End Function

        Protected Function ShouldSerializeIsGroupByColumn() As Boolean
            Return Me._isGroupByColumn
        End Function

        Public Sub ResetIsGroupByColumn()
            Me._isGroupByColumn = False
        End Sub

        Friend Sub ResetInternedKey()
            Me.InternalResetInternedKey()
        End Sub

        Friend Sub InternalSetLevel(ByVal level As Integer)
            Me._level = level
        End Sub

        Friend Sub SetGroup(ByVal group As UltraGridGroup)
            Me.Group = group
        End Sub

        ''' <summary>True when the column's data type is a number type.</summary>
        Friend ReadOnly Property IsColumnNumeric() As Boolean
            Get
                Dim t As Type = If(System.Nullable.GetUnderlyingType(Me.DataType), Me.DataType)
                Return t Is GetType(Byte) OrElse t Is GetType(SByte) OrElse t Is GetType(Short) OrElse t Is GetType(UShort) OrElse _
                    t Is GetType(Integer) OrElse t Is GetType(UInteger) OrElse t Is GetType(Long) OrElse t Is GetType(ULong) OrElse _
                    t Is GetType(Single) OrElse t Is GetType(Double) OrElse t Is GetType(Decimal)
            End Get
        End Property

        ''' <summary>The visible position of the column's header (its place among the band's ordered headers).</summary>
        Friend Function InternalGetVisiblePosition() As Integer
            If Me._band Is Nothing Then Return -1
            Dim headers As HeadersCollection = Me._band.OrderedColumnHeaders
            For i As Integer = 0 To headers.Count - 1
                If headers(i).Column Is Me Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The least width the column may be sized to: its own MinWidth setting (0: none).</summary>
        Friend Function GetMinWidth() As Integer
            Return Me._minWidth
        End Function
    End Class

End Namespace
