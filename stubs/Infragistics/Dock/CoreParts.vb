' Stand-in parts of the control vendor's core classes (Infragistics.Win, Infragistics.Shared; the rest is
' stubs/Infragistics/*.vb and Common/) and the dock manager's small missing types (Infragistics.Win.UltraWinDock):
' the members and types its files call that no file holds. Written from the callers in UltraWinDock.

Namespace Infragistics.Shared

    Partial Public Class UltraPropPagePropertyGrid
        ''' <summary>Shows the object's properties.</summary>
        Public Sub Initialize(ByVal selectedObject As Object)
            Me.SelectedObject = selectedObject
        End Sub
    End Class


End Namespace

Namespace Infragistics.Win

    Partial Public NotInheritable Class DrawCache
        ''' <summary>How far a button's image moves in the button's state (vertical buttons move the same).</summary>
        Public Shared Function GetButtonImageOffset(ByVal state As UIElementButtonState, ByVal style As UIElementButtonStyle, ByVal buttonType As UIElementButtonType, ByVal isVertical As Boolean) As Size
            Return GetButtonImageOffset(state, style, buttonType)
        End Function
    End Class

    Partial Public NotInheritable Class DrawUtility
        Public Shared Sub DrawBackColor(ByVal control As Control, ByVal graphics As Graphics, ByVal appearance As AppearanceData, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal enabled As Boolean)
            DrawBackColor(control, graphics, appearance, rect, invalidRect, enabled, AlphaBlendMode.Optimized)
        End Sub

        ''' <summary>The button style to draw: in flat mode 3D buttons become flat.</summary>
        Public Shared Function AdjustedButtonStyle(ByVal buttonStyle As UIElementButtonStyle, ByVal flatMode As Boolean) As UIElementButtonStyle
            If flatMode AndAlso (buttonStyle = UIElementButtonStyle.Button3D OrElse buttonStyle = UIElementButtonStyle.Button3DOld OrElse buttonStyle = UIElementButtonStyle.Button) Then Return UIElementButtonStyle.Flat
            Return buttonStyle
        End Function

        Public Shared Function Dark(ByVal color As Color) As Color
            Return ControlPaint.Dark(color)
        End Function

        Public Shared Function Light(ByVal color As Color) As Color
            Return ControlPaint.Light(color)
        End Function
    End Class

    Partial Public Structure UIElementDrawParams
        Public Function CreateSolidBrush(ByVal color As Color) As Brush
            Return New SolidBrush(Me.GetAlphaBlendColor(color))
        End Function

        ''' <summary>The colour as the draw's alpha blend mode draws it (blending is off here: the colour itself).</summary>
        Public Function GetAlphaBlendColor(ByVal color As Color) As Color
            Return color
        End Function
    End Structure

    Partial Public MustInherit Class UIElement
        ''' <summary>True until the element has laid out its children since it was last dirtied.</summary>
        Public ReadOnly Property ChildElementsDirty() As Boolean
            Get
                Return Me._childrenDirty
            End Get
        End Property

        ''' <summary>The working area of the screen that holds the rectangle.</summary>
        Public Shared Function GetDeskTopWorkArea(ByVal rect As Rectangle) As Rectangle
            Return Screen.FromRectangle(rect).WorkingArea
        End Function
    End Class

    Partial Public MustInherit Class TextUIElementBase
        ''' <summary>How many characters of the text fit the element's rectangle on one line.</summary>
        Public ReadOnly Property CharactersRendered() As Integer
            Get
                Dim text As String = Me.Text
                If String.IsNullOrEmpty(text) Then Return 0
                Dim font As Font = If(Me.Control Is Nothing, SystemFonts.DefaultFont, Me.Control.Font)
                Dim room As Integer = If(Me.Vertical, Me.Rect.Height, Me.Rect.Width)
                Dim count As Integer = text.Length
                While count > 0 AndAlso TextRenderer.MeasureText(text.Substring(0, count), font).Width > room
                    count -= 1
                End While
                Return count
            End Get
        End Property
    End Class

    Partial Public Class TextUIElement
        Private _trackCharactersRendered As Boolean

        ''' <summary>Whether the owner reads CharactersRendered (it is measured on demand either way).</summary>
        Public Property TrackCharactersRendered() As Boolean
            Get
                Return Me._trackCharactersRendered
            End Get
            Set(ByVal value As Boolean)
                Me._trackCharactersRendered = value
            End Set
        End Property
    End Class

    Partial Public Class ImageAndTextUIElement
        ''' <summary>The size an image is drawn at: the image's own, scaled to the wanted size when scaling applies.</summary>
        Public Shared Function CalculateImageSize(ByVal image As Image, ByVal scaleImages As ScaleImage, ByVal imageSize As Size, ByVal isVertical As Boolean) As Size
            If image Is Nothing Then Return Size.Empty
            Dim result As Size = image.Size
            Select Case scaleImages
                Case ScaleImage.Always
                    result = imageSize
                Case ScaleImage.OnlyWhenNeeded
                    If imageSize.Width > 0 AndAlso imageSize.Height > 0 AndAlso (result.Width > imageSize.Width OrElse result.Height > imageSize.Height) Then result = imageSize
            End Select
            If isVertical Then result = New Size(result.Height, result.Width)
            Return result
        End Function

        ''' <summary>The size of a button holding the image and text side by side (stacked when vertical), with its borders.</summary>
        Public Shared Function CalculateButtonImageAndTextSize(ByVal imageSize As Size, ByVal textSize As Size, ByVal imagePadding As Size, ByVal textPadding As Size, ByVal extraSpace As Size, ByVal isVertical As Boolean, ByVal buttonStyle As UIElementButtonStyle, ByVal buttonType As UIElementButtonType, ByVal borderSides As Border3DSide, ByVal alignment As ContentAlignment) As Size
            Const BorderAndPadding As Integer = 6
            Dim spacing As Integer = If(imageSize.IsEmpty OrElse textSize.IsEmpty, 0, 3)
            Dim size As Size
            If isVertical Then
                size = New Size(Math.Max(imageSize.Width, textSize.Width), imageSize.Height + spacing + textSize.Height)
            Else
                size = New Size(imageSize.Width + spacing + textSize.Width, Math.Max(imageSize.Height, textSize.Height))
            End If
            Return New Size(size.Width + BorderAndPadding + imagePadding.Width + textPadding.Width + extraSpace.Width, size.Height + BorderAndPadding + imagePadding.Height + textPadding.Height + extraSpace.Height)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>The type whose namespace anchors the dock manager's embedded resources (the caption button images).</summary>
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

    ''' <summary>The caption button images, one slot each in the manager's image cache.</summary>
    Friend Enum PaneButtonImage
        Close
        Maximize
        Minimize
        Restore
        Pin
        Unpin
        Menu
        VCClose
        VCExpandUp
        VCExpandDown
        VCExpandLeft
        VCExpandRight
    End Enum

    ''' <summary>Data the dock manager's classes share across instances.</summary>
    Friend NotInheritable Class SharedStaticData
        Private Sub New()
        End Sub

        ''' <summary>Serialized property names of a pane mapped to their ids, built on the first deserialization.</summary>
        Friend Shared PaneBaseSerializationTable As Hashtable
    End Class

    ''' <summary>
    ''' Enumerates a pane collection for designer serialization: the panes the manager serializes (control panes and
    ''' groups that hold any), in order.
    ''' </summary>
    Friend Class SerializablePaneEnumerator
        Implements IEnumerator

        Private ReadOnly _items As New ArrayList()
        Private _index As Integer = -1

        Public Sub New(ByVal panes As IEnumerable, ByVal manager As UltraDockManager)
            For Each pane As Object In panes
                Me._items.Add(pane)
            Next
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return Me._items(Me._index)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Me._index += 1
            Return Me._index < Me._items.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me._index = -1
        End Sub
    End Class

    Partial Public Class AutoHideControl
        ''' <summary>
        ''' Sets the flyout's animation: the number of steps (by the manager's animation speed, a single step when
        ''' animation is off), the size each step adds and the time between steps.
        ''' </summary>
        Private Sub PrepareAnimationInfo()
            Dim manager As UltraDockManager = Me.Manager
            Dim steps As Integer = 10
            Dim interval As Integer = 15
            If manager Is Nothing OrElse Not manager.AnimationEnabled Then
                steps = 2
                interval = 1
            Else
                Select Case manager.AnimationSpeed
                    Case AnimationSpeed.FastSpeed
                        steps = 5
                    Case AnimationSpeed.SlowSpeed
                        steps = 20
                End Select
            End If
            Me.lastStep = steps
            Dim divisor As Integer = Math.Max(1, steps - Me.firstStep)
            Me.stepOffsetSize = New Size(Math.Max(1, Me.flyoutSize.Width \ divisor), Math.Max(1, Me.flyoutSize.Height \ divisor))
            Me.animationStepInterval = interval
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinDock

    Partial Public Class DockableGroupPane
        ''' <summary>
        ''' Shares the group's client size out among its visible child panes along the split (side by side for a
        ''' vertical split, stacked for a horizontal one), less a splitter bar between each two. Each child keeps its
        ''' own size as the wish: the wishes are scaled to the room, the last child takes what is left, and a group
        ''' whose children all wish for nothing shares the room evenly.
        ''' </summary>
        Private Sub AdjustSplitGroupPaneSize(ByVal clientSize As Size)
            Dim vertical As Boolean = Me.ChildPaneStyle = ChildPaneStyle.VerticalSplit
            Dim children As New ArrayList()
            For Each child As DockablePaneBase In Me.Panes
                If child.IsVisible Then children.Add(child)
            Next
            If children.Count = 0 Then Return

            Dim splitter As Integer = If(Me.Manager Is Nothing, 0, Me.Manager.SplitterBarWidth)
            Dim room As Integer = Math.Max(0, If(vertical, clientSize.Width, clientSize.Height) - splitter * (children.Count - 1))
            Dim wished As Integer = 0
            For Each child As DockablePaneBase In children
                wished += Math.Max(0, If(vertical, child.Size.Width, child.Size.Height))
            Next

            Dim used As Integer = 0
            For i As Integer = 0 To children.Count - 1
                Dim child As DockablePaneBase = CType(children(i), DockablePaneBase)
                Dim extent As Integer
                If i = children.Count - 1 Then
                    extent = room - used
                ElseIf wished = 0 Then
                    extent = room \ children.Count
                Else
                    extent = CInt(CLng(Math.Max(0, If(vertical, child.Size.Width, child.Size.Height))) * room \ wished)
                End If
                extent = Math.Max(0, extent)
                used += extent
                Dim displaySize As Size = If(vertical, New Size(extent, clientSize.Height), New Size(clientSize.Width, extent))
                child.InternalProcessPaneSize(False, child.Size, displaySize)
            Next
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinDock

    Partial Public Class DockableControlPanesCollection
        ''' <summary>The manager's list of every control pane: each pane belongs to its group's Panes, not to this list.</summary>
        Protected Overrides ReadOnly Property IsPrimaryCollection() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace
