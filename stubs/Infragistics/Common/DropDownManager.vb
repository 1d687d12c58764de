' Stand-in part of the control vendor's DropDownManager (Infragistics.Win; the rest is stubs/Infragistics/Drawing.vb): the event
' arguments of an application activation change.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public NotInheritable Class DropDownManager

        Public Enum ActivationChangeType
            ActivateApp
            DeactivateApp
        End Enum

        ''' <summary>The application's activation changed while a dropdown was open.</summary>
        Public Class ActivationChangedEventArgs
            Inherits EventArgs

            Private ReadOnly _type As ActivationChangeType
            Private ReadOnly _hwndDeactivated As IntPtr

            Public Sub New(ByVal type As ActivationChangeType, ByVal hwndDeactivated As IntPtr)
                Me._type = type
                Me._hwndDeactivated = hwndDeactivated
            End Sub

            Public ReadOnly Property Type() As ActivationChangeType
                Get
                    Return Me._type
                End Get
            End Property

            Public ReadOnly Property HwndDeactivated() As IntPtr
                Get
                    Return Me._hwndDeactivated
                End Get
            End Property

            ''' <summary>The window activated (Zero when the application was deactivated).</summary>
            Public ReadOnly Property HwndActivated() As IntPtr
                Get
                    If Me._type = ActivationChangeType.ActivateApp Then Return Me._hwndDeactivated
                    Return IntPtr.Zero
                End Get
            End Property
        End Class


        Private Shared _suspendCount As Integer
        Private Shared _mouseAtSuspend As Point

        ''' <summary>Raised when the application is activated or deactivated while dropdowns may be open.</summary>
        Public Shared Event ActivationChanged As ActivationChangedEventHandler

        Friend Shared Sub OnActivationChanged(ByVal e As ActivationChangedEventArgs)
            RaiseEvent ActivationChanged(Nothing, e)
        End Sub

        ''' <summary>Keeps open dropdowns from closing when their window is deactivated (while a dialog shows).</summary>
        Public Shared Sub SuspendAutoCloseUp()
            If _suspendCount = 0 Then _mouseAtSuspend = Control.MousePosition
            _suspendCount += 1
        End Sub

        ''' <summary>Undoes one SuspendAutoCloseUp; returns where the mouse was when the suspension began.</summary>
        Public Shared Function ResumeAutoCloseUp() As Point
            If _suspendCount > 0 Then _suspendCount -= 1
            Return _mouseAtSuspend
        End Function

        Friend Shared ReadOnly Property IsAutoCloseUpSuspended() As Boolean
            Get
                Return _suspendCount > 0
            End Get
        End Property

        Public Delegate Sub ActivationChangedEventHandler(ByVal sender As Object, ByVal e As ActivationChangedEventArgs)

        ''' <summary>Drops control down under the exclusion rectangle, at location (its right edge there when alignRight).</summary>
        Public Shared Function DropDown(ByVal owner As Control, ByVal control As Control, ByVal notUsed As Object, ByVal closeUpHandler As EventHandler, ByVal exclusionRect As Rectangle, ByVal size As Size, ByVal location As Point, ByVal alignRight As Boolean) As Boolean
            Return DropDown(owner, control, notUsed, closeUpHandler, exclusionRect, size, location, alignRight, False, False, False, DropDownPosition.BelowExclusionRect, False)
        End Function
    End Class

End Namespace
