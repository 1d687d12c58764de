' Stand-in parts of core classes of the control vendor (Infragistics.Win; the rest is in stubs/Infragistics/*.vb) that
' the Tabs family calls: the element's adjust cursor and child area, and the designer's drop-down list box with its
' selected item. Written from the callers in Infragistics (UltraWinTabs, UltraWinTabbedMdi, UltraWinTabControl's designer).

Namespace Infragistics.Win

    Partial Public MustInherit Class UIElement

        ''' <summary>The cursor shown over the point while the element can be adjusted there (Nothing: the usual one).</summary>
        Public Overridable Function GetAdjustableCursor(ByVal point As Point) As Cursor
            Return Nothing
        End Function

        ''' <summary>The area the element's children are laid out in: inside its borders.</summary>
        Protected Overridable ReadOnly Property ChildElementRect() As Rectangle
            Get
                Return Me.RectInsideBorders
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.Design

    Partial Public Class DropDownListBox

        ''' <summary>A list of the items with the given one selected.</summary>
        Public Sub New(ByVal items As Object(), ByVal selectedItem As Object, ByVal sorted As Boolean)
            Me.New(items, Nothing)
            Me.Sorted = sorted
            If selectedItem IsNot Nothing Then Me.SelectedItem = selectedItem
        End Sub
    End Class

End Namespace

Namespace Infragistics.Shared

    Partial Public MustInherit Class KeyedSubObjectsCollectionBase

        ''' <summary>Whether the keys are interned as they are stored.</summary>
        Protected Overridable ReadOnly Property InternStrings() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win

    Partial Public Structure DefaultableInteger

        ''' <summary>Equal when both are the default, or both are set to the same value.</summary>
        Public Shared Operator =(ByVal a As DefaultableInteger, ByVal b As DefaultableInteger) As Boolean
            Return a.IsDefault = b.IsDefault AndAlso a.Value = b.Value
        End Operator

        Public Shared Operator <>(ByVal a As DefaultableInteger, ByVal b As DefaultableInteger) As Boolean
            Return Not a = b
        End Operator

        ''' <summary>The value set (0 for the default).</summary>
        Public Shared Narrowing Operator CType(ByVal value As DefaultableInteger) As Integer
            Return value.Value
        End Operator
    End Structure

End Namespace
