' Looks up localized strings and objects in the assembly's embedded string tables through one
' lazily created shared instance that holds a ResourceManager for each base name. All string
' overloads funnel into GetStringHelper. The GetString family first asks ResourceCustomizerLocator
' for an override, while GetUncustomizedString skips that step. Either way, the fallback is the
' managers, searched in order. A string that is not found comes back as String.Empty, and an
' object that is not found comes back as Nothing.
Imports System.Globalization
Imports System.Resources

Namespace Infragistics.Win.UltraWinTabbedMdi

	''' <summary>
	''' Provides access to the string table resources of the assembly.
	''' </summary>
	Friend NotInheritable Class SR

		''' <summary>
		''' One manager per non-empty base name, in the order the names appear; set once by the
		''' constructor.
		''' </summary>
		Private resourceManagers As ResourceManager() = Nothing

		Private Sub New()
			Dim names As String = "Infragistics.Win.UltraWinTabbedMdi.strings"
			' Several base names may be listed separated by ';'. The single name here splits into
			' one entry, so one manager is created.
			Dim baseNames As String() = names.Split( New Char() {";"c} )

			Dim count As Integer = 0
			For Each baseName As String In baseNames
				If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
					count += 1
				End If
			Next

			' Empty names are skipped in both passes, so the counted size matches the filled slots
			' exactly.
			Me.resourceManagers = New ResourceManager(count - 1) {}

			Dim ownAssembly As System.Reflection.Assembly = Me.GetType().Assembly
			Dim index As Integer = 0
			For Each baseName As String In baseNames
				If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
					Me.resourceManagers(index) = New ResourceManager( baseName, ownAssembly )
					index += 1
				End If
			Next
		End Sub

		''' <summary>
		''' Creates the shared instance on first use; the second Nothing check inside the lock stops
		''' two threads that both passed the first check from each building one.
		''' </summary>
		Private Shared Function GetLoader() As SR
			If loader Is Nothing Then
				SyncLock GetType( SR )
					If loader Is Nothing Then
						loader = New SR()
					End If
				End SyncLock
			End If

			Return loader
		End Function

		Public Shared Function GetString( ByVal name As String ) As String
			Return GetString( Nothing, name )
		End Function

		Public Shared Function GetString( ByVal name As String, ByVal ParamArray args As Object() ) As String
			Return GetString( Nothing, name, args )
		End Function

		Public Shared Function GetString( ByVal culture As CultureInfo, ByVal name As String ) As String
			Return GetString( culture, name, Nothing )
		End Function

		Public Shared Function GetString( ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args As Object() ) As String
			Return GetStringHelper( True, culture, name, args )
		End Function

		Private Shared Function GetStringHelper( ByVal allowCustomizedStrings As Boolean, ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args As Object() ) As String
			Dim value As String = Nothing

			If allowCustomizedStrings Then
				value = ResourceCustomizerLocator.Customizer.GetCustomizedString( name )
			End If

			' A customized string wins even when it is empty; only Nothing falls through to the
			' resource tables.
			If value Is Nothing Then
				Dim resourceLoader As SR = GetLoader()
				If resourceLoader Is Nothing Then
					Return String.Empty
				End If

				value = resourceLoader.GetString( name, culture )
				' A name that is not found becomes String.Empty, so value.Length below never sees
				' Nothing.
				If value Is Nothing Then
					value = String.Empty
				End If
			End If

			' The shortest placeholder, "{0}", has three characters, so shorter strings are
			' returned as is. A malformed format string or a placeholder index with no matching
			' argument throws, and the catch then leaves the text unformatted.
			If Not args Is Nothing AndAlso args.Length > 0 AndAlso value.Length > 2 Then
				Try
					value = String.Format( Nothing, value, args )
				Catch
				End Try
			End If

			Return value
		End Function

		''' <summary>
		''' The first manager that has the name wins, so earlier base names take precedence. A
		''' Nothing culture lets ResourceManager use the current UI culture.
		''' </summary>
		Private Function GetString( ByVal name As String, ByVal culture As CultureInfo ) As String
			For Each manager As ResourceManager In Me.resourceManagers
				Dim value As String = manager.GetString( name, culture )
				If Not value Is Nothing Then
					Return value
				End If
			Next

			Return Nothing
		End Function

		Public Shared Function GetUncustomizedString( ByVal name As String ) As String
			Return GetUncustomizedString( Nothing, name )
		End Function

		Public Shared Function GetUncustomizedString( ByVal name As String, ByVal ParamArray args As Object() ) As String
			Return GetUncustomizedString( Nothing, name, args )
		End Function

		Public Shared Function GetUncustomizedString( ByVal culture As CultureInfo, ByVal name As String ) As String
			Return GetUncustomizedString( culture, name, Nothing )
		End Function

		Public Shared Function GetUncustomizedString( ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args As Object() ) As String
			Return GetStringHelper( False, culture, name, args )
		End Function

		Public Shared Function GetObject( ByVal name As String ) As Object
			Return GetObject( Nothing, name )
		End Function

		Public Shared Function GetObject( ByVal culture As CultureInfo, ByVal name As String ) As Object
			Dim resourceLoader As SR = GetLoader()
			If resourceLoader Is Nothing Then
				Return Nothing
			End If

			Return resourceLoader.GetObject( name, culture )
		End Function

		Private Function GetObject( ByVal name As String, ByVal culture As CultureInfo ) As Object
			For Each manager As ResourceManager In Me.resourceManagers
				Dim value As Object = manager.GetObject( name, culture )
				If Not value Is Nothing Then
					Return value
				End If
			Next

			Return Nothing
		End Function

		Private Shared loader As SR = Nothing

	End Class
End Namespace
