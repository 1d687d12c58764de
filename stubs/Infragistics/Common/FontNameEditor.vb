' Stand-in for the control vendor's FontNameEditor (Infragistics.Win), which is not in the code base.
' A combo editor whose list is the installed font families (data value and text: the family name). Written from
' the callers in Infragistics.
Imports System.Drawing.Text

Namespace Infragistics.Win

    Public Class FontNameEditor
        Inherits EditorWithCombo

        Private _list As ValueList
        Private _showFontNamesInFont As Boolean = True
        Private _showFontTypeIndicator As Boolean = True

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

        ''' <summary>The list of font names (filled on first use).</summary>
        Public ReadOnly Property InternalValueList() As ValueList
            Get
                If Me._list Is Nothing Then
                    Me._list = New ValueList()
                    Me.RefreshList()
                End If
                Return Me._list
            End Get
        End Property

        Public ReadOnly Property ValueList() As IValueList
            Get
                Return Me.InternalValueList
            End Get
        End Property

        ''' <summary>Reads the installed font families again.</summary>
        Public Sub RefreshList()
            If Me._list Is Nothing Then
                Dim unused As ValueList = Me.InternalValueList
                Return
            End If
            Me._list.ValueListItems.Clear()
            Using fonts As New InstalledFontCollection()
                For Each family As FontFamily In fonts.Families
                    Me._list.ValueListItems.Add(family.Name, family.Name)
                Next
            End Using
        End Sub

        ''' <summary>True for fonts of symbols rather than letters.</summary>
        Public Function IsSymbolFont(ByVal fontName As String) As Boolean
            If String.IsNullOrEmpty(fontName) Then Return False
            Dim lower As String = fontName.ToLowerInvariant()
            Return lower.Contains("symbol") OrElse lower.Contains("dings") OrElse lower.Contains("webdings") OrElse lower.Contains("marlett")
        End Function

        Public Property ShowFontNamesInFont() As Boolean
            Get
                Return Me._showFontNamesInFont
            End Get
            Set(ByVal value As Boolean)
                Me._showFontNamesInFont = value
            End Set
        End Property

        Public Property ShowFontTypeIndicator() As Boolean
            Get
                Return Me._showFontTypeIndicator
            End Get
            Set(ByVal value As Boolean)
                Me._showFontTypeIndicator = value
            End Set
        End Property

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As FontNameEditor = TryCast(source, FontNameEditor)
            If other IsNot Nothing Then
                Me._showFontNamesInFont = other._showFontNamesInFont
                Me._showFontTypeIndicator = other._showFontTypeIndicator
                Me._list = Nothing
            End If
            MyBase.InitializeFrom(source)
        End Sub
    End Class

End Namespace
