#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.Layout
#End Region ' Imports

Namespace Infragistics.Win.UltraWinTree

	''' <summary>
	''' Represents an object whose properties determine how a <see cref="UltraTreeNode"/> is positioned and sized within an <see cref="UltraTree">UltraTree's</see> <see cref="CardUIView"/>.
	''' </summary>
	''' <remarks>
	''' <p class="body">The <b>UltraTreeNodeLayoutInfo</b> object determines how <see cref="UltraTreeNode">UltraTreeNodes</see> are positioned and sized in a <see cref="CardUIView"/>.  That property determines how nodes reside in relation to other nodes and if a node 
	''' should take up more than one cell in either direction.
	''' </p>
	''' <p class="body">Note that in a <b>CardUIView</b> that is structured as row layout the <see cref="SpanX"/> property of a node's <b>UltraTreeNodeLayoutInfo</b> object determines how many cells horizontally that the node should
	''' use. The <see cref="SpanY"/> property is used to define how many additional rows that a node should occupy. In a vertical card layout the opposite is true.
	''' </p>
	''' </remarks>
	<TypeConverter(GetType(ExpandableObjectConverter)), Serializable()> _
	Public Class UltraTreeNodeLayoutInfo
		Inherits SubObjectBase
		Implements ILayoutItem
		Implements IGridBagConstraint
		Implements ISerializable
		Implements IDeserializationCallback

#Region "Constants"

		''' <summary>
		''' These public sentinels apply to origins and spans. Relative has the same value as the
		''' unset origin.
		''' </summary>
		Public Const Relative As Integer = -1
		Public Const Remainder As Integer = 0

		''' <summary>
		''' A label spans one cell unless told otherwise.
		''' </summary>
		Private Const defaultLabelSpan As Integer = 1
		''' <summary>
		''' The unset origin equals Relative (-1). A stored -1 therefore means either one, and the
		''' resolved origin properties handle both the same way.
		''' </summary>
		Private Const defaultOrigin As Integer = -1
		''' <summary>
		''' The value -2 is a private marker for "span not set". It differs from Relative (-1) and
		''' Remainder (0), so an unset span never reads as either public value. The stored field
		''' keeps -2 while the public getters report 2.
		''' </summary>
		Private Const defaultSpan As Integer = -2
		Private Const defaultWeight As Single = 0

#End Region ' Constants

#Region "Member Variables"

		Private owningColumn As UltraTreeNodeColumn = Nothing
		Private _allowCellSizing As Infragistics.Win.LayoutSizing = Infragistics.Win.LayoutSizing.Default
		Private _allowLabelSizing As Infragistics.Win.LayoutSizing = Infragistics.Win.LayoutSizing.Default
		Private _cellInsets As Infragistics.Win.Layout.Insets = Nothing
		Private _labelInsets As Infragistics.Win.Layout.Insets = Nothing
		Private _labelPosition As NodeLayoutLabelPosition = NodeLayoutLabelPosition.Default
		Private _labelSpan As Integer = defaultLabelSpan
		Private _minimumCellSize As Size = Size.Empty
		Private _minimumLabelSize As Size = Size.Empty
		Private _originX As Integer = defaultOrigin
		Private _originY As Integer = defaultOrigin
		Private _preferredCellSize As Size = Size.Empty
		Private _preferredLabelSize As Size = Size.Empty
		Private _spanX As Integer = defaultSpan
		Private _spanY As Integer = defaultSpan
		Private _weightX As Single = 0
		Private _weightY As Single = 0

		' This will store the processed layout position info on the columns level
		Private cachedLayoutPositionInfo As LayoutPositionInfo = Nothing

		''' <summary>
		''' This single instance is shared by every object and handed out to callers, so a change to
		''' it would be seen everywhere.
		''' </summary>
		Friend Shared ReadOnly emptyInsets As Infragistics.Win.Layout.Insets = New Infragistics.Win.Layout.Insets(0, 0, 0, 0)

#End Region ' Member Variables

#Region "Constructor"

		''' <summary>
		''' Leaves no owning column. InitColumn must be called before using any member that reads
		''' Column.
		''' </summary>
		Public Sub New()
		End Sub

		Friend Sub New(ByVal owningColumn As UltraTreeNodeColumn)
			Me.owningColumn = owningColumn
		End Sub

#End Region ' Constructor

#Region "Events"

		''' <summary>
		''' Occurs when a sub object's property changes.
		''' </summary>
		''' <param name="propChangeInfo">Information about the change</param>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
			' Changes in nested insets are reported as a LayoutInfo change, with the nested change
			' info passed along.
			Me.NotifyPropChange(PropertyIds.LayoutInfo, propChangeInfo)
		End Sub

#End Region ' Events

#Region "Properties"

		''' <summary>
		''' Determines whether nodes in this column can be sized independently on the Cell level.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_AllowCellSizing")> _
		Public Property AllowCellSizing() As Infragistics.Win.LayoutSizing
			Get
				Return Me._allowCellSizing
			End Get

			Set(ByVal Value As Infragistics.Win.LayoutSizing)
				' Notifies only on a real change. Assigning the current value is silent, and the
				' other setters follow the same pattern.
				If Value <> Me._allowCellSizing Then
					Me._allowCellSizing = Value

					Me.NotifyPropChange(PropertyIds.AllowCellSizing)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeAllowCellSizing() As Boolean
			Return Me._allowCellSizing <> Infragistics.Win.LayoutSizing.Default
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAllowCellSizing()
			Me.AllowCellSizing = Infragistics.Win.LayoutSizing.Default
		End Sub

		''' <summary>
		''' Determines whether the Label's size can be changed independently.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_AllowLabelSizing")> _
		Public Property AllowLabelSizing() As Infragistics.Win.LayoutSizing
			Get
				Return Me._allowLabelSizing
			End Get

			Set(ByVal Value As Infragistics.Win.LayoutSizing)
				If Value <> Me._allowLabelSizing Then
					Me._allowLabelSizing = Value

					Me.NotifyPropChange(PropertyIds.AllowLabelSizing)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeAllowLabelSizing() As Boolean
			Return Me._allowLabelSizing <> Infragistics.Win.LayoutSizing.Default
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAllowLabelSizing()
			Me.AllowLabelSizing = Infragistics.Win.LayoutSizing.Default
		End Sub

		''' <summary>
		''' Determines the offset of nodes from this cell's border.
		''' </summary>
		''' <seealso cref="LabelPosition"/>
		''' <seealso cref="LabelSpan"/>
		''' <seealso cref="LabelInsets"/>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_CellInsets"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property CellInsets() As Infragistics.Win.Layout.Insets
			Get
				' The insets object is created on first read and hooked at once. Because of this,
				' code that must not create it checks the field instead of this property.
				If Me._cellInsets Is Nothing Then
					Me._cellInsets = New Infragistics.Win.Layout.Insets
					AddHandler Me._cellInsets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._cellInsets
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeCellInsets() As Boolean
			' Checks the field, so asking whether to serialize never creates an insets object.
			Return Nothing IsNot Me._cellInsets AndAlso Me._cellInsets.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCellInsets()
			' Resets in place, so the existing handler stays attached. If the insets were never
			' created, nothing is created.
			If Nothing IsNot Me._cellInsets Then
				Me._cellInsets.Reset()
			End If
		End Sub

		''' <summary>
		''' Gets a reference to the associated <see cref="UltraTreeNodeColumn"/>.
		''' </summary>
		''' <value>The associated <b>UltraTreeNodeColumn</b>.</value>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Column() As UltraTreeNodeColumn
			Get
				Return Me.owningColumn
			End Get
		End Property

		''' <summary>
		''' Determines the offset of labels from this cell's border.
		''' </summary>
		''' <seealso cref="CellInsets"/>
		''' <seealso cref="LabelSpan"/>
		''' <seealso cref="LabelPosition"/>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_LabelInsets"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property LabelInsets() As Infragistics.Win.Layout.Insets
			Get
				If Me._labelInsets Is Nothing Then
					Me._labelInsets = New Infragistics.Win.Layout.Insets
					AddHandler Me._labelInsets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._labelInsets
			End Get
		End Property


		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeLabelInsets() As Boolean
			Return Nothing IsNot Me._labelInsets AndAlso Me._labelInsets.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetLabelInsets()
			If Nothing IsNot Me._labelInsets Then
				Me._labelInsets.Reset()
			End If
		End Sub

		''' <summary>
		''' Determines the location of the label relative to the cell's area.
		''' </summary>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_LabelPosition"), LocalizedCategory("LC_Behavior")> _
		Public Property LabelPosition() As NodeLayoutLabelPosition
			Get
				Return Me._labelPosition
			End Get

			Set(ByVal Value As NodeLayoutLabelPosition)
				If Value <> Me._labelPosition Then
					Me._labelPosition = Value

					Me.NotifyPropChange(PropertyIds.LabelPosition)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeLabelPosition() As Boolean
			Return Me._labelPosition <> NodeLayoutLabelPosition.Default
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetLabelPosition()
			Me.LabelPosition = NodeLayoutLabelPosition.Default
		End Sub

		''' <summary>
		''' Determines if the label spans more than one cell perpendicular or parallel to the label position. For example, a <see cref="LabelPosition"/> set to Top or Bottom will span horizontally more than one cell. A <b>LabelPosition</b> of Left or Right will span vertically across more than one cell.
		''' </summary>
		''' <seealso cref="LabelPosition"/>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_LabelSpan"), LocalizedCategory("LC_Behavior")> _
		Public Property LabelSpan() As Integer
			Get
				Return Me._labelSpan
			End Get

			Set(ByVal Value As Integer)
				' No range check is done. Any integer, including zero or a negative value, is
				' stored and serialized when it is not 1.
				If Value <> Me._labelSpan Then
					Me._labelSpan = Value

					Me.NotifyPropChange(PropertyIds.LabelSpan)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeLabelSpan() As Boolean
			Return Me._labelSpan <> defaultLabelSpan
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetLabelSpan()
			Me.LabelSpan = defaultLabelSpan
		End Sub

		''' <summary>
		''' Used to set or get the minimum cell size.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_MinimumCellSize")> _
		Public Property MinimumCellSize() As Size
			Get
				Return Me._minimumCellSize
			End Get

			Set(ByVal Value As Size)
				If Value <> Me._minimumCellSize Then
					Me._minimumCellSize = Value

					Me.NotifyPropChange(PropertyIds.MinimumCellSize)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeMinimumCellSize() As Boolean
			' Size.Empty is the "not set" value, so only a non-empty minimum is serialized.
			Return Me._minimumCellSize <> Size.Empty
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinimumCellSize()
			Me.MinimumCellSize = Size.Empty
		End Sub

		''' <summary>
		''' Used to set or get the minimum label size.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_MinimumLabelSize")> _
		Public Property MinimumLabelSize() As Size
			Get
				Return Me._minimumLabelSize
			End Get

			Set(ByVal Value As Size)
				If Value <> Me._minimumLabelSize Then
					Me._minimumLabelSize = Value

					Me.NotifyPropChange(PropertyIds.MinimumLabelSize)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeMinimumLabelSize() As Boolean
			Return Me._minimumLabelSize <> Size.Empty
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinimumLabelSize()
			Me.MinimumLabelSize = Size.Empty
		End Sub

		''' <summary>
		''' Defines the 0-relative horizontal position of this cell in the associated Layout Grid.
		''' Value of Relative indicates that the origin is to be
		''' relative based on other cells in the CardUIView.
		''' </summary>
		''' <seealso cref="OriginY"/>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_OriginX")> _
		Public Property OriginX() As Integer
			Get
				Return Me._originX
			End Get

			Set(ByVal Value As Integer)
				' No range check is done. Values below -1 are stored as given.
				If Value <> Me._originX Then
					Me._originX = Value

					Me.NotifyPropChange(PropertyIds.OriginX)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeOriginX() As Boolean
			Return Me._originX <> defaultOrigin
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetOriginX()
			Me.OriginX = defaultOrigin
		End Sub

		''' <summary>
		''' Resolved OriginX
		''' </summary>
		Friend ReadOnly Property OriginXResolved() As Integer
			Get
				' An explicit origin of 0 or more is used as is. Both an unset origin and Relative
				' defer to the layout manager's computed origin.
				If Me._originX <> defaultOrigin Then
					Return Me._originX
				Else
					Return Me.LayoutPositionInfo.OriginX
				End If
			End Get
		End Property

		''' <summary>
		''' Defines the 0-relative vertical position of this cell in the associated Layout Grid.
		''' </summary>
		''' <seealso cref="OriginX"/>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_OriginY"), LocalizedCategory("LC_Behavior")> _
		Public Property OriginY() As Integer
			Get
				Return Me._originY
			End Get

			Set(ByVal Value As Integer)
				If Value <> Me._originY Then
					Me._originY = Value

					Me.NotifyPropChange(PropertyIds.OriginY)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeOriginY() As Boolean
			Return Me._originY <> defaultOrigin
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetOriginY()
			Me.OriginY = defaultOrigin
		End Sub

		''' <summary>
		''' Resolved OriginY
		''' </summary>
		Friend ReadOnly Property OriginYResolved() As Integer
			Get
				If Me._originY <> defaultOrigin Then
					Return Me._originY
				Else
					Dim colSet As UltraTreeColumnSet = Me.Column.ColumnSet

					Return Me.LayoutPositionInfo.OriginY
				End If
			End Get
		End Property

		''' <summary>
		''' Determines what size the node's cell will be when initially drawn. Setting this property can be important depending upon the runtime <see cref="CardUIView.LayoutStyle"/> selected as, in a row layout, the height and in a column layout the width will not allow sizing by the end-user.
		''' </summary>
		''' <seealso cref="PreferredLabelSize"/>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_PreferredCellSize"), LocalizedCategory("LC_Behavior")> _
		Public Property PreferredCellSize() As Size
			Get
				Return Me._preferredCellSize
			End Get

			Set(ByVal Value As Size)
				If Value <> Me._preferredCellSize Then
					' Negative dimensions are rejected. The check runs only when the value
					' differs, so assigning the current value never throws. Size.Empty (0x0) is
					' accepted and counts as not set.
					If Value.Width < 0 OrElse Value.Height < 0 Then
						Throw New ArgumentException(SR.GetString("UltraTreeNodeLayoutInfo_Exception_InvalidSize"))
					End If

					Me._preferredCellSize = Value

					Me.NotifyPropChange(PropertyIds.PreferredCellSize)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializePreferredCellSize() As Boolean
			Return Me._preferredCellSize <> Size.Empty
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetPreferredCellSize()
			Me.PreferredCellSize = Size.Empty
		End Sub

		''' <summary>
		''' Determines what size the node's label will be when initially drawn. Setting this property is important depending upon the runtime <see cref="CardUIView.LayoutStyle"/> selected as, in a row layout, the height and in a column layout the width will not allow sizing by the end-user.
		''' </summary>
		''' <seealso cref="PreferredCellSize"/>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_PreferredLabelSize"), LocalizedCategory("LC_Behavior")> _
		Public Property PreferredLabelSize() As Size
			Get
				Return Me._preferredLabelSize
			End Get

			Set(ByVal Value As Size)
				If Value <> Me._preferredLabelSize Then
					' Same rule as PreferredCellSize: no negative width or height, and 0x0 means
					' not set.
					If Value.Width < 0 OrElse Value.Height < 0 Then
						Throw New ArgumentException(SR.GetString("UltraTreeNodeLayoutInfo_Exception_InvalidSize"))
					End If

					Me._preferredLabelSize = Value

					Me.NotifyPropChange(PropertyIds.PreferredLabelSize)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializePreferredLabelSize() As Boolean
			Return Me._preferredLabelSize <> Size.Empty
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetPreferredLabelSize()
			Me.PreferredLabelSize = Size.Empty
		End Sub

		''' <summary>
		''' Used when <see cref="UltraTreeNodeColumn.ColumnSet"/> has the <see cref="UltraTreeColumnSet.LayoutStyle"/> property set to Column. Determines, in terms of cell layout for this node and its associated <see cref="UltraTreeNodeColumn"/>, the number of cells the node should use horizontally.
		''' </summary>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_SpanX"), LocalizedCategory("LC_Behavior")> _
		Public Property SpanX() As Integer
			Get

				' Resolve the default span
				If Me._spanX = defaultSpan Then
					' An unset span is reported as 2, matching the span in the placeholder
					' LayoutPositionInfo. The field stays -2, so ShouldSerializeSpanX stays false.
					' Example: after ResetSpanX the getter returns 2 and nothing is serialized.
					Return 2
				Else
					Return Me._spanX
				End If
			End Get

			Set(ByVal Value As Integer)
				If Value <> Me._spanX Then
					Me._spanX = Value

					Me.NotifyPropChange(PropertyIds.SpanX)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeSpanX() As Boolean
			Return Me._spanX <> defaultSpan
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSpanX()
			Me.SpanX = defaultSpan
		End Sub

		''' <summary>
		''' Resolved SpanX
		''' </summary>
		Friend ReadOnly Property SpanXResolved() As Integer
			Get
				' When a span was set explicitly, that value is used. When it was left unset, the
				' span comes from the layout manager's computed info rather than from the fixed 2
				' the public getter reports.
				If Me._spanX <> defaultSpan Then
					Return Me._spanX
				Else
					Return Me.LayoutPositionInfo.SpanX
				End If

			End Get
		End Property


		''' <summary>
		''' Used when <see cref="UltraTreeNodeColumn.ColumnSet"/> has the <see cref="UltraTreeColumnSet.LayoutStyle"/> property set to Row. Determines in terms of cell layout for this node and its associated <see cref="UltraTreeNodeColumn"/>, the number of additional cells in terms of rows the node's Cell should use vertically.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_SpanY")> _
		Public Property SpanY() As Integer
			Get

				' Resolve the default span
				If Me._spanY = defaultSpan Then
					Return 2
				Else
					Return Me._spanY
				End If
			End Get

			Set(ByVal Value As Integer)
				If Value <> Me._spanY Then
					Me._spanY = Value

					Me.NotifyPropChange(PropertyIds.SpanY)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeSpanY() As Boolean
			Return Me._spanY <> defaultSpan
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSpanY()
			Me.SpanY = defaultSpan
		End Sub

		''' <summary>
		''' Resolved SpanY
		''' </summary>
		Friend ReadOnly Property SpanYResolved() As Integer
			Get
				If Me._spanY <> defaultSpan Then
					Return Me._spanY
				Else
					Return Me.LayoutPositionInfo.SpanY
				End If
			End Get
		End Property

		''' <summary>
		''' Used when <see cref="UltraTreeNodeColumn.ColumnSet"/> has the <see cref="UltraTreeColumnSet.LayoutStyle"/> property set to Column. This property helps determine how the 'extra' horizontal space allocated to the column set's associated <see cref="UltraTree"/>, is divided between the cells in the Column.
		''' </summary>
		''' <seealso cref="WeightY"/>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_WeightX")> _
		Public Property WeightX() As Single
			Get
				Return Me._weightX
			End Get

			Set(ByVal Value As Single)
				' Exact floating-point comparison. A value that differs only slightly still counts
				' as a change and is serialized when it is not 0.
				If Value <> Me._weightX Then
					Me._weightX = Value

					Me.NotifyPropChange(PropertyIds.WeightX)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeWeightX() As Boolean
			Return Me._weightX <> defaultWeight
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetWeightX()
			Me.WeightX = defaultWeight
		End Sub

		''' <summary>
		''' Used when <see cref="UltraTreeNodeColumn.ColumnSet"/> has the <see cref="UltraTreeColumnSet.LayoutStyle"/> property set to Row. This property helps determine how the 'extra' vertical space allocated to the column set's associated <see cref="UltraTree"/>, is divided between the cells in the Column.
		''' </summary>
		''' <seealso cref="WeightX"/>
		<LocalizedDescription("LD_P_UltraTreeNodeLayoutInfo_WeightY"), LocalizedCategory("LC_Behavior")> _
		Public Property WeightY() As Single
			Get
				Return Me._weightY
			End Get

			Set(ByVal Value As Single)
				If Value <> Me._weightY Then
					Me._weightY = Value

					Me.NotifyPropChange(PropertyIds.WeightY)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeWeightY() As Boolean
			Return Me._weightY <> defaultWeight
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetWeightY()
			Me.WeightY = defaultWeight
		End Sub

#End Region ' Properties

#Region "LayoutPositionInfo"

		''' <summary>
		''' Returns the origin and span that the layout manager computed for this column. The cache
		''' starts with placeholders (-1, -1, 2, 2). When the column has a column set,
		''' VerifyNodeLayoutPositionInfo runs first and can overwrite them through
		''' SetLayoutPositionInfo. With no column set, the placeholders are returned. Me.Column must
		''' be set, or reading it throws a NullReferenceException.
		''' </summary>
		Friend ReadOnly Property LayoutPositionInfo() As LayoutPositionInfo
			Get

				' Return the processed layout position info on the column level.
				' 
				If Me.cachedLayoutPositionInfo Is Nothing Then
					Me.cachedLayoutPositionInfo = New LayoutPositionInfo(defaultOrigin, defaultOrigin, 2, 2)
				End If

				Dim colSet As UltraTreeColumnSet = Me.Column.ColumnSet

				If colSet IsNot Nothing Then
					colSet.LayoutManager.VerifyNodeLayoutPositionInfo()
				End If

				Return Me.cachedLayoutPositionInfo
			End Get
		End Property

		''' <summary>
		''' Overwrites all four computed values. It never touches the user-set fields, so
		''' ShouldSerialize is unaffected. It also raises no property change notification.
		''' </summary>
		Friend Sub SetLayoutPositionInfo(ByVal originX As Integer, ByVal originY As Integer, ByVal spanX As Integer, ByVal spanY As Integer)
			If Me.cachedLayoutPositionInfo Is Nothing Then
				Me.cachedLayoutPositionInfo = New LayoutPositionInfo(defaultOrigin, defaultOrigin, 2, 2)
			End If

			Me.cachedLayoutPositionInfo.OriginX = originX
			Me.cachedLayoutPositionInfo.OriginY = originY

			Me.cachedLayoutPositionInfo.SpanX = spanX
			Me.cachedLayoutPositionInfo.SpanY = spanY
		End Sub

#End Region ' LayoutPositionInfo

#Region "Methods"

		''' <summary>
		''' Resets the UltraTreeNodeLayoutInfo object's properties that have values other than their defaults.
		''' </summary>
		Public Sub Reset()
			' Each property is reset through its own Reset method, so each change raises its
			' notification. Insets are reset in place rather than replaced.
			Me.ResetAllowCellSizing()
			Me.ResetAllowLabelSizing()
			Me.ResetCellInsets()
			Me.ResetLabelInsets()
			Me.ResetLabelPosition()
			Me.ResetLabelSpan()
			Me.ResetMinimumCellSize()
			Me.ResetMinimumLabelSize()
			Me.ResetOriginX()
			Me.ResetOriginY()
			Me.ResetPreferredCellSize()
			Me.ResetPreferredLabelSize()
			Me.ResetSpanX()
			Me.ResetSpanY()
			Me.ResetWeightX()
			Me.ResetWeightY()

			' Tag is reset as well, since ShouldSerialize counts it.
			Me.ResetTag()
		End Sub

		''' <summary>
		''' Returns true if any properties have been modified.
		''' </summary>
		''' <returns>Returns true if any properties have been modified and the UltraTreeNodeLayoutInfo should be serialized.</returns>
		Public Function ShouldSerialize() As Boolean
			' True when any property, including Tag, differs from its default. This is the same
			' set of properties that GetObjectData writes.
			Return Me.ShouldSerializeAllowCellSizing() OrElse Me.ShouldSerializeAllowLabelSizing() OrElse Me.ShouldSerializeCellInsets() OrElse Me.ShouldSerializeLabelInsets() OrElse Me.ShouldSerializeLabelPosition() OrElse Me.ShouldSerializeLabelSpan() OrElse Me.ShouldSerializeMinimumCellSize() OrElse Me.ShouldSerializeMinimumLabelSize() OrElse Me.ShouldSerializeOriginX() OrElse Me.ShouldSerializeOriginY() OrElse Me.ShouldSerializePreferredCellSize() OrElse Me.ShouldSerializePreferredLabelSize() OrElse Me.ShouldSerializeSpanX() OrElse Me.ShouldSerializeSpanY() OrElse Me.ShouldSerializeWeightX() OrElse Me.ShouldSerializeWeightY() OrElse Me.ShouldSerializeTag()
		End Function


		''' <summary>
		''' Returns string.Empty
		''' </summary>
		''' <returns>string.Empty</returns>
		Public Overrides Function ToString() As String
			Return String.Empty
		End Function


		''' <summary>
		''' Used to set the parent column.
		''' </summary>
		Friend Sub InitColumn(ByVal owningColumn As UltraTreeNodeColumn)
			' Only the owner is replaced. The cached layout position info is kept as it is.
			Me.owningColumn = owningColumn
		End Sub

		''' <summary>
		''' Internally sets the Label size based on the specified direction and new size.
		''' </summary>
		''' <param name="newSize">Specified new size.</param>
		''' <param name="resizeDirection">The resize direction</param>
		''' <seealso cref="LayoutItemResizeDirection"/>
		Friend Sub SetLabelSize(ByVal newSize As Size, ByVal resizeDirection As LayoutItemResizeDirection)
			' Requires an owning column, because the resolved size is read from its settings.
			Dim sizeResolved As Size = Me.owningColumn.SettingsResolved.PreferredLabelSize

			' Diagnonal takes both new dimensions. Horizontal keeps the resolved height, and any
			' other direction keeps the resolved width. Example: resolved 100x20 and new 150x30
			' give 150x20 for Horizontal and 100x30 otherwise.
			Dim newCellSize As Size = If(resizeDirection = LayoutItemResizeDirection.Diagnonal, New Size(newSize.Width, newSize.Height), (If(resizeDirection = LayoutItemResizeDirection.Horizontal, New Size(newSize.Width, sizeResolved.Height), New Size(sizeResolved.Width, newSize.Height))))

			Me.PreferredLabelSize = newCellSize

			If resizeDirection = LayoutItemResizeDirection.Diagnonal OrElse resizeDirection = LayoutItemResizeDirection.Horizontal Then
				' When headers are in a separate area, a change to the label width is also applied
				' to the cell width, while the cell keeps its resolved height. Vertical resizing
				' never touches the cell.
				If (Me.owningColumn.ColumnSet IsNot Nothing) AndAlso Me.owningColumn.ColumnSet.SettingsResolved.HeadersInSeparateArea Then
					Dim sizeCell As New Size(newCellSize.Width, Me.owningColumn.SettingsResolved.PreferredCellSize.Height)
					Me.PreferredCellSize = sizeCell
				End If
			End If
		End Sub

		''' <summary>
		''' Internally sets the Cell size based on the specified direction and new size.
		''' </summary>
		''' <param name="newSize">Specified new size.</param>
		''' <param name="resizeDirection">The resize direction</param>
		''' <seealso cref="LayoutItemResizeDirection"/>
		Friend Sub SetCellSize(ByVal newSize As Size, ByVal resizeDirection As LayoutItemResizeDirection)
			Dim sizeResolved As Size = Me.owningColumn.SettingsResolved.PreferredCellSize

			' Same direction rules as SetLabelSize, applied to the cell size.
			Dim newCellSize As Size = If(resizeDirection = LayoutItemResizeDirection.Diagnonal, New Size(newSize.Width, newSize.Height), (If(resizeDirection = LayoutItemResizeDirection.Horizontal, New Size(newSize.Width, sizeResolved.Height), New Size(sizeResolved.Width, newSize.Height))))

			Me.PreferredCellSize = newCellSize

			If resizeDirection = LayoutItemResizeDirection.Diagnonal OrElse resizeDirection = LayoutItemResizeDirection.Horizontal Then
				' Mirror of SetLabelSize: with headers in a separate area, a change to the cell
				' width also sets the label width, and the label keeps its resolved height.
				If Me.owningColumn.ColumnSet IsNot Nothing AndAlso Me.owningColumn.ColumnSet.SettingsResolved.HeadersInSeparateArea Then
					Dim sizeCell As New Size(newCellSize.Width, Me.owningColumn.SettingsResolved.PreferredLabelSize.Height)
					Me.PreferredLabelSize = sizeCell
				End If
			End If

		End Sub

#Region "Friend Methods"

		Friend Shared Function GetResolvedMinimumSize(ByVal layoutItem As ILayoutItem) As Size
			' Header items take the column's resolved minimum label size, and cell items take the
			' resolved minimum cell size. Any other item gets Size.Empty.
			Dim headerLayoutItem As HeaderLayoutItem = TryCast(layoutItem, HeaderLayoutItem)
			Dim cellLayoutItem As CellLayoutItem = TryCast(layoutItem, CellLayoutItem)
			If headerLayoutItem IsNot Nothing Then
				Return headerLayoutItem.OwningColumn.SettingsResolved.MinimumLabelSize
			ElseIf cellLayoutItem IsNot Nothing Then
				Return cellLayoutItem.OwningColumn.SettingsResolved.MinimumCellSize
			Else
				Return Size.Empty
			End If
		End Function

		Friend Shared Function GetResolvedInsets(ByVal layoutItem As ILayoutItem) As Infragistics.Win.Layout.Insets
			Dim layoutItemConstraint As IGridBagConstraint = TryCast(layoutItem, IGridBagConstraint)
			' When the item reports no insets, the shared zero insets are returned instead of
			' Nothing.
			Dim insets As Infragistics.Win.Layout.Insets = UltraTreeNodeLayoutInfo.emptyInsets
			If layoutItemConstraint.Insets IsNot Nothing Then
				insets = layoutItemConstraint.Insets
			End If

			Return insets
		End Function

#End Region ' Friend Methods

#End Region ' Methods

#Region "ILayoutItem Interface Implementation"

#Region "ILayoutItem.IsVisible"

		''' <summary>
		''' Visibility follows the owning column's resolved settings, so a column must be set.
		''' </summary>
		Private ReadOnly Property IsVisible() As Boolean Implements ILayoutItem.IsVisible
			Get
				Return Me.Column.SettingsResolved.Visible
			End Get
		End Property

#End Region ' ILayoutItem.IsVisible

#Region "ILayoutItem.PreferredSize"

		''' <summary>
		''' Returns empty, as the comment below explains. Sizes are supplied through the column's
		''' resolved settings instead.
		''' </summary>
		Private ReadOnly Property PreferredSize() As Size Implements ILayoutItem.PreferredSize
			Get
				' LayoutManager.ResolvePreferredAndMinimumSizes implementation requires that only one side's size
				' is provided and not both. Therefore always return empty for the preferred and minimum sizes.
				'
				Return Size.Empty
			End Get
		End Property

#End Region ' ILayoutItem.PreferredSize

#Region "ILayoutItem.MinimumSize"

		Private ReadOnly Property MinimumSize() As Size Implements ILayoutItem.MinimumSize
			Get
				' LayoutManager.ResolvePreferredAndMinimumSizes implementation requires that only one side's size
				' is provided and not both. Therefore always return empty for the preferred and minimum sizes.
				'
				Return Size.Empty
			End Get
		End Property

#End Region ' ILayoutItem.MinimumSize

#End Region ' ILayoutItem Interface Implementation

#Region "IGridBagConstraint Interface implementation"

		''' <summary>
		''' The anchor and fill are fixed and cannot be set through this object.
		''' </summary>
		Private ReadOnly Property IGridBagConstraint_Anchor() As AnchorType Implements IGridBagConstraint.Anchor
			Get
				Return AnchorType.Center
			End Get
		End Property


		Private ReadOnly Property IGridBagConstraint_Fill() As FillType Implements IGridBagConstraint.Fill
			Get
				Return FillType.Both
			End Get
		End Property

		''' <summary>
		''' CellInsets and LabelInsets are not used here. This constraint always reports zero
		''' insets.
		''' </summary>
		Private ReadOnly Property IGridBagConstraint_Insets() As Infragistics.Win.Layout.Insets Implements IGridBagConstraint.Insets
			Get
				Return emptyInsets
			End Get
		End Property

		''' <summary>
		''' Passes the raw value, not OriginXResolved, so the grid bag layout can receive -1
		''' (Relative) here.
		''' </summary>
		Private ReadOnly Property IGridBagConstraint_OriginX() As Integer Implements IGridBagConstraint.OriginX
			Get
				Return Me.OriginX
			End Get
		End Property


		Private ReadOnly Property IGridBagConstraint_OriginY() As Integer Implements IGridBagConstraint.OriginY
			Get
				Return Me.OriginY
			End Get
		End Property


		''' <summary>
		''' Passes the public getter, so an unset span reaches the layout as 2 rather than the
		''' computed span.
		''' </summary>
		Private ReadOnly Property IGridBagConstraint_SpanX() As Integer Implements IGridBagConstraint.SpanX
			Get
				Return Me.SpanX
			End Get
		End Property


		Private ReadOnly Property IGridBagConstraint_SpanY() As Integer Implements IGridBagConstraint.SpanY
			Get
				Return Me.SpanY
			End Get
		End Property


		Private ReadOnly Property IGridBagConstraint_WeightX() As Single Implements IGridBagConstraint.WeightX
			Get
				Return Me.WeightX
			End Get
		End Property


		Private ReadOnly Property IGridBagConstraint_WeightY() As Single Implements IGridBagConstraint.WeightY
			Get
				Return Me.WeightY
			End Get
		End Property

#End Region ' IGridBagConstraint Interface implementation

#Region "ISerializable Implementation"

		''' <summary>
		''' Writes only properties that differ from their defaults. The deserializing constructor
		''' resets everything first, so a missing entry is read back as the default.
		''' </summary>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			If Me.ShouldSerializeAllowCellSizing() Then
				Utils.SerializeProperty(info, "AllowCellSizing", Me.AllowCellSizing)
			End If

			If Me.ShouldSerializeAllowLabelSizing() Then
				Utils.SerializeProperty(info, "AllowLabelSizing", Me.AllowLabelSizing)
			End If

			If Me.ShouldSerializeCellInsets() Then
				Utils.SerializeProperty(info, "CellInsets", Me.CellInsets)
			End If

			If Me.ShouldSerializeLabelInsets() Then
				Utils.SerializeProperty(info, "LabelInsets", Me.LabelInsets)
			End If

			If Me.ShouldSerializeLabelPosition() Then
				Utils.SerializeProperty(info, "LabelPosition", Me.LabelPosition)
			End If

			If Me.ShouldSerializeLabelSpan() Then
				Utils.SerializeProperty(info, "LabelSpan", Me.LabelSpan)
			End If

			If Me.ShouldSerializeMinimumCellSize() Then
				Utils.SerializeProperty(info, "MinimumCellSize", Me.MinimumCellSize)
			End If

			If Me.ShouldSerializeMinimumLabelSize() Then
				Utils.SerializeProperty(info, "MinimumLabelSize", Me.MinimumLabelSize)
			End If

			If Me.ShouldSerializeOriginX() Then
				Utils.SerializeProperty(info, "OriginX", Me.OriginX)
			End If

			If Me.ShouldSerializeOriginY() Then
				Utils.SerializeProperty(info, "OriginY", Me.OriginY)
			End If


			If Me.ShouldSerializePreferredCellSize() Then
				Utils.SerializeProperty(info, "PreferredCellSize", Me.PreferredCellSize)
			End If

			If Me.ShouldSerializePreferredLabelSize() Then
				Utils.SerializeProperty(info, "PreferredLabelSize", Me.PreferredLabelSize)
			End If

			If Me.ShouldSerializeSpanX() Then
				Utils.SerializeProperty(info, "SpanX", Me.SpanX)
			End If

			If Me.ShouldSerializeSpanY() Then
				Utils.SerializeProperty(info, "SpanY", Me.SpanY)
			End If

			If Me.ShouldSerializeWeightX() Then
				Utils.SerializeProperty(info, "WeightX", Me.WeightX)
			End If

			If Me.ShouldSerializeWeightY() Then
				Utils.SerializeProperty(info, "WeightY", Me.WeightY)
			End If


			If Me.ShouldSerializeTag() Then
				Me.SerializeTag(info, TagSerializationName)
			End If

			' Called last, so an overriding GetObjectData can add its own entries after the
			' standard ones.
			Me.GetObjectData(info, context)
		End Sub

		''' <summary>
		''' Deserializing constructor. Fields are first set to their declared defaults and then
		''' Reset runs. Only the entries present in info are applied afterwards, so a property that
		''' was not serialized ends up at its default.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Reset all properties first
			'
			Me.owningColumn = Nothing
			Me._allowCellSizing = Infragistics.Win.LayoutSizing.Default
			Me._allowLabelSizing = Infragistics.Win.LayoutSizing.Default
			Me._cellInsets = Nothing
			Me._labelInsets = Nothing
			Me._labelPosition = NodeLayoutLabelPosition.Default
			Me._labelSpan = defaultLabelSpan
			Me._minimumCellSize = Size.Empty
			Me._minimumLabelSize = Size.Empty
			Me._originX = defaultOrigin
			Me._originY = defaultOrigin
			Me._preferredCellSize = Size.Empty
			Me._preferredLabelSize = Size.Empty
			' These match the field initializers, so a deserialized object starts from the same
			' state as a new one.
			Me._spanX = defaultSpan
			Me._spanY = defaultSpan
			Me._weightX = 0
			Me._weightY = 0

			Me.cachedLayoutPositionInfo = Nothing

			' Reset all properties that have values other than their defaults.
			'
			Me.Reset()

			' Set the correct property values
			'
			For Each entry As SerializationEntry In info
				' Values are written straight to the fields and bypass the setters. That means no
				' change notifications and no negative-size check on PreferredCellSize or
				' PreferredLabelSize. Entry names that are not listed here are ignored.
				Select Case entry.Name
					Case "AllowCellSizing"
						Me._allowCellSizing = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.LayoutSizing), Me._allowCellSizing), Infragistics.Win.LayoutSizing)

					Case "AllowLabelSizing"
						Me._allowLabelSizing = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.LayoutSizing), Me._allowLabelSizing), Infragistics.Win.LayoutSizing)

					Case "CellInsets"
						' Insets restored here are not yet hooked to SubObjectPropChangeHandler.
						' The handler is attached in IDeserializationCallback.OnDeserialization.
						Me._cellInsets = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.Layout.Insets), Me._cellInsets), Infragistics.Win.Layout.Insets)

					Case "LabelInsets"
						Me._labelInsets = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.Layout.Insets), Me._labelInsets), Infragistics.Win.Layout.Insets)

					Case "LabelPosition"
						Me._labelPosition = CType(Utils.DeserializeProperty(entry, GetType(NodeLayoutLabelPosition), Me._labelPosition), NodeLayoutLabelPosition)

					Case "LabelSpan"
						Me._labelSpan = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._labelSpan), Integer)

					Case "MinimumCellSize"
						Me._minimumCellSize = CType(Utils.DeserializeProperty(entry, GetType(Size), Me._minimumCellSize), Size)

					Case "MinimumLabelSize"
						Me._minimumLabelSize = CType(Utils.DeserializeProperty(entry, GetType(Size), Me._minimumLabelSize), Size)

					Case "OriginX"
						Me._originX = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._originX), Integer)

					Case "OriginY"
						Me._originY = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._originY), Integer)

					Case "PreferredCellSize"
						Me._preferredCellSize = CType(Utils.DeserializeProperty(entry, GetType(Size), Me._preferredCellSize), Size)

					Case "PreferredLabelSize"
						Me._preferredLabelSize = CType(Utils.DeserializeProperty(entry, GetType(Size), Me._preferredLabelSize), Size)

					Case "SpanX"
						Me._spanX = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._spanX), Integer)

					Case "SpanY"
						Me._spanY = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._spanY), Integer)

					Case "WeightX"
						Me._weightX = CType(Utils.DeserializeProperty(entry, GetType(Single), Me._weightX), Single)

					Case "WeightY"
						Me._weightY = CType(Utils.DeserializeProperty(entry, GetType(Single), Me._weightY), Single)


					' The Tag is read from info by its name, not from the current entry.
					Case TagSerializationName
						' Call DeserializeTag
						'
						Me.DeserializeTag(info, TagSerializationName)

				End Select
			Next

		End Sub

		''' <summary>
		''' Empty hook for derived classes to add their own serialization entries.
		''' </summary>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

		End Sub

		''' <summary>
		''' Empty hook for derived classes, called after the insets handlers are reattached.
		''' </summary>
		Protected Overridable Sub OnDeserialization()

		End Sub

		''' <summary>
		''' Runs after deserialization completes. Insets restored by the constructor are hooked
		''' here, so their later changes are forwarded like those of lazily created insets.
		''' </summary>
		Private Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
			If Nothing IsNot Me._cellInsets Then
				AddHandler Me._cellInsets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Nothing IsNot Me._labelInsets Then
				AddHandler Me._labelInsets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			' The overridable hook is called only after both handlers are attached.
			Me.OnDeserialization()
		End Sub

#End Region ' ISerializable Implementation

#Region "Overrides"

#Region "OnDispose"

		''' <summary>
		''' Called when the object is being disposed. 
		''' </summary>
		Protected Overrides Sub OnDispose()
			' The handler is removed and the field cleared after disposing. A later read of
			' CellInsets then creates and hooks a fresh instance rather than returning the
			' disposed one.
			If Nothing IsNot Me._cellInsets Then
				RemoveHandler Me._cellInsets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._cellInsets.Dispose()
				Me._cellInsets = Nothing
			End If

			If Nothing IsNot Me._labelInsets Then
				RemoveHandler Me._labelInsets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._labelInsets.Dispose()
				Me._labelInsets = Nothing
			End If
		End Sub

#End Region ' OnDispose

#End Region

	End Class

End Namespace
