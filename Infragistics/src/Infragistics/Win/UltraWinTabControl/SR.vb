' Loads strings and objects for the tab control from resources embedded in its own assembly. A
' single SR instance, created on first use, holds one ResourceManager per non-empty name in a
' semicolon-separated list. Lookups try each manager in turn and take the first non-null result.
' The GetString overloads first ask ResourceCustomizerLocator's customizer, while the
' GetUncustomizedString overloads skip it. Both sets end in GetStringHelper, which falls back to
' an empty string and can format the text with arguments.
Imports System.Resources
Imports System.Globalization

Namespace Infragistics.Win.UltraWinTabControl
    Friend NotInheritable Class SR

        Private resources() As ResourceManager = Nothing

        ''' <summary>
        ''' Non-empty names are counted first so the array has exactly one slot per manager; with
        ''' the single name here, the array holds one manager bound to the assembly that declares
        ''' SR.
        ''' </summary>
        Private Sub New()
            Dim baseNames As String = "Infragistics.Win.UltraWinTabControl.strings"
            Dim names As String() = baseNames.Split(";"c)
            Dim count As Integer = 0
            For Each name As String In names
                If name IsNot Nothing AndAlso name.Length > 0 Then
                    count += 1
                End If
            Next

            resources = New ResourceManager(count - 1) {}
            Dim resourceAssembly As Reflection.Assembly = Me.GetType().Assembly

            Dim index As Integer = 0
            For Each name As String In names
                If name IsNot Nothing AndAlso name.Length > 0 Then
                    resources(index) = New ResourceManager(name, resourceAssembly)
                    index += 1
                End If
            Next
        End Sub

        ''' <summary>
        ''' Double-checked locking: the outer test skips the lock once the loader exists, and the
        ''' inner test stops two threads that both saw Nothing from each building an instance.
        ''' </summary>
        Private Shared Function GetLoader() As SR
            If loader Is Nothing Then
                SyncLock GetType(SR)
                    If loader Is Nothing Then
                        loader = New SR()
                    End If
                End SyncLock
            End If
            Return loader
        End Function

#Region "Public methods"
        Public Shared Function GetString(name As String) As String
            Return GetString(Nothing, name)
        End Function

        Public Shared Function GetString(name As String, ParamArray args As Object()) As String
            Return GetString(Nothing, name, args)
        End Function

        ''' <summary>
        ''' Passing Nothing for args makes GetStringHelper skip formatting.
        ''' </summary>
        Public Shared Function GetString(culture As System.Globalization.CultureInfo, name As String) As String
            Return GetString(culture, name, Nothing)
        End Function

        Public Shared Function GetString(culture As System.Globalization.CultureInfo, name As String, ParamArray args As Object()) As String
            Return GetStringHelper(True, culture, name, args)
        End Function

        ''' <summary>
        ''' Customized text, when allowed and non-null, wins over resources; a key no manager has
        ''' yields String.Empty, so callers never receive Nothing.
        ''' </summary>
        Private Shared Function GetStringHelper(allowCustomizedStrings As Boolean, culture As System.Globalization.CultureInfo, name As String, ParamArray args As Object()) As String
            Dim s As String = Nothing
            If allowCustomizedStrings Then
                s = ResourceCustomizerLocator.Customizer.GetCustomizedString(name)
            End If

            If s Is Nothing Then
                Dim loader As SR = GetLoader()
                If loader Is Nothing Then
                    Return String.Empty
                End If
                s = loader.GetString(name, culture)
                If s Is Nothing Then
                    s = String.Empty
                End If
            End If
            ' Formatting is tried only when arguments exist and the text is at least three
            ' characters, the length of the shortest placeholder such as "{0}". If the text and
            ' arguments do not match, the exception is swallowed and the unformatted text is
            ' returned.
            If args IsNot Nothing AndAlso args.Length > 0 AndAlso s.Length > 2 Then
                Try
                    s = String.Format(Nothing, s, args)
                Catch
                    ' Otherwise IndexOutOfRangeException or FormatException thrown (#104587)
                End Try
            End If
            Return s
        End Function


        ''' <summary>
        ''' Managers are tried in array order and the first non-null value wins; Nothing means no
        ''' manager has the key for the culture or its fallback cultures.
        ''' </summary>
        Private Function GetString(name As String, culture As System.Globalization.CultureInfo) As String
            For Each resource As ResourceManager In resources
                Dim ret As String = resource.GetString(name, culture)
                If ret IsNot Nothing Then
                    Return ret
                End If
            Next
            Return Nothing
        End Function

#End Region

        ' Uncustomized string support

        Public Shared Function GetUncustomizedString(name As String) As String
            Return GetUncustomizedString(Nothing, name)
        End Function

        Public Shared Function GetUncustomizedString(name As String, ParamArray args As Object()) As String
            Return GetUncustomizedString(Nothing, name, args)
        End Function

        Public Shared Function GetUncustomizedString(culture As System.Globalization.CultureInfo, name As String) As String
            Return GetUncustomizedString(culture, name, Nothing)
        End Function

        Public Shared Function GetUncustomizedString(culture As System.Globalization.CultureInfo, name As String, ParamArray args As Object()) As String
            Return GetStringHelper(False, culture, name, args)
        End Function

        ' Object Support

        Public Shared Function GetObject(name As String) As Object
            Return GetObject(Nothing, name)
        End Function

        ''' <summary>
        ''' Unlike the string path, object lookups bypass the customizer and return Nothing when the
        ''' key is absent.
        ''' </summary>
        Public Shared Function GetObject(culture As System.Globalization.CultureInfo, name As String) As Object
            Dim loader As SR = GetLoader()
            If loader Is Nothing Then
                Return Nothing
            End If
            Return loader.GetObject(name, culture)
        End Function

        Private Function GetObject(name As String, culture As System.Globalization.CultureInfo) As Object
            For Each resource As ResourceManager In resources
                Dim ret As Object = resource.GetObject(name, culture)
                If ret IsNot Nothing Then
                    Return ret
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Single shared instance, set once by GetLoader and never reset afterwards.
        ''' </summary>
        Private Shared loader As SR = Nothing

    End Class
End Namespace
