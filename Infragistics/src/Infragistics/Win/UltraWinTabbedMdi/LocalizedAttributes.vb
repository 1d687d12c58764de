Option Explicit On
Option Strict On

Imports System
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinTabbedMdi

	''' <summary>
	''' Custom category attribute that can be used to designate that the value should
	''' come from the string table resource.
	''' </summary>
	<AttributeUsageAttribute( AttributeTargets.All )> _
	Friend NotInheritable Class LocalizedCategoryAttribute
		Inherits CategoryAttribute

		Sub New( ByVal category As String )
			MyBase.New( category )
		End Sub 'New

		''' <summary>
		''' The category text given to the constructor is used as the resource key, and customized
		''' strings are skipped, so only the assembly's string table supplies it.
		''' </summary>
		Protected Overrides Function GetLocalizedString( ByVal value As String ) As String
			Return SR.GetUncustomizedString( Nothing, value )
		End Function
	End Class

	''' <summary>
	''' Custom description attribute that can be used to designate that the value should
	''' come from the string table resource.
	''' </summary>
	<AttributeUsageAttribute( AttributeTargets.All )> _
	Friend NotInheritable Class LocalizedDescriptionAttribute
		Inherits DescriptionAttribute

		Private loaded As Boolean

		Public Sub New( ByVal description As String )
			MyBase.New( description )

			loaded = False
		End Sub

		' Looks up the resource only the first time that the property is called.
		Public Overrides ReadOnly Property Description() As String
			Get
				' The flag is set before the lookup, so the key is replaced at most once. A
				' missing key yields String.Empty, which then becomes the description.
				If ( Not loaded ) Then
					loaded = True
					Me.DescriptionValue = Infragistics.Win.UltraWinTabbedMdi.SR.GetUncustomizedString( Nothing, MyBase.Description )
				End If

				Return MyBase.Description
			End Get
		End Property
	End Class

	''' <summary>
	''' Custom ultrapropertypage attribute which is localized.
	''' </summary>
	<AttributeUsageAttribute( AttributeTargets.Class, AllowMultiple := True )>
	Friend NotInheritable Class LocalizedUltraPropertyPageAttribute
		Inherits Infragistics.Shared.UltraPropertyPageAttribute

		Public Sub New( ByVal tabCaption As String, ByVal ultraPropControlType As Type )
			MyBase.New( tabCaption, ultraPropControlType )
		End Sub 'New

		Public Sub New( ByVal tabCaption As String, ByVal ultraPropControlType As String )
			MyBase.New( tabCaption, ultraPropControlType )
		End Sub 'New

		Public Overrides ReadOnly Property TabCaption() As String
			Get
				' Unlike the description, the caption is looked up on every read, with the base
				' caption as the key.
				Return SR.GetUncustomizedString( Nothing, MyBase.TabCaption )
			End Get
		End Property
	End Class
End Namespace
