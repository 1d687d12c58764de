Imports System.ComponentModel
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar
Public Class ItemUIElementBase
    Inherits UIElement
    Implements IToolTipItem

#Region "Constructors"
    ''' ---------------------------------------------------------------------
    ''' <summary>
    '''     Initializes a new instance of <see cref="ItemUIElementBase"/>.
    ''' </summary>
    ''' <param name="parent">Parent <see cref="ItemAreaInnerUIElement"/> object.</param>
    ''' <param name="item">Item whose visuals are displayed in the UI element.</param>
    ''' ---------------------------------------------------------------------
    Public Sub New(ByVal parent As ItemAreaInnerUIElement, ByVal item As UltraExplorerBarItem)
        MyBase.New(parent)

        Me.InitializeElement(item)

    End Sub
#End Region 'Constructors

#Region "Methods"
    ''' <summary>
    ''' Any item accepts a drop in its bottom half, but only the first visible item accepts one in
    ''' its top half.
    ''' </summary>
    Friend Function IsValidDropLocation(ByVal point As Point) As Boolean
        ' only top half of first visible
        If Me.Item.VisibleIndex = 0 AndAlso Me.IsPointInDropArea(True, point) Then
            Return True
        End If
        ' bottom half of all
        If Me.IsPointInDropArea(False, point) Then
            Return True
        End If
        Return False
    End Function

    Friend Function IsPointInDropArea(ByVal top As Boolean, ByVal point As Point) As Boolean
        Dim dropRect As Rectangle
        ' Integer division splits the rows unevenly. A height of 21 gives halves of 10, so the
        ' middle row 10 is in neither drop area.
        Dim halfRowHeight As Integer = Me.Rect.Height \ 2
        If top Then
            dropRect = New Rectangle(Me.Rect.Left, Me.Rect.Top, Me.Rect.Width, halfRowHeight)
        Else
            dropRect = New Rectangle(Me.Rect.Left, Me.Rect.Bottom - halfRowHeight, Me.Rect.Width, halfRowHeight)
        End If
        If dropRect.Contains(point) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' PrimaryContext must be set first, because Item reads it.
    ''' </summary>
    Friend Sub InitializeElement(ByVal barItem As UltraExplorerBarItem)
        Me.PrimaryContext = barItem

        ' Separators get no tooltip unless tooltip text is set explicitly. The tooltip choice is
        ' fixed here, so later ShowToolTips changes apply only after this is called again.
        If Me.Item.IsSeparatorStyle AndAlso Not IsToolTipTextExplicitlySet Then
            Me.ToolTipItem = Nothing
        ElseIf Me.Item.SettingsResolved.ShowToolTips Then
            Me.ToolTipItem = Me
        Else
            Me.ToolTipItem = Nothing
        End If
    End Sub
#End Region 'Methods

#Region "Properties"
#Region "Public "
    ''' ---------------------------------------------------------------------
    ''' <summary>
    '''     Returns the <see cref="UltraExplorerBarItem"/> associated with 
    '''     the <see cref="ItemUIElementBase"/>.
    ''' </summary>
    ''' ---------------------------------------------------------------------
    Public ReadOnly Property Item() As UltraExplorerBarItem
        Get
            Return TryCast(Me.PrimaryContext, UltraExplorerBarItem)
        End Get
    End Property
#End Region 'Public 

#Region "Friend"

#Region "NewLayoutSystem Had To Add"

    ''' ---------------------------------------------------------------------
    ''' <summary>
    '''     Returns true for associated <see cref="IToolTipItem"/> interface
    '''     if the tool tip text is explicitly set.
    ''' </summary>
    ''' ---------------------------------------------------------------------
    Friend ReadOnly Property IsToolTipTextExplicitlySet() As Boolean

        Get
            Return Me.Item.ToolTipText IsNot Nothing AndAlso Me.Item.ToolTipText.Length > 0
        End Get

    End Property

    Friend ReadOnly Property ToolTipLocation() As Point

        Get

            Dim mousePosition As Point = System.Windows.Forms.Cursor.Position
            ' Cursor.Position is in screen coordinates. A cursor at (100, 200) puts the tooltip at
            ' (100, 220).
            mousePosition.Offset(0, 20)

            Return mousePosition

        End Get

    End Property

    Friend ReadOnly Property ToolTipMaxWidth() As Integer

        Get

            ' 120 is used only when neither a text element nor an embeddable element is found. A
            ' text element's width takes precedence.
            Dim defaultValue As Integer = 120
            Dim maxWidth As Integer = defaultValue

            Dim textElement As TextUIElement = TryCast(Me.GetDescendant(GetType(TextUIElement)), TextUIElement)
            If textElement Is Nothing Then

                Dim emebeddableElement As EmbeddableUIElementBase = TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)

                If Not emebeddableElement Is Nothing Then
                    maxWidth = emebeddableElement.Rect.Width
                End If

            Else
                maxWidth = textElement.Rect.Width
            End If


            Return maxWidth

        End Get
    End Property

    Friend ReadOnly Property IsTextFullyVisible() As Boolean

        Get

            ' Nothing counts as fully visible, so no tooltip appears unless text is set
            ' explicitly. An empty string goes on to the embeddable check.
            If Me.Item.Text Is Nothing Then
                Return True
            Else
                Dim emebeddableElement As EmbeddableUIElementBase = TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)

                Return (emebeddableElement Is Nothing OrElse emebeddableElement.IsDataFullyVisible)
            End If

        End Get

    End Property

#End Region ' NewLayoutSystem

#End Region 'Friend
#End Region 'Properties

#Region "Overrides"


    Private Function GetToolTipInfo(ByVal mousePosition As System.Drawing.Point, _
                                    ByVal element As UIElement, _
                                    ByVal previousToolTipElement As UIElement, _
                                    ByVal toolTipInfo As ToolTipInfo) As ToolTipInfo Implements IToolTipItem.GetToolTipInfo

        ' This is rechecked on each request because the item may be disabled or have tooltips
        ' turned off after the element was initialised. toolTipInfo is then returned unchanged.
        If Not Me.Item.SettingsResolved.Enabled OrElse Not Me.Item.SettingsResolved.ShowToolTips Then
            Return toolTipInfo
        End If

        '   No tooltip if the text is not explicitly set and is fully visible
        If Not Me.IsToolTipTextExplicitlySet AndAlso Me.IsTextFullyVisible Then
            Return toolTipInfo
        End If

        '   Set text
        toolTipInfo.ToolTipText = Me.Item.ToolTipTextResolved

        '   Set location
        toolTipInfo.Location = Me.ToolTipLocation

        ' if item text is set to multiline, then allow the tooltip to show multiline if necessary
        If Me.Item.SettingsResolved.MaxLines > 1 Then
            toolTipInfo.MaxWidth = Me.ToolTipMaxWidth
        End If


        Return toolTipInfo
    End Function 'GetToolTipInfo

    ''' <summary>
    ''' Returns boolean value indicating UIElement 
    ''' is AccessibleElement 
    ''' </summary>
    Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the accessible object of the associated item.
    ''' </summary>
    Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
        Get
            Return Me.Item.AccessibilityObject
        End Get
    End Property

#End Region 'Overrides

End Class 'ItemUIElementBase
End Namespace
