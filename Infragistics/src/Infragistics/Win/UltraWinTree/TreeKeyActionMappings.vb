' Holds the tree's keyboard table: LoadDefaultMappings adds 41 TreeKeyActionMapping rows, and
' CreateActionStateMappingsCollection returns a separate list of ActionStateMapping entries that
' tie state conditions to actions with no key attached. Several rows share one key, so the state
' and modifier masks are what distinguish them. Item, GetEnumerator and CopyTo each call
' VerifyMappingsAreLoaded before touching the base list. Item and the nested enumerator's Current
' cast elements back to TreeKeyActionMapping. The class is compiled unconditionally.
#If True Then

#Region "Imports Statements"

Imports System
Imports System.ComponentModel

#End Region

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>
    ''' Relies on KeyActionMappingsBase for storage; this class supplies the tree's default rows,
    ''' its action-state list and typed access.
    ''' </summary>
    Public Class TreeKeyActionMappings
        Inherits KeyActionMappingsBase

#Region "Constructors"

        ''' <summary>
        ''' The 75 passed here is larger than the 41 rows LoadDefaultMappings adds.
        ''' </summary>
        Public Sub New()
            MyBase.New(75) ' Default list size
        End Sub 'New

#End Region 'Constructors

#Region "Methods"

#Region "Public Methods"

#Region "LoadDefaultMappings Method"

        ''' <summary>
        ''' Only appends through Add, in table order; nothing here clears the list, so rows already
        ''' present stay. Modifier masks separate parallel rows: Down alone passes the NextNode row,
        ''' while Ctrl+Down fails it because AltCtrl is disallowed, and it passes the
        ''' NextNodeNoSelect row, which requires Ctrl and disallows only Alt. Up, Home, End, PageUp
        ''' and PageDown pair the same way. Cut, Copy and Paste are reachable both by Ctrl with X, C
        ''' or V and by Shift+Delete, Ctrl+Insert and Shift+Insert.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()

            ' Each row gives the key, action, disallowed states, required states, disallowed
            ' modifiers and required modifiers. Worked case for plain Right outside edit mode:
            ' with NodeExpandable set, row one (NextNode) fails and the ExpandNode row passes.
            ' With NodeHasChildren set and NodeExpandable clear, row one passes and the Right
            ' NoAction row fails. With both clear, only that NoAction row passes. F2 is split by
            ' InEdit alone, because EnterEditMode disallows it and ExitEditModeAndSave requires
            ' it.
            For Each keyMapping As TreeKeyActionMapping In _
            New TreeKeyActionMapping() { _
                New TreeKeyActionMapping(Keys.Right, UltraTreeAction.NextNode, UltraTreeState.InEdit Or UltraTreeState.NodeExpandable, UltraTreeState.NodeHasChildren, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Left, UltraTreeAction.ParentNode, UltraTreeState.InEdit Or UltraTreeState.NodeExpanded, UltraTreeState.NodeChild, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Up, UltraTreeAction.PrevNode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Down, UltraTreeAction.NextNode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Home, UltraTreeAction.FirstNode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.End, UltraTreeAction.LastNode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Right, UltraTreeAction.ExpandNode, UltraTreeState.InEdit, UltraTreeState.NodeExpandable, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Left, UltraTreeAction.CollapseNode, UltraTreeState.InEdit, UltraTreeState.NodeExpanded, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.PageUp, UltraTreeAction.PageUp, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.PageDown, UltraTreeAction.PageDown, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Escape, UltraTreeAction.ExitEditMode, UltraTreeState.None, UltraTreeState.InEdit, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Enter, UltraTreeAction.ExitEditModeAndSave, UltraTreeState.None, UltraTreeState.InEdit, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.F2, UltraTreeAction.EnterEditMode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.F2, UltraTreeAction.ExitEditModeAndSave, UltraTreeState.None, UltraTreeState.InEdit, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Multiply, UltraTreeAction.ExpandAllNode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.All, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Add, UltraTreeAction.ExpandNode, UltraTreeState.InEdit, UltraTreeState.NodeExpandable, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Subtract, UltraTreeAction.CollapseNode, UltraTreeState.InEdit, UltraTreeState.NodeExpanded, SpecialKeys.Alt, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Back, UltraTreeAction.ParentNode, UltraTreeState.InEdit, UltraTreeState.NodeChild, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Space, UltraTreeAction.ToggleSelection, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Space, UltraTreeAction.ClearAllSelectedNodes, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Space, UltraTreeAction.SelectActiveNode, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Space, UltraTreeAction.ToggleCheckbox, UltraTreeState.InEdit, UltraTreeState.IsCheckbox, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Space, UltraTreeAction.CheckOptionButton, UltraTreeState.InEdit, UltraTreeState.IsOptionButton, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Delete, UltraTreeAction.DeleteNodes, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Right, UltraTreeAction.ExpandNode, UltraTreeState.InEdit, UltraTreeState.NodeExpandable, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Left, UltraTreeAction.CollapseNode, UltraTreeState.InEdit, UltraTreeState.NodeExpanded, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Up, UltraTreeAction.PrevNodeNoSelect, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Down, UltraTreeAction.NextNodeNoSelect, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Home, UltraTreeAction.FirstNodeNoSelect, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.End, UltraTreeAction.LastNodeNoSelect, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.PageUp, UltraTreeAction.PageUpNoSelect, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.PageDown, UltraTreeAction.PageDownNoSelect, UltraTreeState.InEdit, UltraTreeState.None, SpecialKeys.Alt, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.X, UltraTreeAction.Cut, UltraTreeState.InEdit, UltraTreeState.AllowCut, SpecialKeys.AltShift, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.C, UltraTreeAction.Copy, UltraTreeState.InEdit, UltraTreeState.AllowCopy, SpecialKeys.AltShift, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.V, UltraTreeAction.Paste, UltraTreeState.InEdit, UltraTreeState.AllowPaste, SpecialKeys.AltShift, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Delete, UltraTreeAction.Cut, UltraTreeState.InEdit, UltraTreeState.AllowCut, SpecialKeys.AltCtrl, SpecialKeys.Shift), _
                New TreeKeyActionMapping(Keys.Insert, UltraTreeAction.Copy, UltraTreeState.InEdit, UltraTreeState.AllowCopy, SpecialKeys.AltShift, SpecialKeys.Ctrl), _
                New TreeKeyActionMapping(Keys.Insert, UltraTreeAction.Paste, UltraTreeState.InEdit, UltraTreeState.AllowPaste, SpecialKeys.AltCtrl, SpecialKeys.Shift), _
                New TreeKeyActionMapping(Keys.Left, UltraTreeAction.NoAction, UltraTreeState.InEdit Or UltraTreeState.NodeChild Or UltraTreeState.NodeExpanded, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Right, UltraTreeAction.NoAction, UltraTreeState.InEdit Or UltraTreeState.NodeHasChildren, UltraTreeState.None, SpecialKeys.AltCtrl, SpecialKeys.None), _
                New TreeKeyActionMapping(Keys.Left, UltraTreeAction.ParentNode, UltraTreeState.InEdit Or UltraTreeState.NodeHasChildren, UltraTreeState.NodeChild Or UltraTreeState.NodeExpanded, SpecialKeys.AltCtrl, SpecialKeys.None)}
                ' Rows land in table order, and some keystrokes pass several rows at once. Plain
                ' Space outside edit mode, with IsCheckbox set and IsOptionButton clear, passes
                ' ClearAllSelectedNodes, SelectActiveNode and ToggleCheckbox alike.
                Me.Add(keyMapping)
            Next keyMapping

        End Sub 'LoadDefaultMappings

#End Region 'LoadDefaultMappings Method

#End Region 'Public Methods

#Region "Protected Methods"

#Region "CreateActionStateMappingsCollection Method"

        ''' <summary>
        ''' Builds a new list on each call, with 34 entries that restate state conditions per action
        ''' and carry no key or modifiers. An action can appear more than once: ExpandNode and
        ''' CollapseNode each appear three times with identical masks, and NextNode appears twice
        ''' with different ones.
        ''' </summary>
        Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection

            ' The two CLng values line up with the key rows' disallowed and required states; for
            ' example, ExitEditMode carries None then InEdit, as its Escape row does. Entries do
            ' not always copy their key row, though. The first NextNode and ParentNode entries
            ' drop InEdit from the first mask, and Cut, Copy and Paste put None there while their
            ' key rows disallow InEdit.
            Return New ActionStateMappingsCollection( _
            New ActionStateMapping() { _
                New ActionStateMapping(UltraTreeAction.NextNode, CLng(UltraTreeState.NodeExpandable), CLng(UltraTreeState.NodeHasChildren)), _
                New ActionStateMapping(UltraTreeAction.ParentNode, CLng(UltraTreeState.NodeExpanded), CLng(UltraTreeState.NodeChild)), _
                New ActionStateMapping(UltraTreeAction.PrevNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.NextNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.FirstNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.LastNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ExpandNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeExpandable)), _
                New ActionStateMapping(UltraTreeAction.CollapseNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeExpanded)), _
                New ActionStateMapping(UltraTreeAction.PageUp, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.PageDown, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ExitEditMode, CLng(UltraTreeState.None), CLng(UltraTreeState.InEdit)), _
                New ActionStateMapping(UltraTreeAction.ExitEditModeAndSave, CLng(UltraTreeState.None), CLng(UltraTreeState.InEdit)), _
                New ActionStateMapping(UltraTreeAction.EnterEditMode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ExpandAllNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ExpandNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeExpandable)), _
                New ActionStateMapping(UltraTreeAction.CollapseNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeExpanded)), _
                New ActionStateMapping(UltraTreeAction.ParentNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeChild)), _
                New ActionStateMapping(UltraTreeAction.ToggleSelection, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ClearAllSelectedNodes, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.SelectActiveNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ToggleCheckbox, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.IsCheckbox)), _
                New ActionStateMapping(UltraTreeAction.CheckOptionButton, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.IsOptionButton)), _
                New ActionStateMapping(UltraTreeAction.DeleteNodes, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.ExpandNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeExpandable)), _
                New ActionStateMapping(UltraTreeAction.CollapseNode, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.NodeExpanded)), _
                New ActionStateMapping(UltraTreeAction.PrevNodeNoSelect, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.NextNodeNoSelect, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.FirstNodeNoSelect, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.LastNodeNoSelect, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.PageUpNoSelect, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.PageDownNoSelect, CLng(UltraTreeState.InEdit), CLng(UltraTreeState.None)), _
                New ActionStateMapping(UltraTreeAction.Cut, CLng(UltraTreeState.None), CLng(UltraTreeState.AllowCut)), _
                New ActionStateMapping(UltraTreeAction.Copy, CLng(UltraTreeState.None), CLng(UltraTreeState.AllowCopy)), _
                New ActionStateMapping(UltraTreeAction.Paste, CLng(UltraTreeState.None), CLng(UltraTreeState.AllowPaste))})

        End Function

#End Region 'CreateActionStateMappingsCollection Method

#End Region 'Protected Methods

#End Region 'Methods

#Region "Properties/Indexers/Events"

#Region "Indexers"

#Region "Item Property"

        ''' <summary>
        ''' Getter and setter both call VerifyMappingsAreLoaded before indexing. The getter uses
        ''' DirectCast, which throws InvalidCastException for an element that is not a
        ''' TreeKeyActionMapping.
        ''' </summary>
        Default Public Overloads Property Item(ByVal index As Integer) As TreeKeyActionMapping
            Get
                Me.VerifyMappingsAreLoaded()

                Return DirectCast(Me.GetItem(index), TreeKeyActionMapping)
            End Get
            Set(ByVal value As TreeKeyActionMapping)
                Me.VerifyMappingsAreLoaded()

                ' Replaces the element at index in place through the base List; the only type
                ' check is this property's TreeKeyActionMapping parameter.
                MyBase.List(index) = value
            End Set
        End Property

#End Region 'Item Property

#End Region 'Indexers

#End Region 'Properties/Indexers/Events

#Region "Classes"

        ''' <summary>
        ''' Typed enumerator over a TreeKeyActionMappings; it adds only a typed Current to what
        ''' DisposableObjectEnumeratorBase provides.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True)> _
        Public Class TreeKeyActionMappingEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

#Region "Constructors"

            Public Sub New(ByVal mappings As TreeKeyActionMappings)
                MyBase.New(mappings)
            End Sub 'New

#End Region 'Constructors

#Region "Properties/Indexers/Events"

#Region "Current Property"

            ''' <summary>
            ''' Shadows rather than overrides, so code holding the enumerator as its base type sees
            ''' the untyped Current. DirectCast throws InvalidCastException for an element of
            ''' another type.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As TreeKeyActionMapping
                Get
                    Return DirectCast(MyBase.Current, TreeKeyActionMapping)
                End Get
            End Property

#End Region 'Current Property

#End Region 'Properties/Indexers/Events

        End Class

#End Region 'Classes

#Region "Methods"

#Region "Public Methods"

#Region "GetEnumerator Method"

        ''' <summary>
        ''' Overloads the base GetEnumerator with a typed result. The check runs once, when the
        ''' enumerator is created, and not on each step.
        ''' </summary>
        Public Overloads Function GetEnumerator() As TreeKeyActionMappings.TreeKeyActionMappingEnumerator

            Me.VerifyMappingsAreLoaded()

            Return New TreeKeyActionMappings.TreeKeyActionMappingEnumerator(Me)

        End Function 'GetEnumerator

#End Region 'GetEnumerator Method

#Region "CopyTo Method"

        ''' <summary>
        ''' Takes only a TreeKeyActionMapping array and runs the same check as the other accessors.
        ''' It then leaves the copying, including any bounds handling for array and index, to the
        ''' base CopyTo.
        ''' </summary>
        Public Overloads Sub CopyTo(ByVal array As TreeKeyActionMapping(), ByVal index As Integer)

            Me.VerifyMappingsAreLoaded()

            MyBase.CopyTo(array, index)

        End Sub 'CopyTo

#End Region 'CopyTo Method

#End Region 'Public Methods

#End Region 'Methods

    End Class

End Namespace

#End If
