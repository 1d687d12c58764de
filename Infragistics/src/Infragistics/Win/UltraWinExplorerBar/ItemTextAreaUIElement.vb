Namespace Infragistics.Win.UltraWinExplorerBar

''' <summary>
''' Child of ItemUIElement that hosts the item's embeddable editor element for its text.
''' </summary>
Public Class ItemTextAreaUIElement
    Inherits UIElement

    Public Sub New(ByVal parent As ItemUIElement)
        MyBase.New(parent)
    End Sub

#Region "Public Methods"

    Public ReadOnly Property Item() As UltraExplorerBarItem
        Get
            Dim parentItemElement As ItemUIElement = TryCast(Me.parentElement, ItemUIElement)
            Return parentItemElement.Item
        End Get
    End Property

#End Region ' Public Methods

#Region "Private Properties"

    Friend ReadOnly Property IsMouseOver() As Boolean
        Get
            Dim pt As System.Drawing.Point = Me.Control.PointToClient(System.Windows.Forms.Cursor.Position)
            Return Me.Rect.Contains(pt)
        End Get
    End Property

    Friend ReadOnly Property ShouldHighlight() As Boolean
        Get
            If Me.Item.ExplorerBar.IsInEditMode Then
                Return False
            ElseIf Me.Item.ExplorerBar.isInDragOperation Then
                Return False
            Else
                Dim itemUI As ItemUIElement = TryCast(Me.parentElement, ItemUIElement)
                Return Me.Item.SettingsResolved.HotTracking AndAlso Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightText AndAlso itemUI.IsMouseOver
            End If
        End Get
    End Property

    Friend ReadOnly Property ItemUIElement() As ItemUIElement
        Get
            Return TryCast(Me.parentElement, ItemUIElement)
        End Get
    End Property

#End Region 'Private Properties

#Region "Math"

#Region "Protected Methods"

    ''' <summary>
    ''' Checked items that are not in edit mode draw no background here. Others draw one only while
    ''' hot tracking with HighlightText.
    ''' </summary>
    Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

        If Not Me.Item.IsInEditMode AndAlso Me.Item.CheckedResolved Then
            Return
        End If

        ' If it should highlight, let the base class draw the background of 
        ' the rectangle. Otherwise, do nothing.
        If Item.IsHotTracking AndAlso _
            Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightText _
            Then
            MyBase.DrawBackColor(drawParams)
        End If

    End Sub

    Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        'Empty method to prevent AppearanceData.DrawImageBackground from
        'drawing what we don't need
        'Do not add any code to this
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
        Get
            Return Item.BorderStyleItemTextArea
        End Get
    End Property

#End Region 'Protected Methods

#Region "Private Properties"

    Friend ReadOnly Property ShouldResolveBackgroundAsHotTracking() As Boolean
        Get
            Return (Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightText)
        End Get
    End Property

#End Region 'Private Properties

#Region "Protected Methods"

    Protected Overrides Sub OnMouseEnter()
        MyBase.OnMouseEnter()
        ' Refresh the item area display when the item turns off
        ' hot tracking.
        ' 
        Me.ItemUIElement.RefreshItemAreaDisplay()
    End Sub

    Protected Overrides Sub OnMouseLeave()
        MyBase.OnMouseLeave()
        ' Refresh the item area display when the item turns off
        ' hot tracking.
        ' 
        Me.ItemUIElement.RefreshItemAreaDisplay()
    End Sub

    ''' <summary>
    ''' Unlike the item and image elements, this passes the item's edit state, so edit-mode
    ''' appearance reaches the text.
    ''' </summary>
    Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

        Me.Item.ResolveAppearanceHelper(appearance, _
              requestedProps, _
              Me.Item.IsInEditMode, _
              Me.Item.IsHotTracking, _
              Me.Item.Active, _
              Me.Item.CheckedResolved, _
              Me.Item.IsDisplayingLargeImages, _
              Me.ShouldResolveBackgroundAsHotTracking)
    End Sub

    ''' <summary>
    ''' Old children are read before the collection is cleared so the editor can reuse its element.
    ''' Multi-line text that is not being edited gets the editor's requested size, limited to the
    ''' text area width.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()

        ' We need to mark the embeddables as not needed if we are reusing those elements. The same applies
        ' to the item area inner element's reset method as well.
        Dim elements As UIElementsCollection = Me.ChildElements
        Me.childElementsCollection = Nothing

        Dim embeddableElement As EmbeddableUIElementBase = Me.GetEmbeddableUIElement(elements)
        Dim textAreaRect As System.Drawing.Rectangle = Me.RectInsideBorders

        ' Multi-line text that is not being edited is laid out from the top left
        ' with the size the editor asks for.
        '
        If Not embeddableElement.IsInEditMode AndAlso embeddableElement.Owner.IsMultiLine(embeddableElement.OwnerContext) Then

            Dim editorSize As System.Drawing.Size = embeddableElement.Editor.GetSize(embeddableElement.Owner, embeddableElement.OwnerContext, FALSE, TRUE, FALSE, textAreaRect.Width)
            embeddableElement.Rect = New System.Drawing.Rectangle(textAreaRect.Location, editorSize)
        Else
            embeddableElement.Rect = textAreaRect
        End If

        Me.ChildElements.Add(embeddableElement)
    End Sub

    ''' <summary>
    ''' The first embeddable element among the old children, if any, is handed to the editor, which
    ''' returns the element to use.
    ''' </summary>
    Private Function GetEmbeddableUIElement(ByVal oldElements As UIElementsCollection) As EmbeddableUIElementBase
        Dim returnValue As EmbeddableUIElementBase = Nothing
        For Each uie As UIElement In oldElements
            If TypeOf uie Is EmbeddableUIElementBase Then
                returnValue = TryCast(uie, EmbeddableUIElementBase)
                Exit For
            End If
        Next uie

        returnValue = Me.Item.SettingsResolved.Editor.GetEmbeddableElement( _
            Me, _
            Me.Item.ExplorerBar.EditorOwner, _
            Me.Item, _
            True, _
            False, _
            False, _
            False, _
            returnValue)

        Return returnValue
    End Function

#End Region 'Protected Methods

#End Region 'Math

End Class
End Namespace
