' Stand-in for the control vendor's UltraPropertyPageAttribute (Infragistics.Shared), which is not in the code base:
' names the property page control a component's designer shows, with its tab caption. Written from the callers in
' Infragistics (the localized property page attributes of the tabbed MDI and dock managers).

Namespace Infragistics.Shared

    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)> _
    Public Class UltraPropertyPageAttribute
        Inherits Attribute

        Private ReadOnly _tabCaption As String
        Private ReadOnly _controlType As Type
        Private ReadOnly _controlTypeName As String

        Public Sub New(ByVal tabCaption As String, ByVal ultraPropControlType As Type)
            Me._tabCaption = tabCaption
            Me._controlType = ultraPropControlType
        End Sub

        Public Sub New(ByVal tabCaption As String, ByVal ultraPropControlType As String)
            Me._tabCaption = tabCaption
            Me._controlTypeName = ultraPropControlType
        End Sub

        Public Overridable ReadOnly Property TabCaption() As String
            Get
                Return Me._tabCaption
            End Get
        End Property

        ''' <summary>The property page control's type (looked up by name when the name was given).</summary>
        Public ReadOnly Property ControlType() As Type
            Get
                If Me._controlType Is Nothing AndAlso Me._controlTypeName IsNot Nothing Then Return Type.GetType(Me._controlTypeName, False)
                Return Me._controlType
            End Get
        End Property
    End Class

End Namespace
