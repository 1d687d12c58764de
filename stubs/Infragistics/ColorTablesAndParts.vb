' Stand-in for members of the code base's classes that none of their files holds (the constructors of
' ImageAndTextUIElementEx and ImageAndTextButtonUIElement, which callers create with a parent element), and for
' the vendor classes those files name and no file holds (EditorWithMask's accessible text manager, the theme
' colour tables, the Misc resource anchor, the expandable group box's control collection). Written from the
' callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win

    Partial Public Class ImageAndTextUIElementEx
        ''' <summary>Creates the element inside parent; it is its own image and text provider.</summary>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Partial Public Class ImageAndTextButtonUIElement
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Sub New(ByVal parent As UIElement, ByVal buttonType As UIElementButtonType)
            MyBase.New(parent, buttonType)
        End Sub
    End Class

    ''' <summary>The masked editor's text accessibility helper: Windows accessibility only, nothing to do here.</summary>
    Partial Public Class EditorWithMask
        Public NotInheritable Class AccessibleTextManager
            Private Sub New()
            End Sub

            Public Shared Sub VerifyNativeWindowWasCreated(ByVal control As Control)
            End Sub
        End Class
    End Class

    ''' <summary>Change notification of a control: the property change it carries.</summary>
    Public Class PropertyChangedEventArgs
        Inherits EventArgs

        Private ReadOnly _changeInfo As Infragistics.Shared.PropChangeInfo

        Public Sub New(ByVal changeInfo As Infragistics.Shared.PropChangeInfo)
            Me._changeInfo = changeInfo
        End Sub

        Public ReadOnly Property ChangeInfo() As Infragistics.Shared.PropChangeInfo
            Get
                Return Me._changeInfo
            End Get
        End Property
    End Class

    Public Delegate Sub PropertyChangedEventHandler(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    ''' <summary>The Windows XP menu highlight colours.</summary>
    Partial Public NotInheritable Class XPItemColor
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property HighlightMouseDown() As Color
            Get
                Return Color.FromArgb(152, 181, 226)
            End Get
        End Property

        Public Shared ReadOnly Property HighlightStateToolPressed() As Color
            Get
                Return Color.FromArgb(212, 213, 216)
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseOver() As Color
            Get
                Return Color.FromArgb(182, 189, 210)
            End Get
        End Property
    End Class

    ''' <summary>The Visual Studio 2005 toolbar colours.</summary>
    Partial Public NotInheritable Class VisualStudio2005ColorTable
        Private Sub New()
        End Sub

        Private Shared _colors As VisualStudio2005Colors

        ''' <summary>The colour table (a MicrosoftColorTable) of this look.</summary>
        Public Shared ReadOnly Property Colors() As VisualStudio2005Colors
            Get
                If _colors Is Nothing Then _colors = New VisualStudio2005Colors()
                Return _colors
            End Get
        End Property

        Partial Public NotInheritable Class VisualStudio2005Colors
            Inherits SystemColorsTable
            Public Overrides ReadOnly Property ToolbarGradientDark() As Color
                Get
                    Return Color.FromArgb(195, 195, 176)
                End Get
            End Property

            Public Overrides ReadOnly Property ToolbarGradientLight() As Color
                Get
                    Return Color.FromArgb(250, 249, 245)
                End Get
            End Property

            Public ReadOnly Property DropDownButtonGradientLight() As Color
                Get
                    Return Color.FromArgb(250, 249, 245)
                End Get
            End Property

            Public ReadOnly Property DropDownButtonGradientDark() As Color
                Get
                    Return Color.FromArgb(224, 223, 214)
                End Get
            End Property
        End Class
    End Class

    ''' <summary>The Office 2003 tool colours, read as shared members of the Office 2003 colour table.</summary>
    Partial Public NotInheritable Class Office2003Colors

        Public Shared ReadOnly Property ToolBorder() As Color
            Get
                Return Office2003ColorTable.Colors.ToolBorder
            End Get
        End Property

        Public Shared ReadOnly Property ToolbarGradientLight() As Color
            Get
                Return Office2003ColorTable.Colors.ToolbarGradientLight
            End Get
        End Property

        Public Shared ReadOnly Property ToolbarGradientDark() As Color
            Get
                Return Office2003ColorTable.Colors.ToolbarGradientDark
            End Get
        End Property

        Public Shared ReadOnly Property HighlightNotPressedGradientLight() As Color
            Get
                Return Office2003ColorTable.Colors.HighlightNotPressedGradientLight
            End Get
        End Property

        Public Shared ReadOnly Property HighlightNotPressedGradientDark() As Color
            Get
                Return Office2003ColorTable.Colors.HighlightNotPressedGradientDark
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseDownGradientLight() As Color
            Get
                Return Office2003ColorTable.Colors.HighlightMouseDownGradientLight
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseDownGradientDark() As Color
            Get
                Return Office2003ColorTable.Colors.HighlightMouseDownGradientDark
            End Get
        End Property
    End Class

    ''' <summary>The explorer bar theme parts (no theme renderer here: XPThemes.Explorer draws nothing).</summary>
    Public NotInheritable Class ThemedExplorer
        Private Sub New()
        End Sub

        Public Enum ExplorerButtonType
            NormalGroupCollapse
            NormalGroupExpand
            SpecialGroupCollapse
            SpecialGroupExpand
        End Enum

        Public Enum ExplorerButtonState
            Normal
            Hot
            Pressed
        End Enum
    End Class

End Namespace

Namespace Infragistics.Win.Misc

    ''' <summary>The type whose namespace anchors the Misc library's embedded resources.</summary>
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

    ''' <summary>The controls of an expandable group box: what is added goes into its panel.</summary>
    Public Class ExpandableGroupBoxControlCollection
        Inherits Control.ControlCollection

        Private ReadOnly _groupBox As UltraExpandableGroupBox

        Public Sub New(ByVal owner As UltraExpandableGroupBox)
            MyBase.New(owner)
            Me._groupBox = owner
        End Sub

        Public Overrides Sub Add(ByVal value As Control)
            If TypeOf value Is UltraExpandableGroupBoxPanel OrElse Me._groupBox.Panel Is Nothing Then
                MyBase.Add(value)
            Else
                Me._groupBox.Panel.Controls.Add(value)
            End If
        End Sub
    End Class

End Namespace
