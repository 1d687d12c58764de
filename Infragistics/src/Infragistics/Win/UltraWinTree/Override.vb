' Holds per-group node settings for a tree control, covering appearances, selection, label
' editing, sorting, spacing, clipboard permissions, embedded editors and column display, and
' reports changes through NotifyPropChange. Most settings share one pattern: a field with a
' "default" sentinel, a setter that stores and notifies only when the value changes, a
' ShouldSerialize test against the sentinel, and a Reset. Six appearance slots live in a lazily
' allocated holder array indexed by OverrideAppearanceIndex, and edits inside those holders or the
' column set come back through OnSubObjectPropChanged under the matching property ID. The owning
' tree must be attached through InitControl or InternalSetOwningControl before the selection
' strategy, the editor-control lookup by name or the column-set lookup by index can resolve.
' Binary serialization writes only non-default values, and the deserialization callback reattaches
' change handlers afterwards.
#Region "Namespaces"
Imports System
Imports System.Collections
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports System.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports Infragistics.Win.UltraWinTree.Design

#End Region

Namespace Infragistics.Win.UltraWinTree

   '''<summary>
   '''Used to specify general appearances and behaviors for groups of <see cref="Infragistics.Win.UltraWinTree.UltraTreeNode">nodes</see> in an <see cref="Infragistics.Win.UltraWinTree.UltraTree"></see>.
   '''</summary>
   <Serializable(), TypeConverter(GetType(Override.OverrideTypeConverter))> _
       Partial Public Class Override
      Inherits Infragistics.Shared.SubObjectBase
      Implements ISerializable, IDeserializationCallback


#Region "Private Variables"

      ''' <summary>
      ''' Six appearance slots, one per OverrideAppearanceIndex value. The array is allocated on
      ''' first use by AppearanceHolders and each slot is filled on demand by GetAppearance or
      ''' SetAppearance, so either the array itself or any single slot may be Nothing.
      ''' </summary>
      Private m_appearanceHolders() As Infragistics.Win.AppearanceHolder
      ''' <summary>
      ''' Owning tree, set by InitControl or InternalSetOwningControl and Nothing until then; the
      ''' selection strategy, appearance collection binding, editor control lookup and column set
      ''' lookup all read it.
      ''' </summary>
      Private treeControl As UltraTree

      Private m_borderStyleNode As Infragistics.Win.UIElementBorderStyle

      ' ItemHeight property
      Private m_itemHeight As Integer

      ' LabelEdit property
      Private m_labelEdit As DefaultableBoolean
      Private m_reserveCheckBoxSpace As DefaultableBoolean
      Private m_reserveImageSpace As DefaultableBoolean
      ' Sort property
      Private m_sort As Infragistics.Win.UltraWinTree.SortType
      Private m_nodeStyle As Infragistics.Win.UltraWinTree.NodeStyle
      ' Select Type
      Private m_selectType As Infragistics.Win.UltraWinTree.SelectType
      ''' <summary>
      ''' Strategy object built from m_selectType; cleared whenever the selection type changes and
      ''' rebuilt on the next SelectionStrategy read.
      ''' </summary>
      Private m_selectionStrategy As SelectionStrategyBase
      ' Image Size
      Private m_imageSize As System.Drawing.Size
      'Comparer for Sorting
      Private m_sortComparer As System.Collections.IComparer
      Private m_showExpansionIndicator As Infragistics.Win.UltraWinTree.ShowExpansionIndicator
      Private m_hotTracking As Infragistics.Win.DefaultableBoolean
      Private m_nodeDoubleClickAction As Infragistics.Win.UltraWinTree.NodeDoubleClickAction
      Private m_allowDelete As Infragistics.Win.DefaultableBoolean
      Private m_allowCut As Infragistics.Win.DefaultableBoolean
      Private m_allowCopy As Infragistics.Win.DefaultableBoolean
      Private m_allowPaste As Infragistics.Win.DefaultableBoolean
      Private m_allowAutoDragExpand As Infragistics.Win.UltraWinTree.AllowAutoDragExpand
      Private m_tipStyleNode As Infragistics.Win.UltraWinTree.TipStyleNode
      Private m_drawImageBackground As Infragistics.Win.DefaultableBoolean
      ''' <summary>
      ''' Explicit editor; when Nothing, EditorResolved falls back to the editor supplied by the
      ''' editor control.
      ''' </summary>
      Private m_editor As EmbeddableEditorBase
      Private m_editorControl As System.Windows.Forms.Control
      ''' <summary>
      ''' Name of an editor control still to be looked up in the tree's editor container. It is kept
      ''' until the EditorControl getter completes one search or the setter replaces the control,
      ''' and GetObjectData writes it when no control has been resolved yet.
      ''' </summary>
      Private editorControlName As String

      ''' <summary>
      ''' These spacing and label limits use -1 as "not set"; their setters reject anything below -1
      ''' and only values of 0 or more are serialized.
      ''' </summary>
      Private m_nodeSpacingBefore As Int32
      Private m_nodeSpacingAfter As Int32
      Private m_maxLabelWidth As Int32
      Private m_maxLabelHeight As Int32
      Private m_multiline As DefaultableBoolean
      Private m_useEditor As DefaultableBoolean
      Private m_showEditorButtons As ShowEditorButtons
      ''' <summary>
      ''' Column set in use; while it is referenced here this object's change handler is attached to
      ''' it.
      ''' </summary>
      Private m_columnSet As UltraTreeColumnSet
      ''' <summary>
      ''' Position of a column set in the tree's collection still to be resolved by the ColumnSet
      ''' getter; -1 means nothing is pending.
      ''' </summary>
      Private m_columnSetIndex As Int32
      Private m_showColumns As DefaultableBoolean

#End Region 'Private Variables

      '<summary>
      '  Returns or sets the border style for the node area of nodes.
      ' To customize the style for the content area, you use the <b>NodeBorderStyle</b> 
      'property of a control's Style object and assign it to the control's <see cref="UltraTree.Style"/> property. The <b>NodeBorderStyle</b> property of the Style object only 
      'takes effect when the control's Style property is set to one of the StyleLibrary.Style members.
      '</summary>
      <LocalizedDescription("LD_Override_P_BorderStyleNode"), LocalizedCategory("LC_Appearance")> _
      Public Property BorderStyleNode() As UIElementBorderStyle
         Get
            Return Me.m_borderStyleNode
         End Get
         Set(ByVal Value As UIElementBorderStyle)
            ' The range check sits inside the inequality test, so assigning the current value
            ' never throws and never raises a notification.
            If Value <> Me.m_borderStyleNode Then
               If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                  Throw New ArgumentException(SR.GetString("LE_ArgumentException_9"))
               End If

               Me.m_borderStyleNode = Value
               Me.NotifyPropChange(PropertyIds.BorderStyleNode, Nothing)
            End If
         End Set
      End Property

      ''' <summary>
      ''' Default is the "not set" sentinel, so only an explicitly chosen border style is persisted
      ''' or counted by the overall ShouldSerialize.
      ''' </summary>
      Public Function ShouldSerializeBorderStyleNode() As Boolean
         Return Me.m_borderStyleNode <> UIElementBorderStyle.Default
      End Function

      '<summary>
      '  Resets an object to its default property values
      '</summary>		
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetBorderStyleNode()
         ' Goes through the setter, so listeners are notified only when the style was not already
         ' Default.
         Me.BorderStyleNode = UIElementBorderStyle.Default
      End Sub

      '<summary>
      '  Returns or sets the height of nodes to a fixed value.  Setting to a value -1 autosizes the item height base on the font
      '</summary>		
      <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_Override_P_ItemHeight")> _
      Public Property ItemHeight() As Integer
         Get
            Return Me.m_itemHeight
         End Get

         Set(ByVal Value As Integer)
            ' No range check is made: any integer, including values below -1, is stored. -1 is
            ' what ResetItemHeight restores and what ShouldSerializeItemHeight treats as unset.
            If Value <> Me.m_itemHeight Then
               Me.m_itemHeight = Value

               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.ItemHeight, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerialize() As Boolean
         ' True as soon as any single setting differs from its default; OrElse stops at the first
         ' hit, and an Override with nothing customized returns False.
         Return Me.ShouldSerializeActiveNodeAppearance() _
         OrElse Me.ShouldSerializeAllowAutoDragExpand() _
         OrElse Me.ShouldSerializeAllowDelete() _
         OrElse Me.ShouldSerializeAllowCopy() _
         OrElse Me.ShouldSerializeAllowCut() _
         OrElse Me.ShouldSerializeAllowPaste() _
         OrElse Me.ShouldSerializeBorderStyleNode() _
         OrElse Me.ShouldSerializeEditorControl() _
         OrElse Me.ShouldSerializeExpandedNodeAppearance() _
         OrElse Me.ShouldSerializeHotTracking() _
         OrElse Me.ShouldSerializeHotTrackingNodeAppearance() _
         OrElse Me.ShouldSerializeImageSize() _
         OrElse Me.ShouldSerializeItemHeight() _
         OrElse Me.ShouldSerializeLabelEdit() _
         OrElse Me.ShouldSerializeLabelEditAppearance() _
         OrElse Me.ShouldSerializeDrawImageBackground() _
         OrElse Me.ShouldSerializeNodeAppearance() _
         OrElse Me.ShouldSerializeNodeDoubleClickAction() _
         OrElse Me.ShouldSerializeNodeSpacingAfter() _
         OrElse Me.ShouldSerializeNodeSpacingBefore() _
         OrElse Me.ShouldSerializeMaxLabelWidth() _
         OrElse Me.ShouldSerializeMaxLabelHeight() _
         OrElse Me.ShouldSerializeMultiline() _
         OrElse Me.ShouldSerializeShowEditorButtons() _
         OrElse Me.ShouldSerializeUseEditor() _
         OrElse Me.ShouldSerializeNodeStyle() _
         OrElse Me.ShouldSerializeReserveCheckBoxSpace() _
         OrElse Me.ShouldSerializeReserveImageSpace() _
         OrElse Me.ShouldSerializeSelectedNodeAppearance() _
         OrElse Me.ShouldSerializeSelectionType() _
         OrElse Me.ShouldSerializeShowExpansionIndicator() _
         OrElse Me.ShouldSerializeSort() _
         OrElse Me.ShouldSerializeSortComparer() _
         OrElse Me.ShouldSerializeTag() _
         OrElse Me.ShouldSerializeTipStyleNode() _
         OrElse Me.ShouldSerializeColumnSet() _
         OrElse Me.ShouldSerializeShowColumns()
      End Function


      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub Reset()
         ' Returns every setting to its default. Some of these resets go through property setters
         ' and raise change notifications when the value changes, while others assign fields
         ' directly and raise none.
         Me.ResetItemHeight()
         Me.ResetActiveNodeAppearance()
         Me.ResetExpandedNodeAppearance()
         Me.ResetHotTrackingNodeAppearance()
         Me.ResetNodeAppearance()
         Me.ResetSelectedNodeAppearance()
         ' ResetAppearances resets each filled slot and raises a notification per slot, then
         ' ResetAppearanceHolders resets them again without notifying. The holders stay allocated
         ' and keep their change handlers.
         Me.ResetAppearances()
         Me.ResetAppearanceHolders()
         Me.ResetSelectionType()
         Me.ResetNodeStyle()
         Me.ResetBorderStyleNode()
         Me.ResetImageSize()
         Me.ResetLabelEdit()
         Me.ResetReserveCheckBoxSpace()
         Me.ResetReserveImageSpace()
         Me.ResetSortComparer()
         Me.ResetShowExpansionIndicator()
         Me.ResetHotTracking()
         Me.ResetNodeDoubleClickAction()
         Me.ResetSort()
         Me.ResetAllowAutoDragExpand()
         Me.ResetTipStyleNode()
         Me.ResetDrawImageBackground()
         Me.ResetAllowDelete()
         Me.ResetAllowCopy()
         Me.ResetAllowCut()
         Me.ResetAllowPaste()

         ' Clearing Editor and EditorControl through their setters notifies on change, and the
         ' EditorControl setter also drops any pending editor control name.
         Me.ResetEditor()
         Me.ResetEditorControl()
         Me.ResetNodeSpacingAfter()
         Me.ResetNodeSpacingBefore()
         Me.ResetMaxLabelWidth()
         Me.ResetMaxLabelHeight()
         Me.ResetMultiline()
         Me.ResetShowEditorButtons()
         Me.ResetUseEditor()

         ' ResetColumnSet goes through the ColumnSet setter, which detaches the change handler
         ' from the old set and clears any pending column set index.
         Me.ResetColumnSet()
         Me.ResetShowColumns()

      End Sub

      '<exclude />
      Protected Overrides Sub OnDispose()
         ' Detaches this object's handler from every holder before resetting and dropping it, so a
         ' holder still referenced elsewhere no longer calls back into this object.
         If Not Me.m_appearanceHolders Is Nothing Then
            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing Then
                  RemoveHandler Me.m_appearanceHolders(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
                  Me.m_appearanceHolders(i).Reset()
                  Me.m_appearanceHolders(i) = Nothing
               End If
            Next
         End If

         ' The column set is detached and released here without being reset.
         If Not Me.m_columnSet Is Nothing Then
            RemoveHandler Me.m_columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.m_columnSet = Nothing
         End If

         ' Base cleanup runs last, after every sub-object link has been cut.
         MyBase.OnDispose()
      End Sub

      '<exclude />
      Public Overrides Function ToString() As String
         ' Returns empty text, so any display that converts this object to a string shows nothing.
         Return String.Empty
      End Function

      '<exclude />
      Protected Function ShouldSerializeAppearanceHolders() As Boolean
         ' True if any existing holder has something to persist; a Nothing array or empty slots
         ' count as nothing to save.
         If Not Me.m_appearanceHolders Is Nothing Then

            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing Then
                  If Me.m_appearanceHolders(i).ShouldSerialize() Then
                     Return True
                  End If
               End If
            Next
         End If

         Return False
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAppearanceHolders()
         ' Resets holders in place without raising any notification; the slots, their holders and
         ' their change handlers all remain.
         If Not Me.m_appearanceHolders Is Nothing Then
            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing Then
                  Me.m_appearanceHolders(i).Reset()
               End If
            Next
         End If
      End Sub

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAppearances()
         ' Each slot number is cast back to an OverrideAppearanceIndex so ResetAppearance can
         ' reset it and raise the generic Appearance notification; empty slots are skipped.
         If Not Me.m_appearanceHolders Is Nothing Then
            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing Then
                  Me.ResetAppearance(CType(i, Override.OverrideAppearanceIndex))
               End If
            Next
         End If
      End Sub

      '<exclude />
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Private ReadOnly Property AppearanceHolders() As Infragistics.Win.AppearanceHolder()
         Get
            ' Upper bound 5 gives six slots, 0 through 5, one for each OverrideAppearanceIndex
            ' value, matching NumOfAppearances (LastOverrideAppearanceIndex 5 plus 1).
            If Me.m_appearanceHolders Is Nothing Then
               Me.m_appearanceHolders = New AppearanceHolder(5) {}
            End If

            Return Me.m_appearanceHolders
         End Get
      End Property

      '<exclude />
      Friend Function Clone() As Override
         Dim clonedOverride As Override
         ' MemberwiseClone copies every field shallowly, so references such as the column set,
         ' editor, editor control, sort comparer and selection strategy remain shared with the
         ' source.
         clonedOverride = CType(Me.MemberwiseClone(), Override)

         ' SubObjectPropChanged, Control
         ' and Parent are reference pointers,
         ' so don't clone them. 
         ' Those reference pointers have been set by and need to be set by
         ' whatever's calling the Clone method

         ' other properties that aren't set by the constructor
         clonedOverride.m_itemHeight = Me.m_itemHeight
         clonedOverride.m_selectType = Me.m_selectType
         '
         ' clone the sub objects that hold the object's data
         '

         ' AppearanceHolders
         '
         If Not Me.m_appearanceHolders Is Nothing Then
            ' A new array of the same length is built so the copy owns its holders instead of
            ' sharing the source array; for example, a source with only slot 4 filled yields a
            ' copy with slot 4 cloned and the other five slots Nothing.
            clonedOverride.m_appearanceHolders = New AppearanceHolder(Me.m_appearanceHolders.Length - 1) {}

            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing Then
                  ' The cloned holders get no change handler and no collection binding here.
                  clonedOverride.m_appearanceHolders(i) = Me.m_appearanceHolders(i).Clone()
               Else
                  clonedOverride.m_appearanceHolders(i) = Nothing
               End If
            Next
         End If

         Return clonedOverride

      End Function

      ''' <summary>
      ''' Copies settings from another Override onto this one. Values assigned through property
      ''' setters are validated and raise notifications when they change, while the fields assigned
      ''' directly change silently.
      ''' </summary>
      Friend Sub CloneFrom(ByVal cloneOverride As Override)

         Me.AllowDelete = cloneOverride.AllowDelete
         Me.BorderStyleNode = cloneOverride.BorderStyleNode
         Me.HotTracking = cloneOverride.HotTracking
         Me.ImageSize = cloneOverride.ImageSize
         Me.ItemHeight = cloneOverride.ItemHeight
         Me.LabelEdit = cloneOverride.LabelEdit
         Me.NodeDoubleClickAction = cloneOverride.NodeDoubleClickAction
         Me.NodeStyle = cloneOverride.NodeStyle
         Me.ReserveCheckBoxSpace = cloneOverride.ReserveCheckBoxSpace
         Me.ReserveImageSpace = cloneOverride.ReserveImageSpace
         ' Reading SelectionStrategy on the source may build its strategy on demand, which needs
         ' the source's tree. The shared strategy survives only if the next line leaves
         ' SelectionType unchanged; if the type differs, the setter clears it so one is rebuilt
         ' for this object.
         Me.m_selectionStrategy = cloneOverride.SelectionStrategy
         Me.SelectionType = cloneOverride.SelectionType
         Me.ShowExpansionIndicator = cloneOverride.ShowExpansionIndicator
         Me.Sort = cloneOverride.Sort
         Me.Tag = cloneOverride.Tag
         Me.AllowAutoDragExpand = cloneOverride.AllowAutoDragExpand
         Me.DrawImageBackground = cloneOverride.DrawImageBackground
         Me.TipStyleNode = cloneOverride.TipStyleNode
         ' Editor, editor control and pending name are copied as references, so both Overrides
         ' point at the same editor objects.
         Me.m_editor = cloneOverride.m_editor
         Me.m_editorControl = cloneOverride.m_editorControl
         Me.editorControlName = cloneOverride.editorControlName
         Me.m_nodeSpacingAfter = cloneOverride.m_nodeSpacingAfter
         Me.m_nodeSpacingBefore = cloneOverride.m_nodeSpacingBefore
         Me.m_maxLabelWidth = cloneOverride.m_maxLabelWidth
         Me.m_maxLabelHeight = cloneOverride.m_maxLabelHeight
         Me.m_multiline = cloneOverride.m_multiline
         Me.m_showEditorButtons = cloneOverride.m_showEditorButtons
         Me.m_useEditor = cloneOverride.m_useEditor
         Me.m_allowCopy = cloneOverride.m_allowCopy
         Me.m_allowCut = cloneOverride.m_allowCut
         Me.m_allowPaste = cloneOverride.m_allowPaste
         ' AppearanceHolders
         '
         If Not cloneOverride.m_appearanceHolders Is Nothing Then
            ' As in Clone, the source holders are cloned into a new array sized like the source's
            ' and replace whatever this object held; if the source array is Nothing, this object's
            ' array is left untouched.
            Me.m_appearanceHolders = New AppearanceHolder(cloneOverride.m_appearanceHolders.Length - 1) {}

            Dim i As Int32
            For i = 0 To cloneOverride.m_appearanceHolders.Length - 1
               If Not cloneOverride.m_appearanceHolders(i) Is Nothing Then
                  Me.m_appearanceHolders(i) = cloneOverride.m_appearanceHolders(i).Clone()
                  AddHandler cloneOverride.m_appearanceHolders(i).Appearance.SubObjectPropChanged, cloneOverride.SubObjectPropChangeHandler
               Else
                  Me.m_appearanceHolders(i) = Nothing
               End If
            Next i
         End If
      End Sub

      ' HasAppearance
      Friend Function HasAppearance(ByVal index As OverrideAppearanceIndex) As Boolean
         ' True only when the array exists, the slot is filled and its holder reports an
         ' appearance; unlike GetAppearance this never creates anything.
         Return Not Me.m_appearanceHolders Is Nothing AndAlso _
             Not Me.m_appearanceHolders(CInt(index)) Is Nothing AndAlso _
             Me.m_appearanceHolders(CInt(index)).HasAppearance
      End Function

      '<exclude />
      Friend Function ShouldSerializeAppearance(ByVal index As OverrideAppearanceIndex) As Boolean
         ' HasAppearance is tested first so that GetAppearance, which creates holders on demand,
         ' is only reached for a slot that already has an appearance.
         Return Me.HasAppearance(index) AndAlso _
             Me.GetAppearance(index).ShouldSerialize()
      End Function

      '<exclude />
      Friend Sub ResetAppearance(ByVal index As OverrideAppearanceIndex)
         ' Only an existing holder is reset, and the generic Appearance ID is raised rather than
         ' the slot-specific ID that SetAppearance uses; an unused slot stays Nothing and raises
         ' nothing.
         If Not Me.m_appearanceHolders Is Nothing AndAlso _
             Not Me.m_appearanceHolders(CInt(index)) Is Nothing Then
            Me.m_appearanceHolders(CInt(index)).Reset()
            Me.NotifyPropChange(PropertyIds.Appearance)
         End If
      End Sub

      ' GetAppearance
      '
      Friend Function GetAppearance(ByVal index As OverrideAppearanceIndex) As AppearanceBase

         ' Create the AppearanceHolder on demand.
         '
         If Me.AppearanceHolders(CInt(index)) Is Nothing Then

            ' Reading AppearanceHolders on the line above allocates the array if needed, so the
            ' field can be indexed directly. The new holder gets the change handler so edits to
            ' its appearance reach OnSubObjectPropChanged.
            Me.m_appearanceHolders(CInt(index)) = New AppearanceHolder

            AddHandler Me.m_appearanceHolders(CInt(index)).SubObjectPropChanged, Me.SubObjectPropChangeHandler

         End If

         ' When the tree is known the holder is bound to the tree's appearance collection on every
         ' read, so a holder created before the tree was attached is bound the first time it is
         ' read afterwards.
         If Not Me.treeControl Is Nothing Then
            Me.m_appearanceHolders(CInt(index)).Collection = Me.treeControl.Appearances
         End If

         Return Me.AppearanceHolders(CInt(index)).Appearance
      End Function

      ' SetAppearance
      Private Sub SetAppearance(ByVal index As OverrideAppearanceIndex, ByVal appearance As AppearanceBase)
         ' Proceeds when the slot is empty, holds no appearance, or holds a different object;
         ' assigning the appearance already held changes nothing and raises no notification.
         If Me.AppearanceHolders(CInt(index)) Is Nothing OrElse _
             Not Me.AppearanceHolders(CInt(index)).HasAppearance OrElse _
             appearance IsNot Me.AppearanceHolders(CInt(index)).Appearance Then
            If Me.AppearanceHolders(CInt(index)) Is Nothing Then
               Me.m_appearanceHolders(CInt(index)) = New AppearanceHolder

               AddHandler Me.m_appearanceHolders(CInt(index)).SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If


            ' The tree's appearance collection is bound before the new appearance is assigned,
            ' using the same rule as GetAppearance.
            If Not Me.treeControl Is Nothing Then
               Me.m_appearanceHolders(CInt(index)).Collection = Me.treeControl.Appearances
            End If

            Me.AppearanceHolders(CInt(index)).Appearance = appearance

            ' Notifies with the slot's own ID from AppearancePropIds; for example, slot
            ' SelectedNode (4) raises SelectedNodeAppearance.
            Me.NotifyPropChange(AppearancePropIds(CInt(index)), Nothing)
         End If
      End Sub

      '<summary>
      '  Returns or sets an object that controls the appearance of each <see cref="Infragistics.Win.UltraWinTree.UltraTreeNode">tree node</see> under the mouse.
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      LocalizedDescription("LD_Override_P_ActiveNodeAppearance")> _
      Public Property ActiveNodeAppearance() As AppearanceBase
         Get
            ' Access through helper method
            '
            Return Me.GetAppearance(OverrideAppearanceIndex.ActiveNode)
         End Get
         Set(ByVal Value As AppearanceBase)
            ' Access through helper method
            '
            Me.SetAppearance(OverrideAppearanceIndex.ActiveNode, Value)
         End Set
      End Property

      ''' <summary>
      ''' Checks for an appearance without creating a holder, unlike reading ActiveNodeAppearance,
      ''' which fills the slot on demand.
      ''' </summary>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Data"), LocalizedDescription("LD_Override_P_HasActiveNodeAppearance")> _
      Public ReadOnly Property HasActiveNodeAppearance() As Boolean
         Get
            Return Me.HasAppearance(OverrideAppearanceIndex.ActiveNode)
         End Get
      End Property


      '<exclude />
      Public Function ShouldSerializeActiveNodeAppearance() As Boolean
         Return Me.ShouldSerializeAppearance(OverrideAppearanceIndex.ActiveNode)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetActiveNodeAppearance()
         Me.ResetAppearance(OverrideAppearanceIndex.ActiveNode)
      End Sub

      '<summary>
      '  Sets or returns the Appearance object used by the expanded nodes.
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      LocalizedDescription("LD_Override_P_ExpandedNodeAppearance")> _
      Public Property ExpandedNodeAppearance() As AppearanceBase
         Get
            ' Access through helper method
            '
            Return Me.GetAppearance(OverrideAppearanceIndex.ExpandedNode)
         End Get
         Set(ByVal Value As AppearanceBase)
            ' Access through helper method
            '
            Me.SetAppearance(OverrideAppearanceIndex.ExpandedNode, Value)
         End Set
      End Property

      ''' <summary>
      ''' Same test as HasActiveNodeAppearance for the ExpandedNode slot; nothing is allocated.
      ''' </summary>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
      LocalizedCategory("LC_Data"), LocalizedDescription("LD_Override_P_HasExpandedNodeAppearance")> _
      Public ReadOnly Property HasExpandedNodeAppearance() As Boolean
         Get
            Return Me.HasAppearance(OverrideAppearanceIndex.ExpandedNode)
         End Get
      End Property

      '<exclude />
      Public Function ShouldSerializeExpandedNodeAppearance() As Boolean
         Return Me.ShouldSerializeAppearance(OverrideAppearanceIndex.ExpandedNode)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetExpandedNodeAppearance()
         Me.ResetAppearance(OverrideAppearanceIndex.ExpandedNode)
      End Sub

      '<summary>
      '  Sets or returns the Appearance object used by the node currently tracked.
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      LocalizedDescription("LD_Override_P_HotTrackingNodeAppearance")> _
      Public Property HotTrackingNodeAppearance() As AppearanceBase
         Get
            ' Access through helper method
            '
            Return Me.GetAppearance(OverrideAppearanceIndex.HotTrackingNode)
         End Get
         Set(ByVal Value As AppearanceBase)
            ' Access through helper method
            '
            Me.SetAppearance(OverrideAppearanceIndex.HotTrackingNode, Value)
         End Set
      End Property

      ''' <summary>
      ''' Same test for the HotTrackingNode slot; nothing is allocated.
      ''' </summary>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
      LocalizedCategory("LC_Data"), LocalizedDescription("LD_Override_P_HasHotTrackingNodeAppearance")> _
      Public ReadOnly Property HasHotTrackingNodeAppearance() As Boolean
         Get
            Return Me.HasAppearance(OverrideAppearanceIndex.HotTrackingNode)
         End Get
      End Property

      '<exclude />
      Public Function ShouldSerializeHotTrackingNodeAppearance() As Boolean
         Return Me.ShouldSerializeAppearance(OverrideAppearanceIndex.HotTrackingNode)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetHotTrackingNodeAppearance()
         Me.ResetAppearance(OverrideAppearanceIndex.HotTrackingNode)
      End Sub

      '<summary>
      '  Sets or returns the Appearance object used by the selected nodes.
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      LocalizedDescription("LD_Override_P_SelectedNodeAppearance")> _
      Public Property SelectedNodeAppearance() As AppearanceBase
         Get
            ' Access through helper method
            '
            Return Me.GetAppearance(OverrideAppearanceIndex.SelectedNode)
         End Get
         Set(ByVal Value As AppearanceBase)
            ' Access through helper method
            '
            Me.SetAppearance(OverrideAppearanceIndex.SelectedNode, Value)
         End Set
      End Property

      ''' <summary>
      ''' Same test for the SelectedNode slot; nothing is allocated.
      ''' </summary>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
       LocalizedCategory("LC_Data"), LocalizedDescription("LD_Override_P_HasSelectedNodeAppearance")> _
       Public ReadOnly Property HasSelectedNodeAppearance() As Boolean
         Get
            Return Me.HasAppearance(OverrideAppearanceIndex.SelectedNode)
         End Get
      End Property

      '<exclude />
      Public Function ShouldSerializeSelectedNodeAppearance() As Boolean
         Return Me.ShouldSerializeAppearance(OverrideAppearanceIndex.SelectedNode)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetSelectedNodeAppearance()
         Me.ResetAppearance(OverrideAppearanceIndex.SelectedNode)
      End Sub


      '<summary>
      '  Sets or returns the Appearance object used by the non-selected, non-active, non-hot-tracked nodes.
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      LocalizedDescription("LD_Override_P_NodeAppearance")> _
      Public Property NodeAppearance() As AppearanceBase
         Get
            ' Access through helper method
            '
            Return Me.GetAppearance(OverrideAppearanceIndex.Node)
         End Get
         Set(ByVal Value As AppearanceBase)
            ' Access through helper method
            '
            Me.SetAppearance(OverrideAppearanceIndex.Node, Value)
         End Set
      End Property


      ''' <summary>
      ''' Same test for the Node slot; nothing is allocated.
      ''' </summary>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
      LocalizedCategory("LC_Data"), LocalizedDescription("LD_Override_P_HasNodeAppearance")> _
      Public ReadOnly Property HasNodeAppearance() As Boolean
         Get
            Return Me.HasAppearance(OverrideAppearanceIndex.Node)
         End Get
      End Property

      '<exclude />
      Public Function ShouldSerializeNodeAppearance() As Boolean
         Return Me.ShouldSerializeAppearance(OverrideAppearanceIndex.Node)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetNodeAppearance()
         Me.ResetAppearance(OverrideAppearanceIndex.Node)
      End Sub

      ''' <summary>
      '''  Sets or returns the Appearance object used by an active embeddable editor element associated with any nodes of the branch.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
      LocalizedDescription("LD_Override_P_LabelEditAppearance")> _
      Public Property LabelEditAppearance() As AppearanceBase
         Get
            ' Access through helper method
            '
            Return Me.GetAppearance(OverrideAppearanceIndex.LabelEdit)
         End Get
         Set(ByVal Value As AppearanceBase)
            ' Access through helper method
            '
            Me.SetAppearance(OverrideAppearanceIndex.LabelEdit, Value)
         End Set
      End Property

      ''' <summary>
      ''' Same test for the LabelEdit slot; nothing is allocated.
      ''' </summary>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
      LocalizedCategory("LC_Data"), LocalizedDescription("LD_Override_P_HasLabelEditAppearance")> _
      Public ReadOnly Property HasLabelEditAppearance() As Boolean
         Get
            Return Me.HasAppearance(OverrideAppearanceIndex.LabelEdit)
         End Get
      End Property

      '<exclude />
      Public Function ShouldSerializeLabelEditAppearance() As Boolean
         Return Me.ShouldSerializeAppearance(OverrideAppearanceIndex.LabelEdit)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetLabelEditAppearance()
         Me.ResetAppearance(OverrideAppearanceIndex.LabelEdit)
      End Sub

      '<exclude />
      Public Function ShouldSerializeItemHeight() As Boolean
         ' -1 is the auto-size sentinel; any other value, including 0, is persisted.
         Return (Me.m_itemHeight <> -1)
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetItemHeight()
         ' Goes through the setter, so listeners hear about it only if the height was something
         ' other than -1.
         Me.ItemHeight = -1
      End Sub

      '<summary>
      '  Returns or sets a value that determined the UltraTreeNodes.  When set to 'Single', 'SingleAutoDrag', 'Extended' or 'ExtendedAutoDrag' , the BackColor for nodes will be used when selected.
      '</summary>

      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_SelectionType")> _
        Public Property SelectionType() As Infragistics.Win.UltraWinTree.SelectType
         Get
            Return Me.m_selectType
         End Get
         Set(ByVal Value As Infragistics.Win.UltraWinTree.SelectType)
            ' Validation runs only on an actual change; Enum.IsDefined rejects a numeric value
            ' that matches no named SelectType member.
            If Value <> Me.m_selectType Then
               If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinTree.SelectType), Value) Then
                  Throw New ArgumentException(SR.GetString("LE_ArgumentException_10"))
               End If

               Me.m_selectType = Value
               ' Dropping the cached strategy makes SelectionStrategy build one for the new type
               ' on its next read.
               Me.m_selectionStrategy = Nothing

               Me.NotifyPropChange(PropertyIds.SelectType, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeSelectionType() As Boolean
         Return Me.m_selectType <> Infragistics.Win.UltraWinTree.SelectType.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetSelectionType()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_selectType = Infragistics.Win.UltraWinTree.SelectType.Default
         ' As in the setter, the cached strategy is dropped so it is built again for the new type.
         Me.m_selectionStrategy = Nothing
      End Sub

      '<exclude />
      Friend ReadOnly Property SelectionStrategy() As SelectionStrategyBase
         Get
            ' Builds the strategy lazily from the owning tree's selection manager, so the tree
            ' must be attached first. Default, or any type not listed below, leaves the cache
            ' Nothing; Nothing is then returned and the build is attempted again on each read.
            If m_selectionStrategy Is Nothing Then
               If Me.m_selectType = Infragistics.Win.UltraWinTree.SelectType.Extended Then
                  Me.m_selectionStrategy = New SelectionStrategyExtended(Me.treeControl.GetSelectionManagerInternal)
               ElseIf Me.m_selectType = Infragistics.Win.UltraWinTree.SelectType.Single Then
                  Me.m_selectionStrategy = New SelectionStrategySingle(Me.treeControl.GetSelectionManagerInternal)
               ElseIf Me.m_selectType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag Then
                  Me.m_selectionStrategy = New SelectionStrategySingleAutoDrag(Me.treeControl.GetSelectionManagerInternal)
               ElseIf Me.m_selectType = Infragistics.Win.UltraWinTree.SelectType.ExtendedAutoDrag Then
                  Me.m_selectionStrategy = New SelectionStrategyExtendedAutoDrag(Me.treeControl.GetSelectionManagerInternal)
               ElseIf Me.m_selectType = Infragistics.Win.UltraWinTree.SelectType.None Then
                  Me.m_selectionStrategy = New SelectionStrategyNone(Me.treeControl.GetSelectionManagerInternal)
               End If
            End If
            Return m_selectionStrategy
         End Get
      End Property

      '<exclude />
      Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
         ' Each setting is added under its property name only when its ShouldSerialize test
         ' passes, so values still at their defaults are absent from the stream.
         If Me.ShouldSerializeBorderStyleNode Then
            Utils.SerializeProperty(info, "BorderStyleNode", Me.BorderStyleNode)
         End If

         ' ImageSize
         If Me.ShouldSerializeImageSize Then
            Utils.SerializeProperty(info, "ImageSize", Me.ImageSize)
         End If

         ' ItemHeight
         '
         If Me.ShouldSerializeItemHeight Then
            ' Writes the field directly; -1 never reaches this point because
            ' ShouldSerializeItemHeight excludes it.
            Utils.SerializeProperty(info, "ItemHeight", Me.m_itemHeight)
         End If

         ' LabelEdit
         If Me.ShouldSerializeLabelEdit Then
            Utils.SerializeProperty(info, "LabelEdit", Me.LabelEdit)
         End If

         ' NodeStyle
         If Me.ShouldSerializeNodeStyle Then
            Utils.SerializeProperty(info, "NodeStyle", Me.NodeStyle)
         End If

         ' ReserveCheckBoxSpace
         If Me.ShouldSerializeReserveCheckBoxSpace Then
            Utils.SerializeProperty(info, "ReserveCheckBoxSpace", Me.ReserveCheckBoxSpace)
         End If

         If Me.ShouldSerializeReserveImageSpace Then
            Utils.SerializeProperty(info, "ReserveImageSpace", Me.ReserveImageSpace)
         End If

         ' SelectionType
         If Me.ShouldSerializeSelectionType Then
            Utils.SerializeProperty(info, "SelectionType", Me.SelectionType)
         End If

         ' Sort
         If Me.ShouldSerializeSort Then
            Utils.SerializeProperty(info, "Sort", Me.Sort)
         End If
         ' SortComparer  Ignored because Serialization



         ' Tag Property
         Me.SerializeTag(info)


         If Me.ShouldSerializeHotTracking Then
            Utils.SerializeProperty(info, "HotTracking", Me.HotTracking)
         End If

         If Me.ShouldSerializeAllowDelete Then
            Utils.SerializeProperty(info, "AllowDelete", Me.AllowDelete)
         End If

         If Me.ShouldSerializeAllowCopy Then
            ' Copy, cut and paste permissions are written from their fields rather than their
            ' properties; the stored values are identical.
            Utils.SerializeProperty(info, "AllowCopy", Me.m_allowCopy)
         End If

         If Me.ShouldSerializeAllowCut Then
            Utils.SerializeProperty(info, "AllowCut", Me.m_allowCut)
         End If

         If Me.ShouldSerializeAllowPaste Then
            Utils.SerializeProperty(info, "AllowPaste", Me.m_allowPaste)
         End If

         ' Holders are keyed by their slot number as text; for example, a customized SelectedNode
         ' appearance in slot 4 is stored under "4", while empty slots or slots with nothing to
         ' persist are skipped.
         If Not Me.m_appearanceHolders Is Nothing Then
            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing AndAlso Me.m_appearanceHolders(i).ShouldSerialize() Then
                  Utils.SerializeProperty(info, i.ToString(), Me.m_appearanceHolders(i))
               End If
            Next i
         End If

         If Me.ShouldSerializeAllowAutoDragExpand Then
            Utils.SerializeProperty(info, "AllowAutoDragExpand", Me.AllowAutoDragExpand)
         End If

         If Me.ShouldSerializeDrawImageBackground Then
            Utils.SerializeProperty(info, "DrawImageBackground", Me.DrawImageBackground)
         End If

         If Me.ShouldSerializeNodeDoubleClickAction Then
            Utils.SerializeProperty(info, "NodeDoubleClickAction", Me.NodeDoubleClickAction)
         End If

         If Me.ShouldSerializeShowExpansionIndicator Then
            Utils.SerializeProperty(info, "ShowExpansionIndicator", Me.ShowExpansionIndicator)
         End If

         If Me.ShouldSerializeTipStyleNode Then
            Utils.SerializeProperty(info, "TipStyleNode", Me.TipStyleNode)
         End If

         ' Reading EditorControl may first resolve a pending name. When a control is available its
         ' Name is stored; otherwise a still-pending name goes out under the same key, so an
         ' unresolved reference survives a save and reload.
         If Me.ShouldSerializeEditorControl Then
            Utils.SerializeProperty(info, "EditorControlName", Me.EditorControl.Name)
         ElseIf Not Me.editorControlName Is Nothing AndAlso Me.editorControlName.Length > 0 Then
            Utils.SerializeProperty(info, "EditorControlName", Me.editorControlName)
         End If

         If Me.ShouldSerializeNodeSpacingBefore Then
            Utils.SerializeProperty(info, "NodeSpacingBefore", Me.m_nodeSpacingBefore)
         End If

         If Me.ShouldSerializeNodeSpacingAfter Then
            Utils.SerializeProperty(info, "NodeSpacingAfter", Me.m_nodeSpacingAfter)
         End If

         If Me.ShouldSerializeMaxLabelWidth Then
            Utils.SerializeProperty(info, "MaxLabelWidth", Me.m_maxLabelWidth)
         End If

         If Me.ShouldSerializeMaxLabelHeight Then
            Utils.SerializeProperty(info, "MaxLabelHeight", Me.m_maxLabelHeight)
         End If

         If Me.ShouldSerializeMultiline Then
            Utils.SerializeProperty(info, "Multiline", Me.m_multiline)
         End If
         If Me.ShouldSerializeShowEditorButtons Then
            Utils.SerializeProperty(info, "ShowEditorButtons", Me.m_showEditorButtons)
         End If
         If Me.ShouldSerializeUseEditor Then
            Utils.SerializeProperty(info, "UseEditor", Me.m_useEditor)
         End If

         ' The whole column set object is written, gated on its own ShouldSerialize.
         If Me.ShouldSerializeColumnSet Then
            Utils.SerializeProperty(info, "ColumnSet", Me.m_columnSet)
         End If

         If Me.ShouldSerializeShowColumns Then
            Utils.SerializeProperty(info, "ShowColumns", Me.m_showColumns)
         End If

         ' The overridable hook runs last so a derived class can add its own entries after the
         ' base ones.
         Me.GetObjectData(info, context)


      End Sub

      '<exclude />
      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_NodeStyle")> _
      Public Property NodeStyle() As Infragistics.Win.UltraWinTree.NodeStyle
         Get
            Return Me.m_nodeStyle
         End Get
         Set(ByVal Value As Infragistics.Win.UltraWinTree.NodeStyle)
            ' Stored without an Enum.IsDefined check, unlike SelectionType or TipStyleNode.
            If Me.m_nodeStyle <> Value Then
               Me.m_nodeStyle = Value

               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.NodeStyle, Nothing)
            End If
         End Set
      End Property

      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeNodeStyle() As Boolean
         ' Default is the "not set" sentinel for node style.
         Return Me.m_nodeStyle <> Infragistics.Win.UltraWinTree.NodeStyle.Default
      End Function

      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetNodeStyle()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_nodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Default
      End Sub

      '<summary>
      '  Returns or sets the size of the tree node icons
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
      LocalizedDescription("LD_Override_P_ImageSize")> _
      Public Property ImageSize() As System.Drawing.Size
         Get
            Return Me.m_imageSize
         End Get
         Set(ByVal Value As System.Drawing.Size)
            ' Size equality compares both width and height, so changing either one notifies.
            If Value <> Me.m_imageSize Then
               Me.m_imageSize = Value

               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.ImageSize, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeImageSize() As Boolean
         ' -1 on both axes means not set; for example, Size(16, -1) is persisted because its width
         ' differs from -1.
         Return (m_imageSize.Height <> -1) OrElse (m_imageSize.Width <> -1)
      End Function

      ' LabelEdit property
      '<summary>
      '  Specifies whether node names for this element can be edited
      ' </summary>

      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_LabelEdit")> _
      Public Property LabelEdit() As Infragistics.Win.DefaultableBoolean
         Get
            Return Me.m_labelEdit
         End Get
         Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_labelEdit <> Value Then
               Me.m_labelEdit = Value
               Me.NotifyPropChange(PropertyIds.LabelEdit, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeLabelEdit() As Boolean
         ' Only True or False is persisted; Default means inherit.
         Return Me.m_labelEdit <> DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetLabelEdit()
         Me.m_labelEdit = DefaultableBoolean.Default
      End Sub

      '<summary>
      '  Returns or sets a value that determines whether space will be reserved for CheckBoxes
      ' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_Override_P_ReserveCheckBoxSpace")> _
       Public Property ReserveCheckBoxSpace() As Infragistics.Win.DefaultableBoolean
         Get
            Return Me.m_reserveCheckBoxSpace
         End Get

         Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_reserveCheckBoxSpace <> Value Then
               Me.m_reserveCheckBoxSpace = Value
               Me.NotifyPropChange(PropertyIds.ReserveCheckBoxSpace, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeReserveCheckBoxSpace() As Boolean
         Return Me.m_reserveCheckBoxSpace <> DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetReserveCheckBoxSpace()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_reserveCheckBoxSpace = DefaultableBoolean.Default
      End Sub

      Public Property DrawImageBackground() As DefaultableBoolean
         Get
            Return Me.m_drawImageBackground
         End Get
         Set(ByVal Value As DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_drawImageBackground <> Value Then
               Me.m_drawImageBackground = Value
               Me.NotifyPropChange(PropertyIds.DrawImageBackground, Nothing)
            End If
         End Set
      End Property

      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeDrawImageBackground() As Boolean
         ' Only an explicit True or False is persisted.
         Return Me.m_drawImageBackground <> Infragistics.Win.DefaultableBoolean.Default
      End Function

      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetDrawImageBackground()
         Me.m_drawImageBackground = Infragistics.Win.DefaultableBoolean.Default
      End Sub

      '<summary>
      '  Returns or sets a value that determines whether to reserve space to display node images.
      ' </summary>

      <LocalizedDescription("LD_Override_P_ReserveImageSpace"), LocalizedCategory("LC_Appearance")> _
      Public Property ReserveImageSpace() As Infragistics.Win.DefaultableBoolean
         Get
            Return Me.m_reserveImageSpace
         End Get
         Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_reserveImageSpace <> Value Then
               Me.m_reserveImageSpace = Value
               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.ReserveImageSpace, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
       Public Function ShouldSerializeReserveImageSpace() As Boolean
         Return Me.m_reserveImageSpace <> DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetReserveImageSpace()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_reserveImageSpace = DefaultableBoolean.Default
      End Sub

      '<summary>
      ' Returns or sets a value which determines how the root level nodes will be sorted
      ' The SortComparer property will determine how the string labels will be sorted 
      '<b>Note</b> All sorting is based on the string value of nodes.
      '</summary>

      <LocalizedDescription("LD_Override_P_Sort"), LocalizedCategory("LC_Behavior")> _
      Public Property Sort() As Infragistics.Win.UltraWinTree.SortType
         Get
            Return Me.m_sort
         End Get

         Set(ByVal Value As Infragistics.Win.UltraWinTree.SortType)
            ' Stored without validation; notifies only on change.
            If Me.m_sort <> Value Then
               Me.m_sort = Value

               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.Sort, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
       Public Function ShouldSerializeSort() As Boolean
         ' Reads the property, which returns the field unchanged.
         Return Me.Sort <> SortType.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetSort()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_sort = SortType.Default
      End Sub

      '<summary>
      '  Determines how the UltraTree will compare two nodes when sorting them.  
      ' </summary>
      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_SortComparer")> _
      Public Property SortComparer() As System.Collections.IComparer
         Get
            Return Me.m_sortComparer
         End Get
         Set(ByVal Value As System.Collections.IComparer)
            ' Compared by reference, so assigning a different comparer instance notifies even if
            ' it orders nodes identically.
            If Me.m_sortComparer IsNot Value Then

               Me.m_sortComparer = Value
               Me.NotifyPropChange(PropertyIds.SortComparer, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeSortComparer() As Boolean
         ' Any comparer counts as a customization for the overall ShouldSerialize test, although
         ' GetObjectData does not write it.
         Return Not Me.m_sortComparer Is Nothing
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetSortComparer()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_sortComparer = Nothing
      End Sub

      '<exclude/>
      Friend Sub InternalSetOwningControl(ByVal owningControl As UltraTree)
         ' Only stores the tree reference, unlike InitControl, which also binds appearance holders
         ' and the column set.
         Me.treeControl = owningControl
      End Sub

      '<exclude />
      Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

         ' Appearances
         '
         If Not Me.m_appearanceHolders Is Nothing Then
            ' Finds the slot whose root appearance raised the change and re-raises it under that
            ' slot's property ID with the original change nested. For example, a change in slot 2
            ' goes out as HotTrackingNodeAppearance, and the method returns at the first match.
            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing AndAlso _
                        Me.m_appearanceHolders(i).HasAppearance Then
                  If propChange.Source Is Me.m_appearanceHolders(i).RootAppearance Then
                     Me.NotifyPropChange(AppearancePropIds(i), propChange)
                     Return
                  End If
               End If
            Next
         End If

         ' Changes from the column set go out as ColumnSet; changes from any other source are not
         ' passed on.
         If propChange.Source Is Me.m_columnSet Then
            Me.NotifyPropChange(PropertyIds.ColumnSet, propChange)
         End If

      End Sub

      ''' <summary>
      ''' Attaches this Override to a tree: it stores the reference, binds existing holders to the
      ''' tree's appearance collection, and passes the tree to the column set when that set has no
      ''' control yet.
      ''' </summary>
      Friend Sub InitControl(ByVal treeControl As UltraTree)
         Me.treeControl = treeControl
         Me.InitAppearanceHolders()

         ' HasColumnSet may resolve a pending column set index through the ColumnSet getter before
         ' this check runs.
         If Me.HasColumnSet AndAlso Me.ColumnSet.Control Is Nothing Then
            Me.ColumnSet.InitControl(Me.treeControl)
         End If
      End Sub

      Friend Sub InitAppearanceHolders()
         ' Does nothing until both the holder array and the tree exist; slots filled later are
         ' bound by GetAppearance or SetAppearance instead.
         If Not Me.m_appearanceHolders Is Nothing AndAlso Not Me.treeControl Is Nothing Then
            Dim i As Int32
            For i = 0 To Me.m_appearanceHolders.Length - 1
               If Not Me.m_appearanceHolders(i) Is Nothing Then
                  Me.m_appearanceHolders(i).Collection = Me.treeControl.Appearances
               End If
            Next i
         End If
      End Sub

      '<summary>
      '  Returns or sets a value that determines when to display expansion indicators.
      ' </summary>
      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_ShowExpansionIndicator")> _
      Public Property ShowExpansionIndicator() As Infragistics.Win.UltraWinTree.ShowExpansionIndicator
         Get
            Return Me.m_showExpansionIndicator
         End Get
         Set(ByVal Value As Infragistics.Win.UltraWinTree.ShowExpansionIndicator)
            ' Stored without validation; notifies only on change.
            If Me.m_showExpansionIndicator <> Value Then
               Me.m_showExpansionIndicator = Value
               Me.NotifyPropChange(PropertyIds.ShowExpansionIndicator, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeShowExpansionIndicator() As Boolean
         Return Me.m_showExpansionIndicator <> Infragistics.Win.UltraWinTree.ShowExpansionIndicator.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetShowExpansionIndicator()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_showExpansionIndicator = Infragistics.Win.UltraWinTree.ShowExpansionIndicator.Default
      End Sub

      '<summary>
      '  Returns or sets whether the node should be highlighted when the mouse hovers over it.  When set to "True", the node will be highlighted.
      ' </summary>

      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_HotTracking")> _
      Public Property HotTracking() As Infragistics.Win.DefaultableBoolean
         Get
            Return Me.m_hotTracking
         End Get
         Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_hotTracking <> Value Then
               Me.m_hotTracking = Value
               Me.NotifyPropChange(PropertyIds.HotTracking, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeHotTracking() As Boolean
         Return Me.m_hotTracking <> DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetHotTracking()
         Me.m_hotTracking = DefaultableBoolean.Default
      End Sub

      '<summary>
      ' Controls how a node will behave when it is double-clicked. 
      '</summary>
      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_Override_P_NodeDoubleClickAction")> _
       Public Property NodeDoubleClickAction() As Infragistics.Win.UltraWinTree.NodeDoubleClickAction
         Get
            Return Me.m_nodeDoubleClickAction
         End Get
         Set(ByVal Value As Infragistics.Win.UltraWinTree.NodeDoubleClickAction)
            ' Compares through the property getter, which returns the same field.
            If Me.NodeDoubleClickAction <> Value Then
               Me.m_nodeDoubleClickAction = Value
               Me.NotifyPropChange(PropertyIds.NodeDoubleClickAction, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeNodeDoubleClickAction() As Boolean
         Return Me.NodeDoubleClickAction <> Infragistics.Win.UltraWinTree.NodeDoubleClickAction.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetNodeDoubleClickAction()
         Me.m_nodeDoubleClickAction = Infragistics.Win.UltraWinTree.NodeDoubleClickAction.Default
      End Sub

      '<summary>
      '  Returns or sets whether nodes can be deleted/remmed from the Override object.
      ' </summary>
      <LocalizedDescription("LD_Override_P_AllowDelete"), LocalizedCategory("LC_Behavior")> _
      Public Property AllowDelete() As Infragistics.Win.DefaultableBoolean
         Get
            Return Me.m_allowDelete
         End Get
         Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_allowDelete <> Value Then
               Me.m_allowDelete = Value
               Me.NotifyPropChange(PropertyIds.AllowDelete, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeAllowDelete() As Boolean
         Return Me.m_allowDelete <> Infragistics.Win.DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAllowDelete()
         Me.m_allowDelete = Infragistics.Win.DefaultableBoolean.Default
      End Sub

      '<summary>
      ' Returns or sets a <see cref="Infragistics.Win.UltraWinTree.AllowAutoDragExpand"/> value which determines whether auto drag expansions of nodes is supported.
      '</summary>

      <LocalizedDescription("LD_Override_P_AllowAutoDragExpand"), LocalizedCategory("LC_Behavior")> _
      Public Property AllowAutoDragExpand() As Infragistics.Win.UltraWinTree.AllowAutoDragExpand
         Get
            Return Me.m_allowAutoDragExpand
         End Get

         Set(ByVal Value As Infragistics.Win.UltraWinTree.AllowAutoDragExpand)
            ' Stored without validation; notifies only on change.
            If Me.m_allowAutoDragExpand <> Value Then
               Me.m_allowAutoDragExpand = Value

               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.AllowAutoDragExpand, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeAllowAutoDragExpand() As Boolean
         Return Me.m_allowAutoDragExpand <> Infragistics.Win.UltraWinTree.AllowAutoDragExpand.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAllowAutoDragExpand()
         Me.m_allowAutoDragExpand = Infragistics.Win.UltraWinTree.AllowAutoDragExpand.Default
      End Sub

      '<summary>
      ' Determines whether Tooltips should be displayed for resp. nodes.
      ' Note: If the node's text is truncated the ToolTip contains the full text.
      '</summary>
    <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_Override_P_TipStyleNode")> _
    Public Property TipStyleNode() As Infragistics.Win.UltraWinTree.TipStyleNode
         Get
            Return Me.m_tipStyleNode
         End Get
         Set(ByVal Value As Infragistics.Win.UltraWinTree.TipStyleNode)
            ' Validation runs only on an actual change; Enum.IsDefined rejects any numeric value
            ' not named in TipStyleNode.
            If Me.m_tipStyleNode <> Value Then
               If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinTree.TipStyleNode), Value) Then
                  Throw New ArgumentException(SR.GetString("LE_ArgumentException_11"))
               End If

               Me.m_tipStyleNode = Value

               ' Fire PropChange - dirties layout
               '
               Me.NotifyPropChange(PropertyIds.TipStyleNode, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerializeTipStyleNode() As Boolean
         ' Reads the property, which returns the field unchanged.
         Return Not Me.TipStyleNode = Infragistics.Win.UltraWinTree.TipStyleNode.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetTipStyleNode()
         Me.m_tipStyleNode = Infragistics.Win.UltraWinTree.TipStyleNode.Default
      End Sub

#Region "Infragistics Internal"

      '<exclude />
      Friend ReadOnly Property NumOfAppearances() As Int32
         Get
            ' LastOverrideAppearanceIndex 5 plus 1 gives 6, the number of appearance slots.
            Return Override.LastOverrideAppearanceIndex + 1
         End Get
      End Property

#End Region ' Infragistics Internal

      ''' <summary>
      ''' Highest slot number; it has to equal the last OverrideAppearanceIndex value (LabelEdit, 5)
      ''' and the upper bound used when the holder array is allocated.
      ''' </summary>
      Private Const LastOverrideAppearanceIndex As Int32 = 5

      '<exclude/>
      Friend Enum OverrideAppearanceIndex
         ''' <summary>
         ''' Values 0 through 5 index both m_appearanceHolders and AppearancePropIds, so the two
         ''' orders have to stay aligned.
         ''' </summary>
         ActiveNode
         ExpandedNode
         HotTrackingNode
         Node
         SelectedNode
         LabelEdit
      End Enum
      ''' <summary>
      ''' Same order as OverrideAppearanceIndex: position i holds the property ID raised when slot i
      ''' is assigned or changes internally.
      ''' </summary>
      Private Shared ReadOnly AppearancePropIds() As PropertyIds = _
          New PropertyIds() _
               {PropertyIds.ActiveNodeAppearance, _
                PropertyIds.ExpandedNodeAppearance, _
                PropertyIds.HotTrackingNodeAppearance, _
                PropertyIds.NodeAppearance, _
                PropertyIds.SelectedNodeAppearance, _
                PropertyIds.LabelEditAppearance}

      ''' <summary>
      ''' After deserialization, attaches this object's change handler to each restored holder and
      ''' to the column set, so edits inside them reach OnSubObjectPropChanged again.
      ''' </summary>
      Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
         If Me.m_appearanceHolders IsNot Nothing Then
            For Each appHolder As AppearanceHolder In m_appearanceHolders
               If appHolder IsNot Nothing Then
                  AddHandler appHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
               End If
            Next
         End If
         If Not Me.m_columnSet Is Nothing Then
            AddHandler m_columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            ' Passes whatever tree reference this object currently holds, which may be Nothing at
            ' this point.
            Me.m_columnSet.InitControl(Me.treeControl)
         End If
         ' Hook for derived classes, called after the handlers are attached.
         OnDeserialization(sender)
      End Sub

      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public Property Editor() As EmbeddableEditorBase
         Get
            Return Me.m_editor
         End Get
         Set(ByVal Value As EmbeddableEditorBase)
            ' Reference comparison; only a different instance stores and notifies.
            If Value IsNot Me.m_editor Then
               Me.m_editor = Value
               Me.NotifyPropChange(PropertyIds.Editor)
            End If
         End Set
      End Property

      <TypeConverter(GetType(EmbeddableEditorBase.EmbeddableEditorControlConverter)), _
        LocalizedDescription("LD_OverrideTypeConverter_P_EditorControl"), LocalizedCategory("LC_Behavior")> _
      Public Property EditorControl() As System.Windows.Forms.Control
         Get
            ' The lookup by name runs only when no control is held, a name is pending, and the
            ' tree exists and is neither initializing, disposing nor disposed; otherwise the field
            ' is returned as it is.
            If Me.m_editorControl Is Nothing AndAlso _
                Not Me.editorControlName Is Nothing AndAlso _
                Not Me.treeControl Is Nothing AndAlso _
                 Not treeControl.Initializing AndAlso _
                  Not treeControl.Disposing AndAlso _
                    Not treeControl.IsDisposed Then

               Try
                  Dim permission As System.Security.Permissions.UIPermission = _
                  New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)

                  ' Asserts UI permission for all windows so the container search can run under
                  ' restricted code access security. A SecurityException ends the attempt before
                  ' the name is cleared, so the name stays pending and the search is retried on
                  ' the next read.
                  permission.Assert()
                  Dim container As System.Windows.Forms.Control = Me.treeControl.EditorControlContainer
                  Dim foundControl As System.Windows.Forms.Control = Nothing
                  If Not container Is Nothing Then
                     ' Searches the tree's editor container for a control with the pending name;
                     ' with no container, nothing is found.
                     foundControl = Utilities.FindContainedControlByName(container, Me.editorControlName)
                  End If

                  ' A found control is accepted only if it provides an embeddable editor; a
                  ' control that does not, or no match at all, leaves the field Nothing.
                  If TypeOf (foundControl) Is IProvidesEmbeddableEditor Then
                     Me.m_editorControl = foundControl
                  End If
                  ' The name is cleared after one completed search whether or not it matched, so
                  ' later reads don't search again.
                  Me.editorControlName = Nothing
               Catch ex As System.Security.SecurityException
               End Try
            End If
            Return Me.m_editorControl
         End Get

         Set(ByVal Value As System.Windows.Forms.Control)
            If Value IsNot Me.m_editorControl Then
               ' Nothing is allowed and clears the editor control; any other control has to
               ' implement IProvidesEmbeddableEditor.
               If Value IsNot Nothing AndAlso _
                 Not TypeOf (Value) Is IProvidesEmbeddableEditor Then
                  Throw New ArgumentException(SR.GetString("LER_Exception_ControlMustImplementIProvidesEmbeddableEditor"))
               End If

               Me.m_editorControl = Value
               ' Clearing the pending name keeps a later getter call from replacing the control
               ' just assigned.
               Me.editorControlName = Nothing
               Me.NotifyPropChange(PropertyIds.EditorControl)
            End If
         End Set
      End Property
      '<exclude />
      Public Function ShouldSerializeEditorControl() As Boolean
         ' Reads the property, so this may trigger the name lookup; a pending but unresolved name
         ' makes this False, and GetObjectData then writes the name itself.
         Return Me.EditorControl IsNot Nothing
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetEditor()
         Me.Editor = Nothing
      End Sub

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetEditorControl()
         Me.EditorControl = Nothing
      End Sub

      '<exclude />
      Friend ReadOnly Property EditorResolved() As EmbeddableEditorBase
         Get
            ' An explicit Editor takes precedence; otherwise the editor supplied by EditorControl
            ' is used, and the result is Nothing when neither is available.
            If Not Me.m_editor Is Nothing Then
               Return Me.m_editor
            End If

            Dim ped As IProvidesEmbeddableEditor = TryCast(Me.EditorControl, IProvidesEmbeddableEditor)

            If Not ped Is Nothing Then
               Return ped.Editor
            End If

            Return Nothing
         End Get
      End Property

      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_OverrideTypeConverter_P_NodeSpacingBefore")> _
      Public Property NodeSpacingBefore() As Int32
         Get
            Return Me.m_nodeSpacingBefore
         End Get
         Set(ByVal Value As Int32)
            ' Compared first, so assigning the current value skips both the range check and the
            ' notification. For example, -1 clears the setting, 0 and above set it, and -2 throws
            ' ArgumentOutOfRangeException.
            If Value <> Me.m_nodeSpacingBefore Then
               If Value < -1 Then
                  Throw New ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_34"), CObj(Value), SR.GetString("LE_V3_Exception_35"))
               End If

               Me.m_nodeSpacingBefore = Value
               Me.NotifyPropChange(PropertyIds.NodeSpacingBefore)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerializeNodeSpacingBefore() As Boolean
         ' Tests >= 0; since the setter blocks anything below -1, this is the same as "not -1".
         Return Me.NodeSpacingBefore >= 0
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetNodeSpacingBefore()
         ' Goes through the setter, so listeners are notified only if the spacing was not already
         ' -1.
         Me.NodeSpacingBefore = -1
      End Sub

      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_OverrideTypeConverter_P_NodeSpacingAfter")> _
      Public Property NodeSpacingAfter() As Int32
         Get
            Return Me.m_nodeSpacingAfter
         End Get
         Set(ByVal Value As Int32)
            If Value <> Me.m_nodeSpacingAfter Then
               ' Same rule as NodeSpacingBefore: -1 clears, below -1 throws.
               If Value < -1 Then
                  Throw New ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_36"), CObj(Value), SR.GetString("LE_V3_Exception_35"))
               End If

               Me.m_nodeSpacingAfter = Value
               Me.NotifyPropChange(PropertyIds.NodeSpacingAfter)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerializeNodeSpacingAfter() As Boolean
         ' Only values of 0 or more are persisted.
         Return Me.NodeSpacingAfter >= 0
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetNodeSpacingAfter()
         Me.NodeSpacingAfter = -1
      End Sub

      ''' <summary>
      ''' Gets/sets the maximum height, in pixels, of a node's label.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_OverrideTypeConverter_P_MaxLabelHeight")> _
      Public Property MaxLabelHeight() As Int32
         Get
            Return Me.m_maxLabelHeight
         End Get
         Set(ByVal Value As Int32)
            If Value <> Me.m_maxLabelHeight Then
               ' Same rule as the spacing setters: -1 means no limit set, below -1 throws.
               If Value < -1 Then
                  Throw New ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_37"), CObj(Value), SR.GetString("LE_V3_Exception_35"))
               End If

               Me.m_maxLabelHeight = Value
               Me.NotifyPropChange(PropertyIds.MaxLabelHeight)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerializeMaxLabelHeight() As Boolean
         ' Only a limit of 0 or more is persisted.
         Return Me.MaxLabelHeight >= 0
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetMaxLabelHeight()
         Me.MaxLabelHeight = -1
      End Sub

      ''' <summary>
      ''' Gets/sets the maximum width, in pixels, of a node's label.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_OverrideTypeConverter_P_MaxLabelWidth")> _
      Public Property MaxLabelWidth() As Int32
         Get
            Return Me.m_maxLabelWidth
         End Get
         Set(ByVal Value As Int32)
            If Value <> Me.m_maxLabelWidth Then
               ' Same rule: -1 means no limit set, below -1 throws.
               If Value < -1 Then
                  Throw New ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_38"), CObj(Value), SR.GetString("LE_V3_Exception_35"))
               End If

               Me.m_maxLabelWidth = Value
               Me.NotifyPropChange(PropertyIds.MaxLabelWidth)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerializeMaxLabelWidth() As Boolean
         ' Only a limit of 0 or more is persisted.
         Return Me.MaxLabelWidth >= 0
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetMaxLabelWidth()
         Me.MaxLabelWidth = -1
      End Sub

      ''' <summary>
      ''' Indicats whether word-wrap should be used with a node's label.
      ''' </summary>
      <LocalizedCategory("LC_Appearance"), _
       LocalizedDescription("LD_OverrideTypeConverter_P_Multiline")> _
      Public Property Multiline() As DefaultableBoolean
         Get
            Return Me.m_multiline
         End Get
         Set(ByVal Value As DefaultableBoolean)
            If Value <> Me.m_multiline Then
               ' Enum.IsDefined rejects numeric values that match none of DefaultableBoolean's
               ' named members.
               If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                  Throw New ArgumentException(SR.GetString("LE_V3_Exception_39"))
               End If

               Me.m_multiline = Value
               Me.NotifyPropChange(PropertyIds.Multiline)
            End If
         End Set
      End Property

      '<exclude />
      Public Function ShouldSerializeMultiline() As Boolean
         Return Me.m_multiline <> DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetMultiline()
         ' Goes through the setter, so listeners are notified only on an actual change.
         Me.Multiline = DefaultableBoolean.Default
      End Sub

      ''' <summary>
      ''' Indicates whether buttons should be displayed with inplace-editors.
      ''' </summary>
      <LocalizedCategory("LC_Behavior"), _
       LocalizedDescription("LD_OverrideTypeConverter_P_ShowEditorButtons")> _
      Public Property ShowEditorButtons() As Infragistics.Win.UltraWinTree.ShowEditorButtons
         Get
            Return Me.m_showEditorButtons
         End Get

         Set(ByVal Value As Infragistics.Win.UltraWinTree.ShowEditorButtons)
            If Value <> Me.m_showEditorButtons Then
               ' Enum.IsDefined rejects numeric values that match none of ShowEditorButtons' named
               ' members.
               If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinTree.ShowEditorButtons), Value) Then
                  Throw New ArgumentException(SR.GetString("LE_V3_Exception_40"))
               End If

               Me.m_showEditorButtons = Value
               Me.NotifyPropChange(PropertyIds.ShowEditorButtons)
            End If
         End Set
      End Property

      '<exclude />
      Function ShouldSerializeShowEditorButtons() As Boolean
         Return Me.m_showEditorButtons <> Infragistics.Win.UltraWinTree.ShowEditorButtons.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetShowEditorButtons()
         ' Goes through the setter, so listeners are notified only on an actual change.
         Me.ShowEditorButtons = Infragistics.Win.UltraWinTree.ShowEditorButtons.Default
      End Sub

      ''' <summary>
      ''' Indicates whether an inplace-editor should be used with the node.
      ''' </summary>
      <LocalizedDescription("LD_OverrideTypeConverter_P_UseEditor"), _
       LocalizedCategory("LC_Behavior")> _
      Public Property UseEditor() As DefaultableBoolean
         Get
            Return Me.m_useEditor
         End Get
         Set(ByVal Value As DefaultableBoolean)
            If Value <> Me.m_useEditor Then
               ' Enum.IsDefined rejects numeric values that match none of DefaultableBoolean's
               ' named members.
               If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                  Throw New ArgumentException(SR.GetString("LE_V3_Exception_41"))
               End If

               Me.m_useEditor = Value
               Me.NotifyPropChange(PropertyIds.UseEditor)
            End If
         End Set
      End Property

      '<exclude />
      Function ShouldSerializeUseEditor() As Boolean
         Return Me.m_useEditor <> DefaultableBoolean.Default
      End Function

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetUseEditor()
         Me.UseEditor = DefaultableBoolean.Default
      End Sub

      '<summary>
      ' Determines whether copy operations are permitted on the specified node.
      ' When AllowCopy is set to True, the copy capability in drag and drop operations is enabled.
      ' The UltraTree object exposes a built-in ContextMenu control that can be easily customized to expose Cut, Copy, and Paste operations, and invokes them automatically at runtime when the corresponding permission has been set on the object.
      ' If the UltraTree is not displaying a context menu, the developer can implement custom key-down and mouse-click event handlers, and invoke the Cut, Copy, and Paste methods as required.
      '</summary>
      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_OverrideTypeConverter_P_AllowCopy")> _
      Public Property AllowCopy() As DefaultableBoolean
         Get
            Return Me.m_allowCopy
         End Get
         Set(ByVal Value As DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_allowCopy <> Value Then
               Me.m_allowCopy = Value
               Me.NotifyPropChange(PropertyIds.AllowCopy, Nothing)
            End If
         End Set
      End Property

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeAllowCopy() As Boolean
         Return Me.m_allowCopy <> Infragistics.Win.DefaultableBoolean.Default
      End Function

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAllowCopy()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_allowCopy = Infragistics.Win.DefaultableBoolean.Default
      End Sub

      '<summary>
      ' Determines whether cut operations are permitted on the specified node.
      ' When AllowCut is set to True, the cut capability in drag and drop operations is enabled.
      ' The UltraTree object exposes a built-in ContextMenu control that can be easily customized to expose Cut, Copy, and Paste operations, and invokes them automatically at runtime when the corresponding permission has been set on the object.
      ' If the UltraTree is not displaying a context menu, the developer can implement custom key-down and mouse-click event handlers, and invoke the Cut, Copy, and Paste methods as required.
      '</summary>
      <LocalizedCategory("LC_Behavior"), _
      LocalizedDescription("LD_OverrideTypeConverter_P_AllowCut")> _
      Public Property AllowCut() As DefaultableBoolean
         Get
            Return Me.m_allowCut
         End Get

         Set(ByVal Value As DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_allowCut <> Value Then
               Me.m_allowCut = Value
               Me.NotifyPropChange(PropertyIds.AllowCut, Nothing)
            End If
         End Set
      End Property

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeAllowCut() As Boolean
         Return Me.m_allowCut <> Infragistics.Win.DefaultableBoolean.Default
      End Function

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAllowCut()
         Me.m_allowCut = Infragistics.Win.DefaultableBoolean.Default
      End Sub

      '<summary>
      ' Determines whether paste operations are permitted on the specified node.
      ' When AllowPaste is set to True, the paste capability in drag and drop operations is enabled.
      ' The UltraTree object exposes a built-in ContextMenu control that can be easily customized to expose Cut, Copy, and Paste operations, and invokes them automatically at runtime when the corresponding permission has been set on the object.
      ' If the UltraTree is not displaying a context menu, the developer can implement custom key-down and mouse-click event handlers, and invoke the Cut, Copy, and Paste methods as required.
      '</summary>
      <LocalizedDescription("LD_OverrideTypeConverter_P_AllowPaste"), LocalizedCategory("LC_Behavior")> _
      Public Property AllowPaste() As DefaultableBoolean
         Get
            Return Me.m_allowPaste
         End Get

         Set(ByVal Value As DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_allowPaste <> Value Then
               Me.m_allowPaste = Value
               Me.NotifyPropChange(PropertyIds.AllowPaste, Nothing)
            End If
         End Set
      End Property

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
         Public Function ShouldSerializeAllowPaste() As Boolean
         Return Me.m_allowPaste <> Infragistics.Win.DefaultableBoolean.Default
      End Function

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetAllowPaste()
         Me.m_allowPaste = Infragistics.Win.DefaultableBoolean.Default
      End Sub

     ''' <summary>
     ''' Empty overridable hook called at the end of ISerializable.GetObjectData so derived classes
     ''' can add their own values.
     ''' </summary>
     Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

      End Sub


      ''' <summary>
      ''' Empty overridable hook called at the end of the deserialization callback, after change
      ''' handlers are attached.
      ''' </summary>
      Protected Overridable Sub OnDeserialization(ByVal sender As Object)

      End Sub

      ''' <summary>
      ''' Exposes the owning tree; Nothing until one is attached.
      ''' </summary>
      Friend ReadOnly Property Control() As UltraTree
         Get
            Return Me.treeControl
         End Get
      End Property

      ''' <summary>
      ''' Returns or sets the <see cref="Infragistics.Win.UltraWinTree.UltraTreeColumnSet"/> reference.
      ''' </summary>
      <EditorAttribute(GetType(Infragistics.Win.UltraWinTree.Design.UltraTreeColumnSetTypeEditor), GetType(UITypeEditor)), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
      Public Property ColumnSet() As UltraTreeColumnSet
         Get
            ' A pending index is resolved only once the tree exists; an index in range picks that
            ' set, so for example 2 with three sets picks the third.
            If Me.m_columnSetIndex <> -1 AndAlso Not Me.treeControl Is Nothing Then
               ' HasColumnSets is checked first so the ColumnSets collection is not reached when
               ' the tree has none; in that case the index stays pending.
               Dim columnSets As ColumnSetsCollection = If(Me.treeControl IsNot Nothing AndAlso Me.treeControl.ColumnSettings.HasColumnSets, Me.treeControl.ColumnSettings.ColumnSets, Nothing)

               If Not columnSets Is Nothing Then
                  If Me.m_columnSetIndex >= 0 AndAlso Me.m_columnSetIndex < columnSets.Count Then
                     Me.m_columnSet = columnSets(Me.m_columnSetIndex)
                  End If
                  ' Once column sets exist the index is cleared even if it was out of range,
                  ' leaving m_columnSet unchanged.
                  Me.m_columnSetIndex = -1
               End If
            End If

            ' Gives a set that has no control yet the current tree reference, which may still be
            ' Nothing.
            If Not Me.m_columnSet Is Nothing AndAlso Me.m_columnSet.Control Is Nothing Then
               Me.m_columnSet.InitControl(Me.treeControl)
            End If

            Return Me.m_columnSet
         End Get
         Set(ByVal Value As UltraTreeColumnSet)
            ' The handler moves from the old set to the new one, so only the current set reports
            ' into OnSubObjectPropChanged.
            If Not Value Is Me.m_columnSet Then
               If Not Me.m_columnSet Is Nothing Then
                  RemoveHandler Me.m_columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
               End If
               Me.m_columnSet = Value
               If Not Me.m_columnSet Is Nothing Then
                  If Not Me.treeControl Is Nothing Then
                     Me.m_columnSet.InitControl(Me.treeControl)
                  End If
                  AddHandler Me.m_columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
               End If
               ' Clearing the pending index keeps the getter from later replacing the set just
               ' assigned.
               Me.m_columnSetIndex = -1
               Me.NotifyPropChange(PropertyIds.ColumnSet)
            End If
         End Set
      End Property

      Friend ReadOnly Property HasColumnSet() As Boolean
         Get
            ' With a pending index, reading ColumnSet resolves it first; otherwise the field is
            ' used directly. In both cases the set also has to report something worth serializing.
            If Me.m_columnSetIndex >= 0 Then
               Return (Not Me.ColumnSet Is Nothing AndAlso Me.ShouldSerializeColumnSet)
            Else
               Return (Not Me.m_columnSet Is Nothing AndAlso Me.ShouldSerializeColumnSet)
            End If
         End Get
      End Property

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Protected Function ShouldSerializeColumnSet() As Boolean
         ' True only for a set that has something to persist.
         Return Not Me.m_columnSet Is Nothing AndAlso Me.m_columnSet.ShouldSerialize
      End Function

      ''' <exclude/>
      Public Sub ResetColumnSet()
         Me.ColumnSet = Nothing
      End Sub

      ''' <exclude/>
      <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), EditorBrowsable(EditorBrowsableState.Advanced)> _
      Public Property ColumnSetIndex() As Int32
         Get
            ' With a resolved set and a tree, the index is computed from the tree's collection on
            ' each read, so it follows later reordering; otherwise the pending value, -1 when
            ' none, is returned.
            If Not Me.m_columnSet Is Nothing AndAlso Not Me.treeControl Is Nothing Then
               Return Me.treeControl.ColumnSettings.ColumnSets.IndexOf(CType(Me.m_columnSet, IKeyedSubObject))
            End If

            Return Me.m_columnSetIndex
         End Get
         Set(ByVal Value As Int32)
            ' Stored without a range check or notification; the next ColumnSet read with column
            ' sets available resolves it and replaces the current set when in range.
            Me.m_columnSetIndex = Value
         End Set
      End Property

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Advanced), _
       Browsable(False)> _
      Protected Function ShouldSerializeColumnSetIndex() As Boolean
         ' Only a non-negative position is persisted, so the column set reference is saved by its
         ' place in the tree's collection.
         Return Me.ColumnSetIndex >= 0
      End Function

      ''' <summary>
      ''' ShowColumns Property
      ''' </summary>
      <LocalizedDescription("LD_P_Override_ShowColumns"), _
      LocalizedCategory("LC_Behavior")> _
      Public Property ShowColumns() As DefaultableBoolean
         Get
            Return Me.m_showColumns
         End Get

         Set(ByVal Value As DefaultableBoolean)
            ' Stored without validation; notifies only on change.
            If Me.m_showColumns <> Value Then
               Me.m_showColumns = Value
               Me.NotifyPropChange(PropertyIds.ShowColumns, Nothing)
            End If
         End Set
      End Property

      '<exclude />
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Function ShouldSerializeShowColumns() As Boolean
         Return Me.m_showColumns <> DefaultableBoolean.Default
      End Function

      '<exclude/>
      <EditorBrowsable(EditorBrowsableState.Never)> _
      Public Sub ResetShowColumns()
         ' Assigns the field directly, so no change notification is raised here.
         Me.m_showColumns = DefaultableBoolean.Default
      End Sub
      ''' <summary>
      ''' Lets designer code generation recreate an Override: conversion to InstanceDescriptor is
      ''' advertised and produced from a parameterless constructor, while other conversions go to
      ''' ExpandableObjectConverter.
      ''' </summary>
      Public NotInheritable Class OverrideTypeConverter
         Inherits ExpandableObjectConverter

         Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            ' InstanceDescriptor is always reported as convertible, even though ConvertTo may
            ' still fall back to the base converter.
            If destinationType Is GetType(InstanceDescriptor) Then
               Return True
            End If

            Return MyBase.CanConvertTo(context, destinationType)

         End Function

         ''' <summary>
         ''' A Nothing destination type throws before anything else is checked.
         ''' </summary>
         Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is Nothing Then
               Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_12"))
            End If

            ' value.GetType() is used, so a derived Override is described by its own constructor
            ' rather than this class's.
            If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf (value) Is Infragistics.Win.UltraWinTree.Override Then
               Dim styleProperty As Infragistics.Win.UltraWinTree.Override = DirectCast(value, Infragistics.Win.UltraWinTree.Override)
               Dim ciType As Type = value.GetType()

               Dim ci As ConstructorInfo
               Dim args() As Type = {}
               ' An empty type array asks GetConstructor for a public instance constructor that
               ' takes no parameters.
               ci = ciType.GetConstructor(args)

               If Not ci Is Nothing Then
                  ' The False flag marks the descriptor as incomplete, so property values are
                  ' written separately after construction; without such a constructor, conversion
                  ' falls through to the base converter below.
                  Return New InstanceDescriptor(ci, New Object() {}, False)
               End If
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
         End Function
      End Class


   End Class
End Namespace
