Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinExplorerBar

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' Outer item area of a group. Its border comes from the group's resolved BorderStyleItemArea
    ''' on all four sides. It holds a single ItemAreaMiddleUIElement inset by ItemAreaOuterMargins,
    ''' and tracks whether the mouse is over it.
    ''' </summary>
    Public Class ItemAreaOuterUIElement
        Inherits UIElement

#Region "CTor"
        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
#End Region 'CTor

#Region "Property Overrides"

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return Me.Group.SettingsResolved.BorderStyleItemArea
            End Get
        End Property

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

#End Region 'Property Overrides

#Region "Method Override"
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' Without a group or a bar, the appearance is left unchanged.
            If Me.Group Is Nothing OrElse Me.ExplorerBar Is Nothing Then
                Return
            End If

            ' Unset the flags that are not used in resolving this appearance,
            ' so that no work is done for them.
            '
            requestedProps = requestedProps And Not CType(65011720L, Infragistics.Win.AppearancePropFlags)

            Me.Group.ResolveOuterItemAreaAppearance(appearance, requestedProps)

            Return
        End Sub
#End Region 'Method Override

#Region "Property Override - IsElementDrawn"

        Public Overrides ReadOnly Property IsElementDrawn() As Boolean
            Get
                Dim bar As UltraExplorerBar = Me.ExplorerBar
                If bar Is Nothing Then
                    Return MyBase.IsElementDrawn
                End If

                ' Not drawn while this group's explorer-bar expand or collapse runs, once no
                ' longer pending. The inner element skips layout in the same case.
                If bar.AnimationGroup Is Me.Group AndAlso Not bar.IsAnimationPending Then
                    If bar.AnimationType = UltraExplorerBar.AnimationTypes.ExplorerBarCollapse OrElse bar.AnimationType = UltraExplorerBar.AnimationTypes.ExplorerBarExpand Then
                        Return False
                    End If
                End If
                Return MyBase.IsElementDrawn
            End Get
        End Property

#End Region 'Property Override - IsElementDrawn

#Region "Mouse Enter/Leave Overrides"
        Protected Overrides Sub OnMouseEnter()
            ' Finally updates the flag and dirties the children even if the base handler throws.
            Try
                MyBase.OnMouseEnter()
            Finally
                ' Keep track of the whether the mouse is over or out
                '
                Me.mouseIsOver = True

                ' Entering does not dirty the children while an animation is active. Leaving
                ' always does.
                If Not Me.ExplorerBar Is Nothing AndAlso Not Me.ExplorerBar.IsAnimationActive Then
                    Me.DirtyChildElements(True)
                End If
            End Try
        End Sub 'OnMouseEnter

        Protected Overrides Sub OnMouseLeave()
            Try
                MyBase.OnMouseLeave()
            Finally
                ' Keep track of the whether the mouse is over or out
                '
                Me.mouseIsOver = False
                Me.DirtyChildElements(True)
            End Try
        End Sub
#End Region 'Mouse Enter/Leave Overrides

#Region "Method PositionChildElements"
        Protected Overrides Sub PositionChildElements()
            Dim innerInnerRect As Rectangle = Me.RectInsideBorders

            Dim subDividedRect As New Rectangle(0, 0, 0, 0)

            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' GroupUIElement may change from Condensed to Normal style which
            ' needs to reposition the child elements.
            '
            Me.childElementsCollection = Nothing

            ' Create an instance of ItemAreaMiddleUIElement class
            '
            Dim itemAreaInner As ItemAreaMiddleUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemAreaMiddleUIElement), True), ItemAreaMiddleUIElement)

            ' The middle element is reused when present and created only on the first layout.
            If itemAreaInner Is Nothing Then
                itemAreaInner = New ItemAreaMiddleUIElement(Me)
            End If

            ' Substract the Group borders to have the item area bounds
            '
            subDividedRect = UltraExplorerBarUtility.RectMinusMargins(innerInnerRect, Me.Group.SettingsResolved.ItemAreaOuterMargins)

            ' Set the bounds for the ItemAreaMiddleUIElement element
            '
            itemAreaInner.Rect = subDividedRect

            ' Add ItemAreaMiddleUIElement item to the ChildElements
            ' collection
            '
            Me.ChildElements.Add(itemAreaInner)
        End Sub

#End Region 'Method PositionChildElements

#Region "Props ( Group, ExplorerBar ), IsMouseOver"
        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                ' A group is found only when the direct parent is a GroupUIElement. Otherwise this
                ' returns Nothing and ExplorerBar is Nothing too.
                Dim groupElement As GroupUIElement = TryCast(Me.parentElement, GroupUIElement)

                If Not groupElement Is Nothing Then
                    Return groupElement.Group
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                If Me.Group Is Nothing OrElse Me.Group.ExplorerBar Is Nothing Then
                    Return Nothing
                End If
                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property

        ' Keeps track of whether mouse inside the element
        ' 
        Private mouseIsOver As Boolean = False
        ''' <summary>
        ''' Reflects the last mouse enter or leave seen by this element.
        ''' </summary>
        Friend ReadOnly Property IsMouseOver() As Boolean
            Get
                Return Me.mouseIsOver
            End Get
        End Property

        ''' <summary>
        ''' Gives other classes in the assembly access to the protected InitAppearance.
        ''' </summary>
        Friend Sub InternalInitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.InitAppearance(appearance, requestedProps)
        End Sub

#End Region 'Props ( Group, ExplorerBar ), IsMouseOver

    End Class

End Namespace
