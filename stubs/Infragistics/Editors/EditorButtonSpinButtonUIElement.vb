' Stand-in for the control vendor's EditorButtonSpinButtonUIElement (Infragistics.Win.UltraWinEditors), not in the
' code base. The element of a SpinEditorButton, on the suite's SpinButtonUIElement: a click on an arrow raises the
' button's SpinButtonClick with the owner of the editor element it sits in. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors

    Public Class EditorButtonSpinButtonUIElement
        Inherits Infragistics.Win.SpinButtonUIElement

        Private _button As SpinEditorButton

        Public Sub New(ByVal orientation As Orientation, ByVal parent As UIElement, ByVal autoRepeatDelay As Integer, ByVal initialDelay As Integer, ByVal spinButtons As SpinButtonTypes)
            MyBase.New(orientation, parent, autoRepeatDelay, initialDelay, spinButtons)
        End Sub

        Public Property Button() As SpinEditorButton
            Get
                Return Me._button
            End Get
            Set(ByVal value As SpinEditorButton)
                Me._button = value
                Me.PrimaryContext = value
            End Set
        End Property

        Private ReadOnly Property EditorElement() As EmbeddableUIElementBase
            Get
                Return TryCast(Me.GetAncestor(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            End Get
        End Property

        Private Shared Function ToItem(ByVal direction As ScrollButton, ByVal buttonType As SpinButtonTypes) As SpinButtonItem
            Dim up As Boolean = direction = ScrollButton.Up OrElse direction = ScrollButton.Right
            If (buttonType And SpinButtonTypes.FirstOrLast) = SpinButtonTypes.FirstOrLast Then Return If(up, SpinButtonItem.First, SpinButtonItem.Last)
            If (buttonType And SpinButtonTypes.NextOrPreviousPage) = SpinButtonTypes.NextOrPreviousPage Then Return If(up, SpinButtonItem.PreviousPage, SpinButtonItem.NextPage)
            Return If(up, SpinButtonItem.NextItem, SpinButtonItem.PreviousItem)
        End Function

        Protected Overrides Sub SpinButtonClick(ByVal direction As ScrollButton)
            Me.SpinButtonClick(direction, SpinButtonTypes.NextOrPreviousItem)
        End Sub

        Protected Overrides Sub SpinButtonClick(ByVal direction As ScrollButton, ByVal buttonType As SpinButtonTypes)
            If Me._button Is Nothing OrElse Not Me._button.Enabled Then Return
            Dim element As EmbeddableUIElementBase = Me.EditorElement
            Dim owner As EmbeddableEditorOwnerBase = If(element Is Nothing, Nothing, element.Owner)
            Dim ownerContext As Object = If(element Is Nothing, Nothing, element.OwnerContext)
            Me._button.OnSpinButtonClick(New SpinButtonClickEventArgs(Me._button, owner, ownerContext, ToItem(direction, buttonType)))
        End Sub

        Protected Overrides Function CanSpin(ByVal direction As ScrollButton, ByVal buttonType As SpinButtonTypes) As Boolean
            If Me._button Is Nothing Then Return True
            Select Case ToItem(direction, buttonType)
                Case SpinButtonItem.First
                    Return Me._button.CanSpinFirst
                Case SpinButtonItem.Last
                    Return Me._button.CanSpinLast
                Case SpinButtonItem.PreviousPage
                    Return Me._button.CanSpinPreviousPage
                Case SpinButtonItem.NextPage
                    Return Me._button.CanSpinNextPage
                Case SpinButtonItem.NextItem
                    Return Me._button.CanSpinNextItem
            End Select
            Return Me._button.CanSpinPreviousItem
        End Function
    End Class

End Namespace
