Namespace Infragistics.Win.UltraWinTree

  ''' <summary>
  ''' Internal class for resolving column settings considering the
  ''' the column set properties as well as the properties of the 
  ''' associated column settings.
  ''' </summary>
  Friend Class ColumnSetSettingsResolved

    ''' <summary>
    ''' Every property except NodeTextColumn reads this field without a Nothing check, so it must
    ''' hold a column set before any of them is used.
    ''' </summary>
    Private m_columnSet As UltraTreeColumnSet = Nothing

    Friend Sub New(ByVal columnSet As UltraTreeColumnSet)
      Me.m_columnSet = columnSet
    End Sub

    ''' <summary>
    ''' Gets the column set this class is resolving the settings for.
    ''' </summary>
    Friend ReadOnly Property ColumnSet() As UltraTreeColumnSet
      Get
        Return Me.m_columnSet
      End Get
    End Property

    ''' <summary>
    ''' Get's the column set's column settings.
    ''' </summary>
    Friend ReadOnly Property ColumnSettings() As UltraTreeColumnSettings
      Get
        Return Me.m_columnSet.ColumnSettings
      End Get
    End Property

    ''' <summary>
    ''' Resolves the LabelStyle
    ''' </summary>
    Friend ReadOnly Property LabelStyle() As NodeLayoutLabelStyle
      Get
        Dim columnSet As NodeLayoutLabelStyle = Me.m_columnSet.LabelStyle
        ' ColumnSettings may be Nothing. It then counts as Default, which passes the choice on to
        ' the fixed fallback.
        Dim colSettings As NodeLayoutLabelStyle = If(Me.ColumnSettings IsNot Nothing, Me.ColumnSettings.LabelStyle, NodeLayoutLabelStyle.Default)

        ' Resolution order: the column set's own value wins, then the column settings' value, then
        ' a fixed fallback. Default at one level always defers to the next.
        If columnSet <> NodeLayoutLabelStyle.Default Then
          Return columnSet
        ElseIf colSettings <> NodeLayoutLabelStyle.Default Then
          Return colSettings
        End If

        Return NodeLayoutLabelStyle.Separate
      End Get
    End Property

    ''' <summary>
    ''' Resolves the LabelPosition - you should always check HeadersInSeparateArea before using this since
    ''' LabelPosition of NodeLayoutLabelPosition.None doens't apply if the HeadersInSeparateArea is true
    ''' </summary>
    Friend ReadOnly Property LabelPosition() As NodeLayoutLabelPosition
      Get
        ' This reads LabelStyle. When both levels leave the style at Default, it resolves to
        ' Separate, and the override below then applies.
        Dim headersInSeparateArea As Boolean = Me.HeadersInSeparateArea

        Dim columnSet As NodeLayoutLabelPosition = Me.m_columnSet.LabelPosition
        Dim colSettings As NodeLayoutLabelPosition = If(Me.ColumnSettings IsNot Nothing, Me.ColumnSettings.LabelPosition, NodeLayoutLabelPosition.Default)
        Dim result As NodeLayoutLabelPosition = NodeLayoutLabelPosition.Default

        If columnSet <> NodeLayoutLabelPosition.Default Then
          result = columnSet
        ElseIf colSettings <> NodeLayoutLabelPosition.Default Then
          result = colSettings
        Else
          result = NodeLayoutLabelPosition.Top
        End If

        ' When headers sit in a separate area, every position except None becomes Top. For
        ' example, a set asking for Left with a Separate style still gets Top.
        If headersInSeparateArea AndAlso result <> NodeLayoutLabelPosition.None Then
          result = NodeLayoutLabelPosition.Top
        End If

        If result <> NodeLayoutLabelPosition.Default Then
          Return result
        End If
        Return NodeLayoutLabelPosition.Top
      End Get
    End Property


    ''' <summary>
    ''' Gets whether the columns headers are in a separate area outside the columns
    ''' themselves. This is dependant on the LabelStyle property.
    ''' </summary>
    Friend ReadOnly Property HeadersInSeparateArea() As Boolean
      Get
        Return Me.LabelStyle = NodeLayoutLabelStyle.Separate
      End Get
    End Property

    Friend ReadOnly Property AllowColMoving() As Infragistics.Win.Layout.GridBagLayoutAllowMoving
      Get
        ' In design mode, every kind of column move is allowed, whatever the set or its settings
        ' specify.
        If Me.ColumnSettings IsNot Nothing AndAlso Me.ColumnSettings.DesignMode Then
          Return Layout.GridBagLayoutAllowMoving.AllowAll
        End If

        Dim fromColSet As Infragistics.Win.Layout.GridBagLayoutAllowMoving = Me.m_columnSet.AllowColMoving
        Dim fromColSettings As Infragistics.Win.Layout.GridBagLayoutAllowMoving = If(Me.ColumnSettings IsNot Nothing, Me.ColumnSettings.AllowColMoving, Layout.GridBagLayoutAllowMoving.Default)
        If fromColSet <> Layout.GridBagLayoutAllowMoving.Default Then
          Return fromColSet
        ElseIf fromColSettings <> Layout.GridBagLayoutAllowMoving.Default Then
          Return fromColSettings
        End If
        ' With nothing set at either level, columns may only change their X origin.
        Return Layout.GridBagLayoutAllowMoving.AllowOriginXChange
      End Get
    End Property

    Friend ReadOnly Property AllowCellSpanSizing() As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing
      Get
        ' Design mode allows all span sizing, as in AllowColMoving.
        If Me.ColumnSettings IsNot Nothing AndAlso Me.ColumnSettings.DesignMode Then
          Return Layout.GridBagLayoutAllowSpanSizing.AllowAll
        End If

        Dim fromColSet As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = Me.m_columnSet.AllowCellSpanSizing
        Dim fromColSettings As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = If(Me.ColumnSettings IsNot Nothing, Me.ColumnSettings.AllowCellSpanSizing, Layout.GridBagLayoutAllowSpanSizing.Default)
        If fromColSet <> Layout.GridBagLayoutAllowSpanSizing.Default Then
          Return fromColSet
        ElseIf fromColSettings <> Layout.GridBagLayoutAllowSpanSizing.Default Then
          Return fromColSettings
        End If
        ' With nothing set at either level, cells cannot be span-sized.
        Return Layout.GridBagLayoutAllowSpanSizing.None
      End Get
    End Property

    Friend ReadOnly Property AllowLabelSpanSizing() As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing
      Get
        If Me.ColumnSettings IsNot Nothing AndAlso Me.ColumnSettings.DesignMode Then
          Return Layout.GridBagLayoutAllowSpanSizing.AllowAll
        End If

        Dim fromColSet As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = Me.m_columnSet.AllowLabelSpanSizing
        Dim fromColSettings As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = If(Me.ColumnSettings IsNot Nothing, Me.ColumnSettings.AllowLabelSpanSizing, Layout.GridBagLayoutAllowSpanSizing.Default)
        If fromColSet <> Layout.GridBagLayoutAllowSpanSizing.Default Then
          Return fromColSet
        ElseIf fromColSettings <> Layout.GridBagLayoutAllowSpanSizing.Default Then
          Return fromColSettings
        End If
        Return Layout.GridBagLayoutAllowSpanSizing.None
      End Get
    End Property

    ''' <summary>
    ''' Gets the column in the column set marked as the node text column or the first if none are marked.
    ''' </summary>
    Friend ReadOnly Property NodeTextColumn() As UltraTreeNodeColumn
      Get
        If Me.ColumnSet Is Nothing Then
          Return Nothing
        End If

        ' An explicitly marked column wins. Otherwise the first column is used, and Nothing is
        ' returned when the set has no columns.
        If Me.ColumnSet.NodeTextColumn IsNot Nothing Then
          Return Me.ColumnSet.NodeTextColumn
        End If

        If Me.ColumnSet.Columns.Count = 0 Then
          Return Nothing
        End If

        Return Me.ColumnSet.Columns(0)
      End Get
    End Property

  End Class

End Namespace
