Imports Infragistics.Win.UltraWinTabs
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports System.Collections.ObjectModel

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Main UI element of the strip. It places one TabGroupUIElement per tab manager, in a row
    ''' along the strip.
    ''' </summary>
    Public Class UnpinnedTabAreaUIElement
        Inherits ControlUIElementBase

        Public Sub New(ByVal control As UnpinnedTabArea, ByVal dockManager As UltraDockManager)
            MyBase.New(control, dockManager)
        End Sub

        Public ReadOnly Property Manager() As UltraDockManager
            Get
                Return TryCast(MyBase.UltraControl, UltraDockManager)
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim dockManager As UltraDockManager = Me.Manager
                If dockManager Is Nothing Then
                    ' Without a manager there is no border.
                    Return UIElementBorderStyle.None
                Else
                    ' use BorderStyleUnpinnedTabAreaResolved
                    Return dockManager.BorderStyleUnpinnedTabAreaResolved
                End If
            End Get
        End Property

        Public ReadOnly Property TabArea() As UnpinnedTabArea
            Get
                Return CType(MyBase.Control, UnpinnedTabArea)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim dm As UltraDockManager = Me.Manager
            If dm IsNot Nothing Then
                ' The manager's unpinned tab area appearance is resolved before the base defaults.
                dm.ResolveUnpinnedTabAreaAppearance(appearance, requestedProps)
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            ' Take ownership of the parents element collection
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Disengage our child element list so that any set_X calls on our UIElement don't dirty our parent element.
            ' This also ensures that DisposeChildElements does NOT dispose any of our ChildElements elements.
            Me.childElementsCollection = Nothing

            ' generate a possibly smaller area in which to postion the groups
            Dim workRect As Rectangle = Me.RectInsideBorders

            ' Adjust the top or left where necessary
            If Me.TabArea.Dock = DockStyle.Right Then
                ' Right and Bottom strips shift their content by ExtraSpace, the same amount
                ' UpdateSize adds to the thickness.
                workRect.Offset(UnpinnedTabArea.ExtraSpace, 0)
            ElseIf Me.TabArea.Dock = DockStyle.Bottom Then
                workRect.Offset(0, UnpinnedTabArea.ExtraSpace)
            End If


            ' We need to account for the width difference between virtual screen bounds
            ' and scrollable area bounds.
            '
            Dim isVertical As Boolean = Me.TabArea.IsVertical
            Dim tabAreaRect As Rectangle = Me.Manager.InnerUnpinnedTabAreaBounds

            Dim diffOffset As Point
            If isVertical Then
                ' Groups start where the manager's inner unpinned area begins, not at the
                ' control's edge. For example, an inner Top of 40 with a control Top of 0 starts
                ' the groups 40 pixels down and leaves a length 40 shorter.
                diffOffset = New Point(0, tabAreaRect.Top - Me.Control.Top)
            Else
                diffOffset = New Point(tabAreaRect.Left - Me.Control.Left, 0)
            End If

            If Not diffOffset.IsEmpty Then
                workRect.Offset(diffOffset)
                workRect.Width -= diffOffset.X
                workRect.Height -= diffOffset.Y
            End If

            ' Now loop thru the tabgroups and position the groups
            Dim elem As UIElement
            Dim requiredSize As Size
            For Each tab As UnpinnedTabManager In Me.TabArea.TabGroups
                ' Placement stops once no room is left, and the remaining groups get no element.
                If workRect.Width <= 0 OrElse workRect.Height <= 0 Then
                    Exit For
                End If

                ' try to pull up any existing element
                elem = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(TabGroupUIElement), True, tab), UIElement)
                ' if we found one but its for a different manager fall thru to create 
                ' a new tabgroup uielement
                If elem Is Nothing OrElse TypeOf elem Is TabGroupUIElement AndAlso CType(elem, TabGroupUIElement).TabManager IsNot tab Then
                    elem = tab.CreateTabAreaUIElement(Me)
                End If

                requiredSize = tab.GetRequiredSize()

                ' The group is given exactly its required size, so it is not laid out larger than
                ' its slot.
                tab.AvailableSize = requiredSize

                elem.Rect = New Rectangle(workRect.Location, requiredSize)
                Me.ChildElements.Add(elem)

                ' move down the group
                If isVertical Then
                    ' Each group is followed by InterGroupSpace. For example, heights 100 and 80
                    ' starting at y 0 put the second group at y 111.
                    workRect.Y += requiredSize.Height + UnpinnedTabArea.InterGroupSpace
                    workRect.Height -= requiredSize.Height + UnpinnedTabArea.InterGroupSpace
                Else
                    workRect.X += requiredSize.Width + UnpinnedTabArea.InterGroupSpace
                    workRect.Width -= requiredSize.Width + UnpinnedTabArea.InterGroupSpace
                End If
            Next tab

            ' Dispose any elements from the old collection that were not reused
            If oldElements IsNot Nothing Then
                oldElements.DisposeElements()
            End If
        End Sub

    End Class

End Namespace
