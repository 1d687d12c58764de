' Stand-in for the control vendor's EditorWithTextAndDropDownBase (Infragistics.Win), which is not in the code base.
' A text editor with a drop-down button (at ButtonAlignment, unless IncludeDropDownButton is off); derived editors
' say what drops down. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public MustInherit Class EditorWithTextAndDropDownBase
        Inherits EditorWithText

        Private _buttonAlignment As ButtonAlignment = ButtonAlignment.Right
        Private _includeDropDownButton As Boolean = True

        Protected Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

        Public Property ButtonAlignment() As ButtonAlignment
            Get
                Return Me._buttonAlignment
            End Get
            Set(ByVal value As ButtonAlignment)
                Me._buttonAlignment = value
            End Set
        End Property

        Public Property IncludeDropDownButton() As Boolean
            Get
                Return Me._includeDropDownButton
            End Get
            Set(ByVal value As Boolean)
                Me._includeDropDownButton = value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportsDropDown() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As EditorWithTextAndDropDownBase = TryCast(source, EditorWithTextAndDropDownBase)
            If other IsNot Nothing Then
                Me._buttonAlignment = other._buttonAlignment
                Me._includeDropDownButton = other._includeDropDownButton
            End If
            MyBase.InitializeFrom(source)
        End Sub

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As EditorWithTextAndDropDownUIElementBase = TryCast(previousElement, EditorWithTextAndDropDownUIElementBase)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = Me.CreateDropDownElement(parentElement, owner, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        ''' <summary>A new element of the editor.</summary>
        Protected Overridable Function CreateDropDownElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As EditorWithTextAndDropDownUIElementBase
            Return New EditorWithTextAndDropDownUIElementBase(parentElement, owner, Me, ownerContext)
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(EditorWithTextAndDropDownUIElementBase)
        End Function
    End Class

End Namespace
