' Design-time behavior for the group container control. The container can only be placed inside an
' explorer bar. It cannot be moved, and it can be resized at most from the bottom edge.
' TargetControl points the base designer's About and property-page verbs at the owning explorer
' bar instead of the container. Verbs also appends the bar's context-menu verbs once, and
' refreshes their enabled state on every read.
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' 	<para>Supports design-time behavior for the UltraExplorerBarContainerControl control.</para>
    ''' </summary>
    Public Class UltraExplorerBarContainerControlDesigner
        Inherits UltraScrollableControlDesigner

#Region "Private/Protected Members"

        ''' <summary>
        ''' Nothing when the designed control is not a container control. Callers below check for
        ''' that only in Verbs.
        ''' </summary>
        Private ReadOnly Property ExplorerBarContainerControl() As UltraExplorerBarContainerControl
            Get
                Return TryCast(Me.Control, UltraExplorerBarContainerControl)
            End Get
        End Property

        ''' <summary>
        ''' A separate flag from the base designer's private one. The base tracks its own verbs, and
        ''' this flag tracks only the context-menu verbs.
        ''' </summary>
        Private customVerbsAdded As Boolean = False

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance of the <see cref="UltraExplorerBarContainerControlDesigner"/>
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "CanBeParentedTo"

        ''' <summary>
        ''' Returns whether the control can be parented to the specified designer. 
        ''' </summary>
        ''' <param name="parentDesigner">The designer the associated control is auditioned to.</param>
        ''' <returns>Returns true if parentDesigner references an UltraExplorerBar component; otherwise false.</returns>
        Public Overrides Function CanBeParentedTo(ByVal parentDesigner As IDesigner) As Boolean
            ' Only an explorer bar can parent the container. A missing designer or a designer for
            ' any other component is refused.
            If parentDesigner Is Nothing OrElse
                False = (TypeOf parentDesigner.Component Is UltraExplorerBar) Then
                Return False
            End If

            Return True
        End Function

#End Region

#Region "SelectionRules"

        ''' <summary>
        ''' Overridden to turn off moving 
        ''' </summary>
        Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
            Get
                ' Starts from the base rules and clears the left, right and top sizing flags and
                ' the Moveable flag. Placement is controlled by the explorer bar.
                Dim rules As System.Windows.Forms.Design.SelectionRules = MyBase.SelectionRules

                If (rules And System.Windows.Forms.Design.SelectionRules.LeftSizeable) <> 0 Then
                    ' Turn off LeftSizeable
                    rules = rules And Not System.Windows.Forms.Design.SelectionRules.LeftSizeable
                End If

                If (rules And System.Windows.Forms.Design.SelectionRules.RightSizeable) <> 0 Then
                    ' Turn off RightSizeable
                    rules = rules And Not System.Windows.Forms.Design.SelectionRules.RightSizeable
                End If

                If (rules And System.Windows.Forms.Design.SelectionRules.TopSizeable) <> 0 Then
                    ' Turn off TopSizeable
                    rules = rules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable
                End If

                If 0 <> (rules And System.Windows.Forms.Design.SelectionRules.Moveable) Then
                    ' Turn off Moveable
                    rules = rules And Not System.Windows.Forms.Design.SelectionRules.Moveable
                End If

                ' Without an owning bar, the style cannot be checked, so bottom sizing is left as
                ' the base allowed it.
                If Me.ExplorerBarContainerControl.ExplorerBar Is Nothing Then
                    Return rules
                End If

                ' Bottom sizing is also removed when the bar's current style does not support
                ' expandable groups. In that case no edge can be dragged.
                If Not Me.ExplorerBarContainerControl.ExplorerBar.CurrentStyleSupportsExpandableGroups AndAlso
                    0 <> (rules And System.Windows.Forms.Design.SelectionRules.BottomSizeable) Then
                    rules = rules And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
                End If

                Return rules
            End Get
        End Property

#End Region

#Region "TargetControl"

        ''' <summary>
        ''' Returns associated UltraExplorerBar instance
        ''' </summary>
        Public Overrides ReadOnly Property TargetControl() As Control
            Get
                ' Nothing until the container has been initialized with a bar. Then the base Verbs
                ' adds no About verb, because the type check fails.
                Return ExplorerBarContainerControl.ExplorerBar
            End Get
        End Property

#End Region

#Region "Verbs"

        ''' <summary>
        ''' Designer Verbs.
        ''' </summary>
        Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
            Get
                ' The base call first adds the About and property-page verbs, which target the
                ' explorer bar through TargetControl.
                Dim verbCollection As DesignerVerbCollection = MyBase.Verbs

                ' Verbs may be null during shutdown.
                '
                If Not Me.customVerbsAdded AndAlso verbCollection IsNot Nothing Then
                    ' The flag is set only after the verbs are actually added. If the bar or its
                    ' menu manager is not ready yet, a later read tries again.
                    If Me.ExplorerBarContainerControl IsNot Nothing AndAlso
                        Me.ExplorerBarContainerControl.ExplorerBar IsNot Nothing AndAlso
                        Me.ExplorerBarContainerControl.ExplorerBar.ContextMenuManager IsNot Nothing Then
                        Me.ExplorerBarContainerControl.ExplorerBar.ContextMenuManager.AddVerbsToVerbsCollection(verbCollection)
                        Me.customVerbsAdded = True
                    End If
                End If

                ' Runs on every read, even after the verbs were added, so their enabled state
                ' follows the bar's current state whenever the designer asks for verbs.
                If Me.ExplorerBarContainerControl IsNot Nothing AndAlso
                    Me.ExplorerBarContainerControl.ExplorerBar IsNot Nothing AndAlso
                    Me.ExplorerBarContainerControl.ExplorerBar.ContextMenuManager IsNot Nothing Then
                    Me.ExplorerBarContainerControl.ExplorerBar.ContextMenuManager.SetVerbsEnabledStatus()
                End If

                Return verbCollection
            End Get
        End Property

#End Region

    End Class
End Namespace
