' Looks up localized strings and objects from resources embedded in this assembly, through one
' lazily created loader that holds a ResourceManager per resource name. The string overloads first
' ask the resource customizer for a replacement, then search the managers in order, then apply any
' format arguments. The GetUncustomizedString overloads take the same path but skip the
' customizer. Two design-time attributes treat their text as a resource key and display the
' uncustomized lookup result.
#Region "Imports"

Imports System
Imports System.Reflection
Imports System.Resources

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' Strongly-typed class for looking up localized strings, etc.
	''' </summary>
	Friend NotInheritable Class SR
		''' <summary>
		''' Single shared instance, built on the first GetLoader call and reused by every static
		''' lookup afterwards.
		''' </summary>
		Private Shared loader As SR = Nothing

		''' <summary>
		''' Managers are kept in the same order as the names in the list, and lookups return the
		''' first non-null value, so earlier names take precedence.
		''' </summary>
		Private resources As ResourceManager() = Nothing

		Private Sub New()
			' Empty entries are skipped by both loops, so a list such as "a;;b" makes a
			' two-element array with no null slots. A name with no semicolons gives a single
			' manager.
			Dim resources As String() = "Infragistics.Win.UltraWinSchedule.strings".Split(";"C)
			Dim nonEmptyResourceCount As Integer = 0
			For Each resource As String In resources
				If resource IsNot Nothing AndAlso resource.Length > 0 Then
					nonEmptyResourceCount += 1
				End If
			Next
			' A VB array bound is the upper index, so count minus one gives exactly count slots.
			Me.resources = New ResourceManager(nonEmptyResourceCount - 1) {}

			Dim resourceAssembly As Assembly = Me.GetType().Assembly
			Dim i As Integer = 0
			For Each resource As String In resources
				If resource IsNot Nothing AndAlso resource.Length > 0 Then
					Me.resources(i) = New ResourceManager(resource, resourceAssembly)
					i += 1
				End If
			Next
		End Sub

		Private Shared Function GetLoader() As SR
			' The unlocked check keeps the common path cheap. The second check inside the lock
			' stops two racing threads from each building and assigning a loader.
			If loader Is Nothing Then
				SyncLock GetType(SR)
					If loader Is Nothing Then
						loader = New SR()
					End If
				End SyncLock
			End If

			Return loader
		End Function

		Public Shared Function [GetString](ByVal name As String) As String
			Return SR.GetString(Nothing, name)
		End Function

		Public Shared Function [GetString](ByVal name As String, ByVal ParamArray args() As Object) As String
			Return SR.GetString(Nothing, name, args)
		End Function

		Public Shared Function [GetString](ByVal culture As Globalization.CultureInfo, ByVal name As String) As String
			Return SR.GetString(culture, name, Nothing)
		End Function

		Public Shared Function [GetString](ByVal culture As Globalization.CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
			Return SR.GetStringHelper(True, culture, name, args)
		End Function

		''' <summary>
		''' A non-null customized string wins outright. Otherwise a missing key becomes an empty
		''' string, so callers never receive Nothing.
		''' </summary>
		Private Shared Function GetStringHelper(ByVal allowCustomizedStrings As Boolean, ByVal culture As Globalization.CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
			Dim s As String = Nothing

			' first try to localize string using resource customization.
			If allowCustomizedStrings Then s = ResourceCustomizerLocator.Customizer.GetCustomizedString(name)

			If s Is Nothing Then
				Dim srLoader As SR = SR.GetLoader()

				If srLoader Is Nothing Then
					Return String.Empty
				End If

				s = srLoader.[GetString](name, culture)

				If s Is Nothing Then
					s = String.Empty
				End If
			End If

			' A text of two characters or fewer cannot hold a placeholder such as "{0}", so
			' formatting is skipped. A format error is swallowed and the unformatted text is
			' returned.
			If args IsNot Nothing AndAlso args.Length > 0 AndAlso s.Length > 2 Then
				Try
					s = String.Format(Nothing, s, args)
				Catch
				End Try
			End If

			Return s
		End Function

		''' <summary>
		''' With a null culture, ResourceManager uses the current UI culture and falls back through
		''' its parent cultures before the next manager is tried.
		''' </summary>
		Private Function [GetString](ByVal name As String, ByVal culture As Globalization.CultureInfo) As String
			Dim i As Integer = 0
			While i < resources.Length
				Dim resourceValue As String = resources(i).[GetString](name, culture)

				If resourceValue IsNot Nothing Then
					Return resourceValue
				End If

				i += 1
			End While

			' return Nothing if not found in all string resources (in all cultures)
			Return Nothing
		End Function

		Public Shared Function GetUncustomizedString(ByVal name As String) As String
			Return SR.GetUncustomizedString(Nothing, name)
		End Function

		Public Shared Function GetUncustomizedString(ByVal name As String, ByVal ParamArray args() As Object) As String
			Return SR.GetUncustomizedString(Nothing, name, args)
		End Function

		Public Shared Function GetUncustomizedString(ByVal culture As Globalization.CultureInfo, ByVal name As String) As String
			Return SR.GetUncustomizedString(culture, name, Nothing)
		End Function

		Public Shared Function GetUncustomizedString(ByVal culture As Globalization.CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
			Return SR.GetStringHelper(False, culture, name, args)
		End Function

		Public Shared Function GetObject(ByVal name As String) As Object
			Return SR.GetObject(Nothing, name)
		End Function

		Public Shared Function GetObject(ByVal culture As Globalization.CultureInfo, ByVal name As String) As Object
			Dim srLoader As SR = SR.GetLoader()
			If srLoader Is Nothing Then
				Return Nothing
			End If
			Return srLoader.[GetObject](name, culture)
		End Function

		''' <summary>
		''' Uses the same first-match search as the string lookup, but returns the raw resource
		''' object with no customizer step and no formatting.
		''' </summary>
		Private Function [GetObject](ByVal name As String, ByVal culture As Globalization.CultureInfo) As Object
			Dim i As Integer = 0
			While i < resources.Length
				Dim resourceValue As Object = resources(i).[GetObject](name, culture)

				If resourceValue IsNot Nothing Then
					Return resourceValue
				End If

				i += 1
			End While

			' return Nothing if not found in all string resources (in all cultures)
			Return Nothing
		End Function
	End Class

	<AttributeUsage(AttributeTargets.All, Inherited := True, AllowMultiple := False)> _
	Friend NotInheritable Class LocalizedCategoryAttribute
		Inherits System.ComponentModel.CategoryAttribute

		''' <summary>
		''' The category passed here is a resource key, which the base class resolves through the
		''' override below.
		''' </summary>
		Public Sub New(ByVal category As String)
			MyBase.New(category)
		End Sub

		Protected Overloads Overrides Function [GetLocalizedString](ByVal value As String) As String
			Return SR.GetUncustomizedString(Nothing, value)
		End Function
	End Class

	<AttributeUsage(AttributeTargets.All, Inherited := True, AllowMultiple := False)> _
	Friend NotInheritable Class LocalizedDescriptionAttribute
		Inherits System.ComponentModel.DescriptionAttribute

		''' <summary>
		''' Ensures that the lookup replaces the stored description only once per attribute
		''' instance, on the first read.
		''' </summary>
		Private loaded As Boolean = False

		Public Sub New(ByVal description As String)
			MyBase.New(description)
		End Sub

		Public Overrides ReadOnly Property Description() As String
			Get
				If Not Me.loaded Then
					Me.loaded = True
					' A key with no resource replaces the description with an empty string,
					' because the helper never returns Nothing.
					MyBase.DescriptionValue = SR.GetUncustomizedString(Nothing, MyBase.Description)
				End If

				Return MyBase.Description
			End Get
		End Property
	End Class
End Namespace
