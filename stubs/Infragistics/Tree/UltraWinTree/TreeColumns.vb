' Stand-in for the control vendor's tree columns (Infragistics.Win.UltraWinTree): UltraTreeNodeColumn,
' UltraTreeColumnSet and UltraTreeColumnSettings, the settings ColumnSettingsResolved and ColumnSetSettingsResolved
' resolve. Written from those callers; only the members they use. Compiled with the Tree family.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTree

    Partial Public Class UltraTreeColumnSettings

        Private _control As UltraTree

        Friend Sub InitControl(ByVal control As UltraTree)
            Me._control = control
        End Sub

        Friend ReadOnly Property DesignMode() As Boolean
            Get
                Return Me._control IsNot Nothing AndAlso Me._control.Site IsNot Nothing AndAlso Me._control.Site.DesignMode
            End Get
        End Property

        Private _allowCellSizing As LayoutSizing = LayoutSizing.Default

        Public Property AllowCellSizing() As LayoutSizing
            Get
                Return Me._allowCellSizing
            End Get
            Set(ByVal value As LayoutSizing)
                If Not Object.Equals(value, Me._allowCellSizing) Then
                    Me._allowCellSizing = value
                    Me.NotifyPropChange(PropertyIds.AllowCellSizing)
                End If
            End Set
        End Property
        Private _allowLabelSizing As LayoutSizing = LayoutSizing.Default

        Public Property AllowLabelSizing() As LayoutSizing
            Get
                Return Me._allowLabelSizing
            End Get
            Set(ByVal value As LayoutSizing)
                If Not Object.Equals(value, Me._allowLabelSizing) Then
                    Me._allowLabelSizing = value
                    Me.NotifyPropChange(PropertyIds.AllowLabelSizing)
                End If
            End Set
        End Property
        Private _allowCellSpanSizing As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Default

        Public Property AllowCellSpanSizing() As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing
            Get
                Return Me._allowCellSpanSizing
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing)
                If Not Object.Equals(value, Me._allowCellSpanSizing) Then
                    Me._allowCellSpanSizing = value
                    Me.NotifyPropChange("AllowCellSpanSizing")
                End If
            End Set
        End Property
        Private _allowLabelSpanSizing As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Default

        Public Property AllowLabelSpanSizing() As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing
            Get
                Return Me._allowLabelSpanSizing
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing)
                If Not Object.Equals(value, Me._allowLabelSpanSizing) Then
                    Me._allowLabelSpanSizing = value
                    Me.NotifyPropChange("AllowLabelSpanSizing")
                End If
            End Set
        End Property
        Private _allowColMoving As Infragistics.Win.Layout.GridBagLayoutAllowMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.Default

        Public Property AllowColMoving() As Infragistics.Win.Layout.GridBagLayoutAllowMoving
            Get
                Return Me._allowColMoving
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowMoving)
                If Not Object.Equals(value, Me._allowColMoving) Then
                    Me._allowColMoving = value
                    Me.NotifyPropChange("AllowColMoving")
                End If
            End Set
        End Property
        Private _allowSorting As DefaultableBoolean = DefaultableBoolean.Default

        Public Property AllowSorting() As DefaultableBoolean
            Get
                Return Me._allowSorting
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowSorting) Then
                    Me._allowSorting = value
                    Me.NotifyPropChange("AllowSorting")
                End If
            End Set
        End Property
        Private _borderStyleCell As UIElementBorderStyle = UIElementBorderStyle.Default

        Public Property BorderStyleCell() As UIElementBorderStyle
            Get
                Return Me._borderStyleCell
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleCell) Then
                    Me._borderStyleCell = value
                    Me.NotifyPropChange("BorderStyleCell")
                End If
            End Set
        End Property
        Private _borderStyleColumnHeader As UIElementBorderStyle = UIElementBorderStyle.Default

        Public Property BorderStyleColumnHeader() As UIElementBorderStyle
            Get
                Return Me._borderStyleColumnHeader
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleColumnHeader) Then
                    Me._borderStyleColumnHeader = value
                    Me.NotifyPropChange("BorderStyleColumnHeader")
                End If
            End Set
        End Property
        Private _cellWrapText As DefaultableBoolean = DefaultableBoolean.Default

        Public Property CellWrapText() As DefaultableBoolean
            Get
                Return Me._cellWrapText
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._cellWrapText) Then
                    Me._cellWrapText = value
                    Me.NotifyPropChange("CellWrapText")
                End If
            End Set
        End Property
        Private _columnHeaderWrapText As DefaultableBoolean = DefaultableBoolean.Default

        Public Property ColumnHeaderWrapText() As DefaultableBoolean
            Get
                Return Me._columnHeaderWrapText
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._columnHeaderWrapText) Then
                    Me._columnHeaderWrapText = value
                    Me.NotifyPropChange("ColumnHeaderWrapText")
                End If
            End Set
        End Property
        Private _columnAutoSizeMode As ColumnAutoSizeMode = ColumnAutoSizeMode.Default

        Public Property ColumnAutoSizeMode() As ColumnAutoSizeMode
            Get
                Return Me._columnAutoSizeMode
            End Get
            Set(ByVal value As ColumnAutoSizeMode)
                If Not Object.Equals(value, Me._columnAutoSizeMode) Then
                    Me._columnAutoSizeMode = value
                    Me.NotifyPropChange("ColumnAutoSizeMode")
                End If
            End Set
        End Property
        Private _columnHeaderImageSize As Size

        Public Property ColumnHeaderImageSize() As Size
            Get
                Return Me._columnHeaderImageSize
            End Get
            Set(ByVal value As Size)
                If Not Object.Equals(value, Me._columnHeaderImageSize) Then
                    Me._columnHeaderImageSize = value
                    Me.NotifyPropChange("ColumnHeaderImageSize")
                End If
            End Set
        End Property
        Private _headerStyle As HeaderStyle = HeaderStyle.Default

        Public Property HeaderStyle() As HeaderStyle
            Get
                Return Me._headerStyle
            End Get
            Set(ByVal value As HeaderStyle)
                If Not Object.Equals(value, Me._headerStyle) Then
                    Me._headerStyle = value
                    Me.NotifyPropChange("HeaderStyle")
                End If
            End Set
        End Property
        Private _labelPosition As NodeLayoutLabelPosition = NodeLayoutLabelPosition.Default

        Public Property LabelPosition() As NodeLayoutLabelPosition
            Get
                Return Me._labelPosition
            End Get
            Set(ByVal value As NodeLayoutLabelPosition)
                If Not Object.Equals(value, Me._labelPosition) Then
                    Me._labelPosition = value
                    Me.NotifyPropChange(PropertyIds.LabelPosition)
                End If
            End Set
        End Property
        Private _labelStyle As NodeLayoutLabelStyle = NodeLayoutLabelStyle.Default

        Public Property LabelStyle() As NodeLayoutLabelStyle
            Get
                Return Me._labelStyle
            End Get
            Set(ByVal value As NodeLayoutLabelStyle)
                If Not Object.Equals(value, Me._labelStyle) Then
                    Me._labelStyle = value
                    Me.NotifyPropChange("LabelStyle")
                End If
            End Set
        End Property
        Private _nullText As String = String.Empty

        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._nullText) Then
                    Me._nullText = value
                    Me.NotifyPropChange("NullText")
                End If
            End Set
        End Property
        Private _showSortIndicators As DefaultableBoolean = DefaultableBoolean.Default

        Public Property ShowSortIndicators() As DefaultableBoolean
            Get
                Return Me._showSortIndicators
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._showSortIndicators) Then
                    Me._showSortIndicators = value
                    Me.NotifyPropChange("ShowSortIndicators")
                End If
            End Set
        End Property
        Private _cellAppearance As Infragistics.Win.Appearance

        Public ReadOnly Property HasCellAppearance() As Boolean
            Get
                Return Me._cellAppearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CellAppearance() As Infragistics.Win.Appearance
            Get
                If Me._cellAppearance Is Nothing Then Me._cellAppearance = New Infragistics.Win.Appearance()
                Return Me._cellAppearance
            End Get
        End Property
        Private _columnHeaderAppearance As Infragistics.Win.Appearance

        Public ReadOnly Property HasColumnHeaderAppearance() As Boolean
            Get
                Return Me._columnHeaderAppearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property ColumnHeaderAppearance() As Infragistics.Win.Appearance
            Get
                If Me._columnHeaderAppearance Is Nothing Then Me._columnHeaderAppearance = New Infragistics.Win.Appearance()
                Return Me._columnHeaderAppearance
            End Get
        End Property
    End Class

    Partial Public Class UltraTreeColumnSet

        Private _control As UltraTree
        Private _columns As TreeColumnsCollection
        Private _nodeTextColumn As UltraTreeNodeColumn
        Private _settingsResolved As ColumnSetSettingsResolved

        Public Sub New(ByVal control As UltraTree, ByVal key As String)
            MyBase.New(key)
            Me._control = control
        End Sub

        Public Sub New()
        End Sub

        Public ReadOnly Property Control() As UltraTree
            Get
                Return Me._control
            End Get
        End Property

        Friend Sub InitControl(ByVal control As UltraTree)
            Me._control = control
        End Sub

        ''' <summary>The tree's column settings this set falls back on.</summary>
        Public ReadOnly Property ColumnSettings() As UltraTreeColumnSettings
            Get
                If Me._control Is Nothing Then Return Nothing
                Return Me._control.ColumnSettings
            End Get
        End Property

        Public ReadOnly Property Columns() As TreeColumnsCollection
            Get
                If Me._columns Is Nothing Then Me._columns = New TreeColumnsCollection(Me)
                Return Me._columns
            End Get
        End Property

        ''' <summary>The columns of the set that are visible, in order.</summary>
        Public ReadOnly Property VisibleColumns() As VisibleColumnsCollection
            Get
                Dim list As New VisibleColumnsCollection()
                For Each column As UltraTreeNodeColumn In Me.Columns
                    If column.Visible Then list.Add(column)
                Next
                Return list
            End Get
        End Property

        ''' <summary>The column whose cell shows the node's text (the first column when none is set).</summary>
        Public Property NodeTextColumn() As UltraTreeNodeColumn
            Get
                Return Me._nodeTextColumn
            End Get
            Set(ByVal value As UltraTreeNodeColumn)
                If value IsNot Me._nodeTextColumn Then
                    Me._nodeTextColumn = value
                    Me.NotifyPropChange(PropertyIds.Columns)
                End If
            End Set
        End Property

        Friend ReadOnly Property SettingsResolved() As ColumnSetSettingsResolved
            Get
                If Me._settingsResolved Is Nothing Then Me._settingsResolved = New ColumnSetSettingsResolved(Me)
                Return Me._settingsResolved
            End Get
        End Property

        Friend Function ShouldSerialize() As Boolean
            Return Me.Columns.Count > 0 OrElse Me.Key.Length > 0
        End Function

        Private _allowCellSizing As LayoutSizing = LayoutSizing.Default

        Public Property AllowCellSizing() As LayoutSizing
            Get
                Return Me._allowCellSizing
            End Get
            Set(ByVal value As LayoutSizing)
                If Not Object.Equals(value, Me._allowCellSizing) Then
                    Me._allowCellSizing = value
                    Me.NotifyPropChange(PropertyIds.AllowCellSizing)
                End If
            End Set
        End Property
        Private _allowLabelSizing As LayoutSizing = LayoutSizing.Default

        Public Property AllowLabelSizing() As LayoutSizing
            Get
                Return Me._allowLabelSizing
            End Get
            Set(ByVal value As LayoutSizing)
                If Not Object.Equals(value, Me._allowLabelSizing) Then
                    Me._allowLabelSizing = value
                    Me.NotifyPropChange(PropertyIds.AllowLabelSizing)
                End If
            End Set
        End Property
        Private _allowCellSpanSizing As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Default

        Public Property AllowCellSpanSizing() As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing
            Get
                Return Me._allowCellSpanSizing
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing)
                If Not Object.Equals(value, Me._allowCellSpanSizing) Then
                    Me._allowCellSpanSizing = value
                    Me.NotifyPropChange("AllowCellSpanSizing")
                End If
            End Set
        End Property
        Private _allowLabelSpanSizing As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Default

        Public Property AllowLabelSpanSizing() As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing
            Get
                Return Me._allowLabelSpanSizing
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing)
                If Not Object.Equals(value, Me._allowLabelSpanSizing) Then
                    Me._allowLabelSpanSizing = value
                    Me.NotifyPropChange("AllowLabelSpanSizing")
                End If
            End Set
        End Property
        Private _allowColMoving As Infragistics.Win.Layout.GridBagLayoutAllowMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.Default

        Public Property AllowColMoving() As Infragistics.Win.Layout.GridBagLayoutAllowMoving
            Get
                Return Me._allowColMoving
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowMoving)
                If Not Object.Equals(value, Me._allowColMoving) Then
                    Me._allowColMoving = value
                    Me.NotifyPropChange("AllowColMoving")
                End If
            End Set
        End Property
        Private _allowSorting As DefaultableBoolean = DefaultableBoolean.Default

        Public Property AllowSorting() As DefaultableBoolean
            Get
                Return Me._allowSorting
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowSorting) Then
                    Me._allowSorting = value
                    Me.NotifyPropChange("AllowSorting")
                End If
            End Set
        End Property
        Private _borderStyleCell As UIElementBorderStyle = UIElementBorderStyle.Default

        Public Property BorderStyleCell() As UIElementBorderStyle
            Get
                Return Me._borderStyleCell
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleCell) Then
                    Me._borderStyleCell = value
                    Me.NotifyPropChange("BorderStyleCell")
                End If
            End Set
        End Property
        Private _borderStyleColumnHeader As UIElementBorderStyle = UIElementBorderStyle.Default

        Public Property BorderStyleColumnHeader() As UIElementBorderStyle
            Get
                Return Me._borderStyleColumnHeader
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Not Object.Equals(value, Me._borderStyleColumnHeader) Then
                    Me._borderStyleColumnHeader = value
                    Me.NotifyPropChange("BorderStyleColumnHeader")
                End If
            End Set
        End Property
        Private _cellWrapText As DefaultableBoolean = DefaultableBoolean.Default

        Public Property CellWrapText() As DefaultableBoolean
            Get
                Return Me._cellWrapText
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._cellWrapText) Then
                    Me._cellWrapText = value
                    Me.NotifyPropChange("CellWrapText")
                End If
            End Set
        End Property
        Private _columnAutoSizeMode As ColumnAutoSizeMode = ColumnAutoSizeMode.Default

        Public Property ColumnAutoSizeMode() As ColumnAutoSizeMode
            Get
                Return Me._columnAutoSizeMode
            End Get
            Set(ByVal value As ColumnAutoSizeMode)
                If Not Object.Equals(value, Me._columnAutoSizeMode) Then
                    Me._columnAutoSizeMode = value
                    Me.NotifyPropChange("ColumnAutoSizeMode")
                End If
            End Set
        End Property
        Private _columnHeaderImageSize As Size

        Public Property ColumnHeaderImageSize() As Size
            Get
                Return Me._columnHeaderImageSize
            End Get
            Set(ByVal value As Size)
                If Not Object.Equals(value, Me._columnHeaderImageSize) Then
                    Me._columnHeaderImageSize = value
                    Me.NotifyPropChange("ColumnHeaderImageSize")
                End If
            End Set
        End Property
        Private _headerStyle As HeaderStyle = HeaderStyle.Default

        Public Property HeaderStyle() As HeaderStyle
            Get
                Return Me._headerStyle
            End Get
            Set(ByVal value As HeaderStyle)
                If Not Object.Equals(value, Me._headerStyle) Then
                    Me._headerStyle = value
                    Me.NotifyPropChange("HeaderStyle")
                End If
            End Set
        End Property
        Private _labelPosition As NodeLayoutLabelPosition = NodeLayoutLabelPosition.Default

        Public Property LabelPosition() As NodeLayoutLabelPosition
            Get
                Return Me._labelPosition
            End Get
            Set(ByVal value As NodeLayoutLabelPosition)
                If Not Object.Equals(value, Me._labelPosition) Then
                    Me._labelPosition = value
                    Me.NotifyPropChange(PropertyIds.LabelPosition)
                End If
            End Set
        End Property
        Private _labelStyle As NodeLayoutLabelStyle = NodeLayoutLabelStyle.Default

        Public Property LabelStyle() As NodeLayoutLabelStyle
            Get
                Return Me._labelStyle
            End Get
            Set(ByVal value As NodeLayoutLabelStyle)
                If Not Object.Equals(value, Me._labelStyle) Then
                    Me._labelStyle = value
                    Me.NotifyPropChange("LabelStyle")
                End If
            End Set
        End Property
        Private _nullText As String = String.Empty

        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._nullText) Then
                    Me._nullText = value
                    Me.NotifyPropChange("NullText")
                End If
            End Set
        End Property
        Private _showSortIndicators As DefaultableBoolean = DefaultableBoolean.Default

        Public Property ShowSortIndicators() As DefaultableBoolean
            Get
                Return Me._showSortIndicators
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._showSortIndicators) Then
                    Me._showSortIndicators = value
                    Me.NotifyPropChange("ShowSortIndicators")
                End If
            End Set
        End Property
        Private _cellAppearance As Infragistics.Win.Appearance

        Public ReadOnly Property HasCellAppearance() As Boolean
            Get
                Return Me._cellAppearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CellAppearance() As Infragistics.Win.Appearance
            Get
                If Me._cellAppearance Is Nothing Then Me._cellAppearance = New Infragistics.Win.Appearance()
                Return Me._cellAppearance
            End Get
        End Property
        Private _columnHeaderAppearance As Infragistics.Win.Appearance

        Public ReadOnly Property HasColumnHeaderAppearance() As Boolean
            Get
                Return Me._columnHeaderAppearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property ColumnHeaderAppearance() As Infragistics.Win.Appearance
            Get
                If Me._columnHeaderAppearance Is Nothing Then Me._columnHeaderAppearance = New Infragistics.Win.Appearance()
                Return Me._columnHeaderAppearance
            End Get
        End Property
    End Class

    Partial Public Class UltraTreeNodeColumn

        Private _columnSet As UltraTreeColumnSet
        Private _layoutInfo As UltraTreeNodeLayoutInfo
        Private _settingsResolved As ColumnSettingsResolved
        Private _editorOwner As UltraTreeEditorOwner

        Public Sub New(ByVal columnSet As UltraTreeColumnSet, ByVal key As String)
            MyBase.New(key)
            Me._columnSet = columnSet
        End Sub

        Public ReadOnly Property ColumnSet() As UltraTreeColumnSet
            Get
                Return Me._columnSet
            End Get
        End Property

        Friend Sub InitColumnSet(ByVal columnSet As UltraTreeColumnSet)
            Me._columnSet = columnSet
        End Sub

        Public ReadOnly Property Control() As UltraTree
            Get
                If Me._columnSet Is Nothing Then Return Nothing
                Return Me._columnSet.Control
            End Get
        End Property

        Friend ReadOnly Property DesignMode() As Boolean
            Get
                Dim tree As UltraTree = Me.Control
                Return tree IsNot Nothing AndAlso tree.Site IsNot Nothing AndAlso tree.Site.DesignMode
            End Get
        End Property

        Public ReadOnly Property LayoutInfo() As UltraTreeNodeLayoutInfo
            Get
                If Me._layoutInfo Is Nothing Then Me._layoutInfo = New UltraTreeNodeLayoutInfo(Me)
                Return Me._layoutInfo
            End Get
        End Property

        Friend ReadOnly Property SettingsResolved() As ColumnSettingsResolved
            Get
                If Me._settingsResolved Is Nothing Then Me._settingsResolved = New ColumnSettingsResolved(Me)
                Return Me._settingsResolved
            End Get
        End Property

        Friend ReadOnly Property EditorOwner() As UltraTreeEditorOwner
            Get
                If Me._editorOwner Is Nothing Then Me._editorOwner = New UltraTreeEditorOwner()
                Return Me._editorOwner
            End Get
        End Property

        ''' <summary>True for the column that shows the expansion indicator (the node text column).</summary>
        Friend ReadOnly Property IsExpansionIndicatorColumn() As Boolean
            Get
                Return Me._columnSet IsNot Nothing AndAlso (Me._columnSet.NodeTextColumn Is Me OrElse (Me._columnSet.NodeTextColumn Is Nothing AndAlso Me.Index = 0))
            End Get
        End Property

        ''' <summary>Fits the column's width to its header and cells.</summary>
        Public Sub PerformAutoResize()
            Me.LayoutInfo.PreferredCellSize = Size.Empty
        End Sub

        Private _allowMoving As Infragistics.Win.Layout.GridBagLayoutAllowMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.Default

        Public Property AllowMoving() As Infragistics.Win.Layout.GridBagLayoutAllowMoving
            Get
                Return Me._allowMoving
            End Get
            Set(ByVal value As Infragistics.Win.Layout.GridBagLayoutAllowMoving)
                If Not Object.Equals(value, Me._allowMoving) Then
                    Me._allowMoving = value
                    Me.NotifyPropChange("AllowMoving")
                End If
            End Set
        End Property
        Private _allowSorting As DefaultableBoolean = DefaultableBoolean.Default

        Public Property AllowSorting() As DefaultableBoolean
            Get
                Return Me._allowSorting
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._allowSorting) Then
                    Me._allowSorting = value
                    Me.NotifyPropChange("AllowSorting")
                End If
            End Set
        End Property
        Private _autoSizeMode As ColumnAutoSizeMode = ColumnAutoSizeMode.Default

        Public Property AutoSizeMode() As ColumnAutoSizeMode
            Get
                Return Me._autoSizeMode
            End Get
            Set(ByVal value As ColumnAutoSizeMode)
                If Not Object.Equals(value, Me._autoSizeMode) Then
                    Me._autoSizeMode = value
                    Me.NotifyPropChange("AutoSizeMode")
                End If
            End Set
        End Property
        Private _canShowExpansionIndicator As DefaultableBoolean = DefaultableBoolean.Default

        Public Property CanShowExpansionIndicator() As DefaultableBoolean
            Get
                Return Me._canShowExpansionIndicator
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._canShowExpansionIndicator) Then
                    Me._canShowExpansionIndicator = value
                    Me.NotifyPropChange("CanShowExpansionIndicator")
                End If
            End Set
        End Property
        Private _cellWrapText As DefaultableBoolean = DefaultableBoolean.Default

        Public Property CellWrapText() As DefaultableBoolean
            Get
                Return Me._cellWrapText
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._cellWrapText) Then
                    Me._cellWrapText = value
                    Me.NotifyPropChange("CellWrapText")
                End If
            End Set
        End Property
        Private _dataType As System.Type = GetType(String)

        Public Property DataType() As System.Type
            Get
                Return Me._dataType
            End Get
            Set(ByVal value As System.Type)
                If Not Object.Equals(value, Me._dataType) Then
                    Me._dataType = value
                    Me.NotifyPropChange("DataType")
                End If
            End Set
        End Property
        Private _editor As EmbeddableEditorBase

        Public Property Editor() As EmbeddableEditorBase
            Get
                Return Me._editor
            End Get
            Set(ByVal value As EmbeddableEditorBase)
                If Not Object.Equals(value, Me._editor) Then
                    Me._editor = value
                    Me.NotifyPropChange(PropertyIds.Editor)
                End If
            End Set
        End Property
        Private _editorControl As Control

        Public Property EditorControl() As Control
            Get
                Return Me._editorControl
            End Get
            Set(ByVal value As Control)
                If Not Object.Equals(value, Me._editorControl) Then
                    Me._editorControl = value
                    Me.NotifyPropChange(PropertyIds.EditorControl)
                End If
            End Set
        End Property
        Private _format As String

        Public Property Format() As String
            Get
                Return Me._format
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._format) Then
                    Me._format = value
                    Me.NotifyPropChange("Format")
                End If
            End Set
        End Property
        Private _formatProvider As IFormatProvider

        Public Property FormatProvider() As IFormatProvider
            Get
                Return Me._formatProvider
            End Get
            Set(ByVal value As IFormatProvider)
                If Not Object.Equals(value, Me._formatProvider) Then
                    Me._formatProvider = value
                    Me.NotifyPropChange("FormatProvider")
                End If
            End Set
        End Property
        Private _isChaptered As Boolean

        Public Property IsChaptered() As Boolean
            Get
                Return Me._isChaptered
            End Get
            Set(ByVal value As Boolean)
                If Not Object.Equals(value, Me._isChaptered) Then
                    Me._isChaptered = value
                    Me.NotifyPropChange(PropertyIds.IsChaptered)
                End If
            End Set
        End Property
        Private _nullText As String

        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._nullText) Then
                    Me._nullText = value
                    Me.NotifyPropChange("NullText")
                End If
            End Set
        End Property
        Private _showSortIndicators As DefaultableBoolean = DefaultableBoolean.Default

        Public Property ShowSortIndicators() As DefaultableBoolean
            Get
                Return Me._showSortIndicators
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Not Object.Equals(value, Me._showSortIndicators) Then
                    Me._showSortIndicators = value
                    Me.NotifyPropChange("ShowSortIndicators")
                End If
            End Set
        End Property
        Private _sortType As SortType = SortType.Default

        Public Property SortType() As SortType
            Get
                Return Me._sortType
            End Get
            Set(ByVal value As SortType)
                If Not Object.Equals(value, Me._sortType) Then
                    Me._sortType = value
                    Me.NotifyPropChange(PropertyIds.SortType)
                End If
            End Set
        End Property
        Private _text As String = String.Empty

        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                If Not Object.Equals(value, Me._text) Then
                    Me._text = value
                    Me.NotifyPropChange("Text")
                End If
            End Set
        End Property
        Private _valueList As IValueList

        Public Property ValueList() As IValueList
            Get
                Return Me._valueList
            End Get
            Set(ByVal value As IValueList)
                If Not Object.Equals(value, Me._valueList) Then
                    Me._valueList = value
                    Me.NotifyPropChange("ValueList")
                End If
            End Set
        End Property
        Private _visible As Boolean = True

        Public Property Visible() As Boolean
            Get
                Return Me._visible
            End Get
            Set(ByVal value As Boolean)
                If Not Object.Equals(value, Me._visible) Then
                    Me._visible = value
                    Me.NotifyPropChange(PropertyIds.Visible)
                End If
            End Set
        End Property
        Private _cellAppearance As Infragistics.Win.Appearance

        Public ReadOnly Property HasCellAppearance() As Boolean
            Get
                Return Me._cellAppearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CellAppearance() As Infragistics.Win.Appearance
            Get
                If Me._cellAppearance Is Nothing Then Me._cellAppearance = New Infragistics.Win.Appearance()
                Return Me._cellAppearance
            End Get
        End Property
        Private _headerAppearance As Infragistics.Win.Appearance

        Public ReadOnly Property HasHeaderAppearance() As Boolean
            Get
                Return Me._headerAppearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HeaderAppearance() As Infragistics.Win.Appearance
            Get
                If Me._headerAppearance Is Nothing Then Me._headerAppearance = New Infragistics.Win.Appearance()
                Return Me._headerAppearance
            End Get
        End Property
    End Class

End Namespace
