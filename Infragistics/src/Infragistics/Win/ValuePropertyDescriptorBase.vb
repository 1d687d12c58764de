Imports System
Imports System.ComponentModel

Namespace Infragistics.Win
	''' <summary>
	''' serves as a base class for classes that derive from PropertyDescriptor
	''' and wrap a value type.
	''' </summary>
	''' <remarks>
	''' Within the property grid a PropertyDescriptor derived class is created
	''' for every exposed property on the biject being edited/viewed.
	''' PropertyDescriptor derived classes are used to get/set the values
	''' on that object. In cases where the object itself is a value type
	''' (e.g. int, struct, char, etc.) this class can be used as the base
	''' class for all PropertyDescriptor derived classes that will wrap the
	''' given value type.
	''' </remarks>
	Public MustInherit Class ValuePropertyDescriptorBase
		Inherits PropertyDescriptor

		Private type As Type = Nothing

		Public Sub New(ByVal type As Type, ByVal name As String)
			' No attributes are passed, so the descriptor carries only its name.
			MyBase.New(name, Nothing)

			Me.type = type
		End Sub

		Public Overrides ReadOnly Property ComponentType() As System.Type
			Get
				' The wrapped type serves as both the component type and the property type.
				Return type
			End Get
		End Property

		Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
			Return False
		End Function

		Public Overrides Function GetValue(ByVal component As Object) As Object
			' The component is itself the value, so it is returned unchanged.
			Return component
		End Function

		Public Overrides ReadOnly Property PropertyType() As System.Type
			Get
				Return type
			End Get
		End Property

		Public Overrides Sub ResetValue(ByVal component As Object)
			Debug.Assert(False, "Not supported")
		End Sub

		Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
			' Always reports the value as needing serialization, since resetting is not supported.
			Return True
		End Function
	End Class
End Namespace
