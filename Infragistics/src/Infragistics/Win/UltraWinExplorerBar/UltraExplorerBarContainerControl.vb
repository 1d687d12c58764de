' Hosts a group's contents inside an explorer bar and paints its own background. The owning bar
' and group are supplied by Initialize. When the group is cleared, its key and index are kept so
' LastGroupKey and LastGroupIndex can still identify which group it belonged to. OnPaintBackground
' first tries PaintBackground. That method needs both the bar and a group that is still in a
' collection. It makes sure the bar's element tree is current, then paints the background itself.
' If either is missing, it returns False and the base panel paints instead.
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Win
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinDock

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' A container control that hosts the contents of an <see cref="UltraExplorerBarGroup"/> within an
    ''' <see cref="UltraExplorerBar"/> control.
    ''' </summary>
    <Designer(GetType(UltraExplorerBarContainerControlDesigner))>
    <ToolboxItem(False)>
    <DesignerSerializer(GetType(UltraCodeDomSerializer), GetType(CodeDomSerializer))>
    Partial Public Class UltraExplorerBarContainerControl
        Inherits IGPanel
        Implements ICodeDomSerializableEX, ICodeDomSerializable, IDockableControl

#Region "Private Member Variables"

        ''' <summary>
        ''' The display rectangle from the previous background paint. PaintBackground compares it
        ''' against the current one to notice scrolling.
        ''' </summary>
        Private lastDisplayRectPainted As Rectangle
        Private _explorerBar As UltraExplorerBar = Nothing
        Private _group As UltraExplorerBarGroup = Nothing
        ''' <summary>
        ''' Filled only when Initialize clears the group. It is returned by LastGroupKey and
        ''' LastGroupIndex while no group is attached.
        ''' </summary>
        Private _lastGroupKey As String = String.Empty
        Private _lastGroupIndex As Integer = -1

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates an instance of the <see cref="UltraExplorerBarContainerControl"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' With UserPaint and AllPaintingInWmPaint, background and content are both painted
            ' from WM_PAINT through the overridden handlers.
            Me.SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(System.Windows.Forms.ControlStyles.UserPaint, True)
        End Sub

#End Region

#Region "DrawBackColorHelper"

        ''' <summary>
        ''' Draws the resolved back color as if the surface were scrolled by the given offsets, then
        ''' restores the Graphics state. Needs _group to be set, because it reads the group's
        ''' enabled state.
        ''' </summary>
        Private Sub DrawBackColorHelper(ByVal g As Graphics, ByRef appdata As AppearanceData, ByVal control As Control, ByVal rect As Rectangle, ByVal clip As Rectangle, ByVal leftOffset As Integer, ByVal topOffset As Integer)
            Dim currentRenderingOrigin As Point = g.RenderingOrigin

            If leftOffset <> 0 OrElse topOffset <> 0 Then
                ' The following code does a transform that emulates a scroll offset.
                '
                g.TranslateTransform(-leftOffset, -topOffset)
                ' The brush origin moves with the transform, so gradients and hatches stay aligned
                ' with the scrolled content.
                g.RenderingOrigin = New Point(-leftOffset, -topOffset)

                ' The clip is given in device coordinates, so it is shifted into the translated
                ' space. Example: leftOffset 10 draws world x 10 at device x 0, so a clip at x 0
                ' becomes x 10.
                clip.Offset(leftOffset, topOffset)
            End If

            DrawUtility.DrawBackColor(control, g, appdata, rect, clip, Me._group.EnabledResolved, ExplorerBar.AlphaBlendMode)

            ' Undoes the origin and the translation in the reverse order. When both offsets are
            ' zero, TranslateTransform(0, 0) leaves the transform unchanged.
            g.RenderingOrigin = currentRenderingOrigin
            g.TranslateTransform(leftOffset, topOffset)
        End Sub

#End Region

#Region "DrawImageBackgroundHelper"

        Private Sub DrawImageBackgroundHelper(ByVal g As Graphics, ByRef appdata As AppearanceData, ByVal control As Control, ByVal rect As Rectangle, ByVal clip As Rectangle, ByVal leftOffset As Integer, ByVal topOffset As Integer)
            ' With no background image there is nothing to draw, so the Graphics is left
            ' untouched.
            If appdata.ImageBackground Is Nothing Then
                Return
            End If

            Dim currentRenderingOrigin As Point = g.RenderingOrigin

            If leftOffset <> 0 OrElse topOffset <> 0 Then
                ' The following code does a transform that emulates a scroll offset.
                '
                g.TranslateTransform(-leftOffset, -topOffset)
                g.RenderingOrigin = New Point(-leftOffset, -topOffset)

                clip.Offset(leftOffset, topOffset)
            End If

            DrawUtility.DrawImageBackground(g, appdata, ExplorerBar.AlphaBlendMode, clip, control, rect, Nothing)

            g.RenderingOrigin = currentRenderingOrigin
            g.TranslateTransform(leftOffset, topOffset)
        End Sub

#End Region

#Region "Implementation"

        ''' <summary>
        ''' Pass Nothing for group to detach the container. The old group's key and index are
        ''' captured first, so the Last* properties keep answering after the detach.
        ''' </summary>
        Friend Sub Initialize(ByVal explorerBar As UltraExplorerBar, ByVal group As UltraExplorerBarGroup)
            If group Is Nothing AndAlso
                Me._group IsNot Nothing Then
                Me._lastGroupKey = Me._group.Key
                Me._lastGroupIndex = Me._group.Index
            End If

            Me._explorerBar = explorerBar
            Me._group = group
        End Sub

        Friend ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return Me._explorerBar
            End Get
        End Property

        Friend ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return Me._group
            End Get
        End Property

        ''' <summary>
        ''' Reads the live index while a group is attached. Otherwise returns the index saved at
        ''' detach, which is -1 if no group was ever detached.
        ''' </summary>
        Friend ReadOnly Property LastGroupIndex() As Integer
            Get
                If Me._group IsNot Nothing Then
                    Return Me._group.Index
                End If

                Return Me._lastGroupIndex
            End Get
        End Property

        Friend ReadOnly Property LastGroupKey() As String
            Get
                If Me._group IsNot Nothing Then
                    Return Me._group.Key
                End If

                Return Me._lastGroupKey
            End Get
        End Property

#End Region

#Region "BackColor"

        ''' <summary>
        ''' Hides the BackColor Property from the designer and intellisense.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Overrides Property BackColor() As System.Drawing.Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                MyBase.BackColor = value
            End Set
        End Property

#End Region

#Region "OnPaint"

        ''' <summary>
        ''' Raises the Paint event for this control.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            ' Raises Paint through RaisePaintEvent with this control as the sender.
            MyBase.RaisePaintEvent(Me, e)
        End Sub

#End Region

#Region "PaintBackground"

        ''' <summary>
        ''' Returns True when this method painted the background, and False when the caller should
        ''' fall back to the base implementation.
        ''' </summary>
        Private Function PaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
            If Me.ExplorerBar Is Nothing OrElse Me._group Is Nothing Then
                Return False
            End If

            ' A group that no longer belongs to a collection has no element to paint against, so
            ' painting falls back to the base.
            If _group Is Nothing OrElse _group.ParentCollection Is Nothing Then
                Return False
            End If

            ' When subclassing is not available, a change of the display rectangle between paints
            ' (a scroll) invalidates the whole client. This applies only if the display area
            ' differs from the client area, so the next paint redraws everything instead of just
            ' the newly exposed strip.
            If Not Me.CanSubclass Then
                If Not Me.lastDisplayRectPainted.IsEmpty AndAlso
                    Me.lastDisplayRectPainted <> Me.DisplayRectangle AndAlso
                    Me.ClientRectangle <> Me.DisplayRectangle Then
                    Me.Invalidate(False)
                End If

                Me.lastDisplayRectPainted = Me.DisplayRectangle
            End If

            Dim groupUIElement As UIElement = UltraExplorerBarUtility.GetGroupUIElement(_group)

            ' A missing group element means the bar's element tree is stale. It is rebuilt, and
            ' the bar is updated so its layout is current before this control paints.
            If groupUIElement Is Nothing AndAlso
                Me.ExplorerBar IsNot Nothing AndAlso
                Me.ExplorerBar.UIElement IsNot Nothing Then
                ' Only dirty the child elements of the ExplorerBar, but still verify its elements.
                Me.ExplorerBar.UIElement.DirtyChildElements(False)
                Me.ExplorerBar.UIElement.VerifyChildElements(True)

                Me.ExplorerBar.Update()
            End If

            ' The background is painted over the clip rectangle, and True tells OnPaintBackground
            ' not to call the base.
            Me.PaintTransparentBackground(e.Graphics, e.ClipRectangle)
            Return True
        End Function

#End Region

#Region "OnPaintBackground"

        ''' <summary>
        ''' Paints the background of the group's container area.
        ''' </summary>
        ''' <param name="e">PaintEventArgs containing information needed to execute the event</param>
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' The base panel background is used only when PaintBackground could not run, for
            ' example before Initialize has supplied a bar and group.
            If False = Me.PaintBackground(e) Then
                MyBase.OnPaintBackground(e)
            End If
        End Sub

#End Region

#Region "ICodeDomSerializable interface members"

        ''' <summary>
        ''' Serialization hooks required by the interfaces. They are empty, so no extra state is
        ''' written or fixed up around serialization.
        ''' </summary>
        Private Sub AfterDeserialize(ByVal manager As IDesignerSerializationManager) Implements ICodeDomSerializable.AfterDeserialize
        End Sub

        Private Sub BeforeSerialize(ByVal serializationInfo As CodeDomSerializationInfo) Implements ICodeDomSerializable.BeforeSerialize
        End Sub

        Private Sub AfterSerialize(ByVal serializationInfo As CodeDomSerializationInfo) Implements ICodeDomSerializable.AfterSerialize
        End Sub

        Private Sub AfterDeserializationCompleted(ByVal manager As IDesignerSerializationManager) Implements ICodeDomSerializableEX.AfterDeserializationCompleted
        End Sub

        Private Sub AfterSerializationCompleted(ByVal manager As IDesignerSerializationManager) Implements ICodeDomSerializableEX.AfterSerializationCompleted
        End Sub

#End Region

#Region "IDockableControl interface members"

        Private ReadOnly Property AllowDocking() As Boolean Implements IDockableControl.AllowDocking
            Get
                ' Docking won't take into account our explorerbar container 
                ' control properly (i.e., our scroll area isn't adjusted)
                '
                Return False
            End Get
        End Property

#End Region

    End Class
End Namespace
