' Stand-in parts of the control vendor's core classes (Infragistics.Shared, Infragistics.Win; the rest is
' stubs/Infragistics/*.vb and Common) that only the tree's files use: the hooks they override and the design-time
' editor of keyed collections. Written from UltraWinTree's callers; compiled with the Tree family.
Imports System.ComponentModel

Namespace Infragistics.Shared

    Partial Public MustInherit Class KeyedSubObjectsCollectionBase

        ''' <summary>Whether more than one item may have an empty key.</summary>
        Protected Overridable ReadOnly Property AllowMultipleEmptyKeys() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>The design-time editor of a keyed collection.</summary>
        Public Class KeyedSubObjectsCollectionEditor
            Inherits System.ComponentModel.Design.CollectionEditor

            Public Sub New(ByVal type As Type)
                MyBase.New(type)
            End Sub
        End Class

    End Class

End Namespace

Namespace Infragistics.Win

    Partial Public MustInherit Class AdjustableUIElement

        ''' <summary>Whether a mouse press on the element starts an adjustment; yes by default.</summary>
        Protected Overridable Function CanStartAdjustment(ByVal e As MouseEventArgs) As Boolean
            Return True
        End Function

    End Class

    Partial Public MustInherit Class ControlUIElementBase

        ''' <summary>Called when the control's font changes: the element is laid out again.</summary>
        Protected Overridable Sub OnFontChanged()
            Me.DirtyChildElements()
        End Sub

        ''' <summary>Called when an ink provider registers or unregisters.</summary>
        Protected Overridable Sub OnInkProviderRegistrationChanged(ByVal inkProvider As IInkProvider, ByVal inkProviderListVersion As Integer)
        End Sub

        ''' <summary>Called when an ink provider's state changes.</summary>
        Protected Overridable Sub OnInkProviderStateChange(ByVal invalidate As Boolean)
            If invalidate Then Me.Invalidate()
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>The actions keys map to in the tree.</summary>
    Public Enum UltraTreeAction
        NoAction
        NextNode
        NextNodeNoSelect
        PrevNode
        PrevNodeNoSelect
        ParentNode
        FirstNode
        FirstNodeNoSelect
        LastNode
        LastNodeNoSelect
        PageDown
        PageDownNoSelect
        PageUp
        PageUpNoSelect
        ExpandNode
        ExpandAllNode
        CollapseNode
        ToggleSelection
        SelectActiveNode
        ClearAllSelectedNodes
        ToggleCheckbox
        CheckOptionButton
        EnterEditMode
        ExitEditMode
        ExitEditModeAndSave
        DeleteNodes
        Cut
        Copy
        Paste
    End Enum

    ''' <summary>The states of the tree a key mapping may require or disallow.</summary>
    <Flags()> _
    Public Enum UltraTreeState
        None = 0
        InEdit = 1
        NodeExpandable = 2
        NodeExpanded = 4
        NodeHasChildren = 8
        NodeChild = 16
        IsCheckbox = 32
        IsOptionButton = 64
        AllowCut = 128
        AllowCopy = 256
        AllowPaste = 512
    End Enum

End Namespace
