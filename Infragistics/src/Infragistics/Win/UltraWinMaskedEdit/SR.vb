' Looks up localized strings and objects for this assembly and supplies attributes that localize
' designer categories and descriptions. A lazily created single SR instance holds one
' ResourceManager per non-empty name in the semicolon-separated resource list, searched in order.
' Every string overload ends in GetStringHelper, which asks the resource customizer first unless
' an uncustomized variant was called, then falls back to the resource managers, then formats the
' text with any arguments. The two attributes call the uncustomized lookup.
Imports System
Imports System.Resources
Imports System.Globalization
Imports System.Security.Permissions
Imports System.Reflection

Namespace Infragistics.Win.UltraWinMaskedEdit

	Friend NotInheritable Class SR


		Private Sub New()
			' The list is split on ';' and counted first so the array is sized to the non-empty
			' names only; the current constant holds one name, so there is one manager.
			Dim names() As String = assemblyResources.Split(New Char() {";"c})

			Dim count As Integer = 0
			For Each resourceName As String In names
				If resourceName IsNot Nothing AndAlso resourceName.Length > 0 Then
					count += 1
				End If
			Next

			resources = New System.Resources.ResourceManager(count - 1) {}

			' Managers load their resources from the assembly that defines SR.
			Dim resourceAssembly As System.Reflection.Assembly = Me.GetType().Assembly

			Dim index As Integer = 0
			For Each resourceName As String In names
				If resourceName IsNot Nothing AndAlso resourceName.Length > 0 Then
					resources(index) = New System.Resources.ResourceManager(resourceName, resourceAssembly)
					index += 1
				End If
			Next
		End Sub


		Private Shared Function GetLoader() As SR
            ' Double-checked locking on the SR type: the outer test skips the lock once the loader
            ' exists, and the inner test stops two threads that both saw Nothing from each
            ' building a loader.
            If loader Is Nothing Then
                SyncLock GetType(SR)
                    If loader Is Nothing Then
                        loader = New SR()
                    End If
                End SyncLock
            End If

            Return loader
        End Function


		Public Shared Function [GetString]([name] As String) As String
            Return SR.GetString(Nothing, [name])
        End Function


		Public Shared Function [GetString]([name] As String, ParamArray args As Object()) As String
            Return SR.GetString(Nothing, [name], args)
        End Function


		Public Shared Function [GetString](culture As CultureInfo, [name] As String) As String
            Return SR.GetString(culture, [name], Nothing)
        End Function


		Public Shared Function [GetString](culture As CultureInfo, [name] As String, ParamArray args As Object()) As String
            Return SR.GetStringHelper(True, culture, [name], args)
        End Function

		''' <summary>
		''' allowCustomizedStrings decides whether the resource customizer is asked before the
		''' resource files. A name found nowhere yields String.Empty, never Nothing.
		''' </summary>
		Private Shared Function GetStringHelper(allowCustomizedStrings As Boolean, culture As CultureInfo, [name] As String, ParamArray args As Object()) As String

			Dim resourceValue As String = Nothing

			If allowCustomizedStrings Then
				resourceValue = ResourceCustomizerLocator.Customizer.GetCustomizedString([name])
			End If

			If resourceValue Is Nothing Then

				Dim loader As SR = SR.GetLoader()

				If loader Is Nothing Then
					Return String.Empty
				Else
					resourceValue = loader.GetString([name], culture)
					If resourceValue Is Nothing Then
						resourceValue = String.Empty
					End If
				End If

			End If

			' Formatting runs only when arguments were passed and the text is longer than two
			' characters; the Nothing provider makes String.Format use the current culture, and a
			' format failure is caught so the unformatted text is returned.
			If args IsNot Nothing AndAlso args.Length > 0 AndAlso resourceValue.Length > 2 Then

				Try
					resourceValue = String.Format(Nothing, resourceValue, args)
				Catch
				End Try

			End If

			Return resourceValue
		End Function
		Private Function [GetString]([name] As String, culture As CultureInfo) As String

			' Managers are searched in list order and the first non-null value wins; a name absent
			' from all of them gives Nothing.
			For Each manager As ResourceManager In resources

				' Get the value for the specified resource.
				Dim value As String = manager.GetString([name], culture)

				' Return a successful result immediately if found.
				If value IsNot Nothing Then Return value

			Next

			' Didn't find a match.
			Return Nothing
		End Function


		Public Shared Function GetUncustomizedString([name] As String) As String
            Return SR.GetUncustomizedString(Nothing, [name])
        End Function


		Public Shared Function GetUncustomizedString([name] As String, ParamArray args As Object()) As String
            Return SR.GetUncustomizedString(Nothing, [name], args)
        End Function


		Public Shared Function GetUncustomizedString(culture As CultureInfo, [name] As String) As String
            Return SR.GetUncustomizedString(culture, [name], Nothing)
        End Function


		Public Shared Function GetUncustomizedString(culture As CultureInfo, [name] As String, ParamArray args As Object()) As String
            Return SR.GetStringHelper(False, culture, [name], args)
        End Function


		Public Shared Function GetObject([name] As String) As Object
			Return SR.GetObject(Nothing, [name])
		End Function

		Public Shared Function GetObject(culture As CultureInfo, [name] As String) As Object

			Dim loader As SR = SR.GetLoader()

			If loader Is Nothing Then
				Return Nothing
			Else
				Return loader.GetObject([name], culture)
			End If

		End Function
		Private Function [GetObject]([name] As String, culture As CultureInfo) As Object

			For Each manager As ResourceManager In resources

				' Get the value for the specified resource.
				Dim value As Object = manager.GetObject([name], culture)

				' Return a successful result immediately if found.
				If value IsNot Nothing Then Return value

			Next

			Return Nothing ' didn't find a match
		End Function


		''' <summary>
		''' One manager per non-empty resource name, filled only by the private constructor.
		''' </summary>
		Private resources() As System.Resources.ResourceManager = Nothing


		' May be null.
		Private Shared loader As SR = Nothing

		Private Const assemblyResources As String = "Infragistics.Win.UltraWinMaskedEdit.strings"

	End Class 'SR


	<AttributeUsage(AttributeTargets.Assembly Or AttributeTargets.Module Or AttributeTargets.Class Or AttributeTargets.Struct Or AttributeTargets.Enum Or AttributeTargets.Constructor Or AttributeTargets.Method Or AttributeTargets.Property Or AttributeTargets.Field Or AttributeTargets.Event Or AttributeTargets.Interface Or AttributeTargets.Parameter Or AttributeTargets.Delegate Or AttributeTargets.ReturnValue, AllowMultiple:=False, Inherited:=True)> _
	Friend NotInheritable Class LocalizedCategoryAttribute
		Inherits System.ComponentModel.CategoryAttribute

		Public Sub New(category As String)
			MyBase.New(category)
		End Sub

		''' <summary>
		''' CategoryAttribute calls this when the category text is first needed; the category passed
		''' to the constructor serves as the resource name and is looked up without customization.
		''' </summary>
		Protected Overrides Function GetLocalizedString(value As String) As String
			Return SR.GetUncustomizedString(Nothing, value)
		End Function
	End Class 'LocalizedCategoryAttribute


	<AttributeUsage(AttributeTargets.Assembly Or AttributeTargets.Module Or AttributeTargets.Class Or AttributeTargets.Struct Or AttributeTargets.Enum Or AttributeTargets.Constructor Or AttributeTargets.Method Or AttributeTargets.Property Or AttributeTargets.Field Or AttributeTargets.Event Or AttributeTargets.Interface Or AttributeTargets.Parameter Or AttributeTargets.Delegate Or AttributeTargets.ReturnValue, AllowMultiple:=False, Inherited:=True)> _
	Friend NotInheritable Class LocalizedDescriptionAttribute
		Inherits System.ComponentModel.DescriptionAttribute

		''' <summary>
		''' Guards the one-time lookup; after the first read DescriptionValue holds the localized
		''' text and later reads return it directly.
		''' </summary>
		Private loaded As Boolean = False

		Public Sub New(description As String)
			MyBase.New(description)
		End Sub

		Public Overrides ReadOnly Property Description As String
			Get
				If Not Me.loaded Then
					Me.loaded = True

					' The description passed to the constructor serves as the resource name and is
					' replaced in place by its uncustomized localized value.
					Me.DescriptionValue = SR.GetUncustomizedString(Nothing, MyBase.Description)
				End If

				Return MyBase.Description
			End Get
		End Property

	End Class 'LocalizedDescriptionAttribute

End Namespace
