' Redirects the Visible and Enabled property descriptors of the designed component to this
' designer's own private Enabled and Visible properties, which keep their values in
' ShadowProperties instead of on the component.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.Design
Public Class UltraComponentManagerDesigner
    Inherits UltraComponentDesigner
	Private Property Enabled() As Boolean
		Get
			Return CBool(ShadowProperties("Enabled"))
		End Get
		Set(ByVal Value As Boolean)
			ShadowProperties("Enabled") = Value
		End Set
	End Property

	Private Property Visible() As Boolean
		Get
			Return CBool(ShadowProperties("Visible"))
		End Get
		Set(ByVal Value As Boolean)
			ShadowProperties("Visible") = Value
		End Set
	End Property

	' Hide the Visible and Enabled properties in the property grid.
	'
	Protected Overrides Sub PreFilterProperties(ByVal properties As IDictionary)
		' The base filtering must run first so that the Visible and Enabled descriptors are in the
		' dictionary before they are replaced.
		MyBase.PreFilterProperties(properties)

		Me.AddShadowedProperty(properties, "Visible")
		Me.AddShadowedProperty(properties, "Enabled")

	End Sub

	Private Sub AddShadowedProperty(ByVal properties As IDictionary, ByVal name As String)
		' Requires that the dictionary already holds a descriptor under this name.
		Dim pd As PropertyDescriptor = CType(properties(name), PropertyDescriptor)

		Dim ac As AttributeCollection = pd.Attributes
		Dim attributes(ac.Count - 1) As Attribute

		ac.CopyTo(attributes, 0)

		' The new descriptor keeps every attribute of the old one but names the designer type as
		' its owner, so property grid reads and writes go to the shadowed properties here.
		properties(name) = TypeDescriptor.CreateProperty(GetType(UltraComponentManagerDesigner), pd, attributes)
	End Sub

End Class
End Namespace
