#Region "Namespaces"

Imports System.Resources
Imports System.Globalization

#End Region ' Namespaces

Namespace Infragistics.Win.Misc

#Region "SR"

    ''' <summary>
    ''' Static class used to access resource strings
    ''' </summary>
    '
    ' The resx strings are accessed via the type name, so this class
    ' must not be obfuscated.
    '
    Friend NotInheritable Class SR

        ''' <summary>
        ''' Holds one manager per non-empty base name, in declaration order. Lookups return the
        ''' first manager that has the key.
        ''' </summary>
        Private resources() As ResourceManager = Nothing

        ' <summary>
        ' Creates an SR instance
        ' </summary>
        Private Sub New()
            ' Support (using ';' char as a delimiter) for handling more than one base name.
            Dim resourceBaseNames As String = "Infragistics.Win.Misc.strings"
            ' Empty entries are skipped. For example, "a;;b" yields two managers.
            Dim baseNames() As String = resourceBaseNames.Split(New Char() {";"c})

            Dim validBaseNameCount As Integer = 0

            For Each baseName As String In baseNames
                If baseName IsNot Nothing AndAlso baseName.Length > 0 Then
                    validBaseNameCount += 1
                End If
            Next

            ' A VB array bound is the upper index, so count minus one. A count of zero gives an
            ' empty array.
            Me.resources = New ResourceManager(validBaseNameCount - 1) {}

            Dim assembly As Reflection.Assembly = Me.GetType().Assembly

            ' Initialize the resource manager(s) here so they are already prepared
            ' when the first resource string is requested.
            '
            Dim index As Integer = 0

            For Each baseName As String In baseNames
                If baseName IsNot Nothing AndAlso baseName.Length > 0 Then
                    Me.resources(index) = New ResourceManager(baseName, assembly)
                    index += 1
                End If
            Next
        End Sub

        ''' <summary>
        ''' Double-checked: the lock is taken only until the loader exists, and the second check
        ''' inside keeps a second SR from being built.
        ''' </summary>
        Private Shared Function GetLoader() As SR
            If loader Is Nothing Then
                ' Double-checked lock instead of a static constructor to avoid deadlocks.
                '
                SyncLock GetType(SR)
                    If loader Is Nothing Then
                        loader = New SR()
                    End If
                End SyncLock
            End If

            Return loader
        End Function

        ''' <summary>
        ''' Retrives the resource associated with the name
        ''' </summary>
        ''' <param name="name">The resource to retrieve</param>
        ''' <returns>A string resource</returns>
        Public Shared Function [GetString](ByVal name As String) As String
            Return [GetString](Nothing, name)
        End Function

        ''' <summary>
        ''' Retrieves the resource associated with the name after applying the specified arguments
        ''' </summary>
        ''' <param name="name">The resource to retrieve</param>
        ''' <param name="args">An array of objects to format</param>
        ''' <returns>A string resource</returns>
        Public Shared Function [GetString](ByVal name As String, ByVal ParamArray args() As Object) As String
            Return [GetString](Nothing, name, args)
        End Function

        ''' <summary>
        ''' Retrieves the resource associated with the name with the given cultures locale
        ''' </summary>
        ''' <param name="culture">The resource to retrieve</param>
        ''' <param name="name">The resource to retrieve</param>
        ''' <returns>A string resource</returns>
        Public Shared Function [GetString](ByVal culture As CultureInfo, ByVal name As String) As String
            Return [GetString](culture, name, Nothing)
        End Function

        ''' <summary>
        ''' Retrieves the resource associated with the name with the given cultures locale after applying the specified arguments
        ''' </summary>
        ''' <param name="culture">The resource to retrieve</param>
        ''' <param name="name">The resource to retrieve</param>
        ''' <param name="args">An array of objects to format</param>
        ''' <returns>A string resource</returns>
        Public Shared Function [GetString](ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
            Return GetStringHelper(True, culture, name, args)
        End Function

        Private Shared Function GetStringHelper(ByVal allowCustomizedStrings As Boolean, ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
            Dim resourceString As String = Nothing

            If allowCustomizedStrings Then
                ' When allowed, a customized string wins over the resource string.
                resourceString = ResourceCustomizerLocator.Customizer.GetCustomizedString(name)
            End If

            If resourceString Is Nothing Then
                Dim loader As SR = SR.GetLoader()

                If loader Is Nothing Then
                    Return String.Empty
                End If

                resourceString = loader.[GetString](name, culture)

                ' A missing key yields an empty string, never Nothing.
                If resourceString Is Nothing Then
                    resourceString = String.Empty
                End If
            End If

            ' Formatting is skipped for strings of two characters or fewer, because the shortest
            ' placeholder, "{0}", is three. If String.Format throws, the unformatted string is
            ' returned.
            If args IsNot Nothing AndAlso args.Length > 0 AndAlso resourceString.Length > 2 Then
                Try
                    ' A Nothing provider makes String.Format use the current culture.
                    resourceString = String.Format(Nothing, resourceString, args)
                Catch
                End Try
            End If

            Return resourceString
        End Function

        Private Function [GetString](ByVal name As String, ByVal culture As CultureInfo) As String
            ' Get the string from one of the resource managers
            For Each resourceManager As ResourceManager In Me.resources
                ' A Nothing culture makes ResourceManager use the current UI culture.
                Dim resourceString As String = resourceManager.GetString(name, culture)

                If resourceString IsNot Nothing Then
                    Return resourceString
                End If
            Next

            Return Nothing
        End Function

        Public Shared Function GetUncustomizedString(ByVal name As String) As String
            Return GetUncustomizedString(Nothing, name)
        End Function

        ''' <summary>
        ''' Retrieves the resource associated with the name after applying the specified arguments
        ''' </summary>
        ''' <param name="name">The resource to retrieve</param>
        ''' <param name="args">An array of objects to format</param>
        ''' <remarks>Returns an uncustomized string. The same as <see cref="Infragistics.Win.Misc.SR.GetString(String, Object[])"/> except that it ignores any string customizations.</remarks>
        Public Shared Function GetUncustomizedString(ByVal name As String, ByVal ParamArray args() As Object) As String
            Return GetUncustomizedString(Nothing, name, args)
        End Function

        ''' <summary>
        ''' Retrieves the resource associated with the name with the given cultures locale
        ''' </summary>
        ''' <param name="culture">The resource to retrieve</param>
        ''' <param name="name">The resource to retrieve</param>
        ''' <returns>A string resource</returns>
        Public Shared Function GetUncustomizedString(ByVal culture As CultureInfo, ByVal name As String) As String
            Return GetUncustomizedString(culture, name, Nothing)
        End Function

        ''' <summary>
        ''' Retrieves the resource associated with the name with the given cultures locale after applying the specified arguments
        ''' </summary>
        ''' <param name="culture">The resource to retrieve</param>
        ''' <param name="name">The resource to retrieve</param>
        ''' <returns>A string resource</returns>
        ''' <remarks>Returns an uncustomized string. The same as <see cref="Infragistics.Win.Misc.SR.GetString(CultureInfo, String, Object[])"/> except that it ignores any string customizations.</remarks>
        Public Shared Function GetUncustomizedString(ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
            Return GetStringHelper(False, culture, name, args)
        End Function

        Public Shared Function [GetObject](ByVal name As String) As Object
            Return [GetObject](Nothing, name)
        End Function

        Public Shared Function [GetObject](ByVal culture As CultureInfo, ByVal name As String) As Object
            Dim loaderInstance As SR = SR.GetLoader()

            If loaderInstance Is Nothing Then
                Return Nothing
            End If

            ' Objects never go through ResourceCustomizer, only through the resource managers.
            Return loaderInstance.GetObject(name, culture)
        End Function

        Private Function [GetObject](ByVal name As String, ByVal culture As CultureInfo) As Object
            ' Get the object from one of the resource managers
            For Each resourceManager As ResourceManager In Me.resources
                Dim resourceObject As Object = resourceManager.GetObject(name, culture)

                If resourceObject IsNot Nothing Then
                    Return resourceObject
                End If
            Next

            Return Nothing
        End Function

        ' The loader is created lazily in GetLoader using a double-checked lock.
        '
        Private Shared loader As SR = Nothing
    End Class

#End Region ' SR

End Namespace
