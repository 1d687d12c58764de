' Stand-in for the control vendor's Infragistics.Win.HeaderUIElementBase, which is not in the code base. Written
' from the header elements that derive from it (schedule month headers, tree column headers): an element drawn as
' a header, optionally with a themed look.
Namespace Infragistics.Win

    Public MustInherit Class HeaderUIElementBase
        Inherits AdjustableUIElement

        Private ReadOnly _isSortable As Boolean
        Private ReadOnly _isPressable As Boolean

        Protected Sub New(ByVal parent As UIElement, ByVal isSortable As Boolean, ByVal isPressable As Boolean)
            MyBase.New(parent, False, False)
            Me._isSortable = isSortable
            Me._isPressable = isPressable
        End Sub

        Protected Overridable ReadOnly Property ActiveThemeMouseTracking() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property RequiresSeparator() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property HeaderStyle() As HeaderStyle
            Get
                Return HeaderStyle.Default
            End Get
        End Property
    End Class

End Namespace
