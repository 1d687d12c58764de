' Customizes designer code serialization for a dock manager by handing the real CodeDom work to
' the serializer registered for the dock manager's base type, and adding steps before and after
' it. Deserialize collects each dock manager it reads into a pending list and subscribes to the
' serialization manager's SerializationComplete event. When that event fires, every pending
' manager gets InitializeComponent and the list is emptied, so initialization waits until all of
' the design-time code has been read. Serialize removes unreferenced dock areas and raises the
' IsSerializing flag while the base serializer runs. Two helper pairs format the dock area tree
' and the control tree as indented text.
#Region "Imports"

Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Text
Imports System.Windows.Forms

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock.Design

    Public Class DockManagerSerializer
        Inherits CodeDomSerializer

        '*	Deserialize

        '-----------------------------------------------------------------------------

        Public Overrides Function Deserialize( _
            ByVal manager As IDesignerSerializationManager, _
            ByVal codeObject As Object) As Object

            ' The base type's serializer does the actual reading of the code; this class only adds
            ' behavior around it.
            Dim baseSerializer As CodeDomSerializer = CType(manager.GetSerializer(GetType(UltraDockManager).BaseType, GetType(CodeDomSerializer)), CodeDomSerializer)
            Dim serializationResult As Object = baseSerializer.Deserialize(manager, codeObject)
            ' Add an event handler to the Serialization Manager - this is where all of the real work is done
            AddHandler manager.SerializationComplete, AddressOf OnSerializerDeserializationComplete
            ' Kept in a list so the completion handler can reach it. It is Nothing when the
            ' result is not a dock manager, and then InitializeComponent is skipped.
            dockManager = TryCast(serializationResult, UltraDockManager)
            If dockManager IsNot Nothing Then pendingDockManagers.Add(dockManager)

            Return serializationResult
        End Function

        '*	OnSerializerDeserializationComplete

        '-----------------------------------------------------------------------------

        Private Sub OnSerializerDeserializationComplete( _
            ByVal sender As Object, _
            ByVal e As EventArgs)

            ' Runs once the serialization manager reports completion, after all objects in the
            ' code have been created and their properties assigned. Each pending manager is
            ' initialized at that point, and clearing the list means any further run of this
            ' handler finds nothing left to do.
            Dim serMgr As IDesignerSerializationManager = TryCast(sender, IDesignerSerializationManager)
            Debug.Assert(serMgr IsNot Nothing, "serMgr is null")
            For Each pending As UltraDockManager In pendingDockManagers
                pending.InitializeComponent()
            Next pending
            pendingDockManagers.Clear()

            ' Detaching keeps this handler from firing again for a later serialization pass on the
            ' same manager.
            RemoveHandler serMgr.SerializationComplete, AddressOf OnSerializerDeserializationComplete

        End Sub

        '*	OutputDockAreaTree

        '-----------------------------------------------------------------------------

        Private Function OutputDockAreaTree( _
            ByVal dockAreas As DockAreasCollection) _
            As String

            Dim sb As New StringBuilder()

            ' One header line is followed by one indented line per pane, walked depth first.
            sb.Append("Dockable Pane Tree:" & vbCrLf)

            For Each dockAreaPane As DockAreaPane In dockAreas

                AddChildPanes(dockAreaPane, sb, 1)

            Next dockAreaPane

            Return sb.ToString()

        End Function

        '*	AddChildPanes

        '-----------------------------------------------------------------------------

        Private Sub AddChildPanes( _
            ByVal parent As DockablePaneBase, _
            ByVal sb As StringBuilder, _
            ByVal level As Integer)

            ' Indents three spaces per level: root areas at level 1 get 3 spaces, their children 6
            ' and grandchildren 9.
            sb.Append(" "c, level * 3)
            sb.Append(parent.ToString())
            sb.Append(Environment.NewLine)

            Dim parentGroupPane As DockableGroupPane = TryCast(parent, DockableGroupPane)
            ' Only group panes have children, so a leaf pane ends the recursion after its own
            ' line.
            If parentGroupPane Is Nothing Then
                Return
            End If

            For Each child As DockablePaneBase In parentGroupPane.Panes

                AddChildPanes(child, sb, level + 1)

            Next child
        End Sub

        '*	OutputControlTree

        '-----------------------------------------------------------------------------

        Private Function OutputControlTree( _
            ByVal root As Control) _
            As String

            Dim sb As New StringBuilder()

            sb.Append("Control Tree:" & vbCrLf)

            AddChildControls(root, sb, 1)

            Return sb.ToString()

        End Function

        '*	AddChildControls

        '-----------------------------------------------------------------------------

        Private Sub AddChildControls( _
            ByVal parent As Control, _
            ByVal sb As StringBuilder, _
            ByVal level As Integer)

            sb.Append(" "c, level * 3)
            sb.Append(parent.ToString())
            If parent IsNot Nothing Then
                ' Each line shows the control's text form followed by its Dock value; for example,
                ' a control docked left ends in " - Left".
                sb.Append(" - ")
                sb.Append(parent.Dock.ToString())
            End If
            sb.Append(Environment.NewLine)

            For Each child As Control In parent.Controls

                AddChildControls(child, sb, level + 1)

            Next child
        End Sub

        '*	OnSerializerSerializationComplete

        '-----------------------------------------------------------------------------

        Private Sub OnSerializerSerializationComplete( _
            ByVal sender As Object, _
            ByVal e As EventArgs)

            Dim serMgr As IDesignerSerializationManager = CType(sender, IDesignerSerializationManager)
            Debug.Assert(Not Nothing Is serMgr, "serMgr is null")

            ' Only detaches itself. Serialize attaches it on every call, so each completion
            ' removes one subscription.
            RemoveHandler serMgr.SerializationComplete, AddressOf OnSerializerSerializationComplete

        End Sub

        '*	Serialize

        '-----------------------------------------------------------------------------

        Public Overrides Function Serialize( _
            ByVal manager As IDesignerSerializationManager, _
            ByVal value As Object) _
            As Object

            Dim managerToString As String = If(manager Is Nothing, "null", manager.ToString())

            Dim baseSerializer As CodeDomSerializer = CType(manager.GetSerializer(GetType(UltraDockManager).BaseType, GetType(CodeDomSerializer)), CodeDomSerializer)
            Dim dockManager As UltraDockManager = TryCast(value, UltraDockManager)
            If dockManager IsNot Nothing Then
                ' Removing unreferenced areas before the base serializer walks the object keeps
                ' them out of the generated code.
                dockManager.RemoveUnreferencedDockAreas()
                ' Raised only while the base serializer runs and lowered right after, so code that
                ' reads IsSerializing sees True only during this call. A value that is not a dock
                ' manager is passed through unchanged.
                dockManager.IsSerializing = True
            End If

            ' Add an event handler to the Serialization Manager
            AddHandler manager.SerializationComplete, AddressOf OnSerializerSerializationComplete
            Dim result As Object = baseSerializer.Serialize(manager, value)

            If dockManager IsNot Nothing Then
                dockManager.IsSerializing = False
            End If

            Return result

        End Function

#Region "Member Variables"

        ''' <summary>
        ''' Holds the last result of Deserialize cast to a dock manager, or Nothing when that result
        ''' was another type. Serialize uses a local variable of the same name, not this field.
        ''' </summary>
        Private dockManager As UltraDockManager = Nothing
        ''' <summary>
        ''' Dock managers read since the last SerializationComplete that are still waiting for
        ''' InitializeComponent. Deserialize fills it and the completion handler empties it.
        ''' </summary>
        Private pendingDockManagers As New List(Of UltraDockManager)()

#End Region ' Member Variables

    End Class


End Namespace
