' Defines a designer-only button tool that stands in a tools collection as a "new tool"
' placeholder, captioned from a localized resource string. The constructor ties the tool to the
' given collection and makes it its own root tool. Clone builds a fresh placeholder for the same
' collection and then copies state into it. The display defaults show text and hide images on
' toolbars and menus. VirtualTool lazily wraps the tool in a private adapter that reports the
' tool's owner, owning menu or toolbar, and UI element through IProvideToolCustomizeInfo.
Imports System

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinToolbars

Namespace Infragistics.Win.UltraWinToolbars.Design

	#Region "NewToolPlaceHolderTool"

    Friend Class NewToolPlaceHolderTool
        Inherits ButtonTool

        ''' <summary>
        ''' Kept so Clone can attach each copy to the same collection as the original.
        ''' </summary>
        Private owningCollection As ToolsCollection
        ''' <summary>
        ''' Created on first read of VirtualTool and cached afterwards.
        ''' </summary>
        Private virtualToolValue As IProvideToolCustomizeInfo

        Friend Sub New(ByVal owningTools As ToolsCollection)

            ' The key is left empty; only the caption identifies the placeholder to the user.
            MyBase.New("")
            Me.SharedProps.Caption = SR.GetString("NewToolPlaceHolderCaption")
            Me.owningCollection = owningTools
            ' Calls the base added-to-collection notification directly with owningTools; the
            ' constructor itself never adds the tool to that collection.
            MyBase.OnAddedToCollection(owningTools)
            ' The shared properties treat this instance as their root tool, so caption and other
            ' shared settings belong to the placeholder itself.
            Me.SharedProps.InternalSetRootTool(Me)
        End Sub

        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            ' Going through the constructor first gives the copy its caption, collection and root
            ' setup, and InitializeFrom then copies the remaining state over it.
            Dim t As New NewToolPlaceHolderTool(Me.owningCollection)
            t.InitializeFrom(Me, cloneNewInstance)

            Return t

        End Function

        Protected Overrides Sub ResolveAppearancePhase(ByVal phase As ToolBase.AppearanceResolutionPhase, ByVal manager As UltraToolbarsManager, ByVal menuSettings As MenuSettings, ByVal toolbarSettings As ToolbarSettings, ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags, ByVal editArea As Boolean, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean, ByVal largeImages As Boolean)
            ' Passes every argument through unchanged, so the placeholder resolves its appearance
            ' exactly as a plain ButtonTool does.
            MyBase.ResolveAppearancePhase(phase, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
        End Sub

#Region "Display text/image"

        ' Text should be displayed regardless
        '
        Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysTextOnToolbars() As Boolean
            Get
                Return True
            End Get
        End Property

        ' Why show an image?
        '
        Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysImageOnToolbars() As Boolean
            Get
                Return False
            End Get
        End Property

        ' Why show an image?
        '
        Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysImageOnMenus() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region 'Display text/image

#Region "VirtualTool"

        Friend ReadOnly Property VirtualTool() As IProvideToolCustomizeInfo
            Get
                If Me.virtualToolValue Is Nothing Then
                    ' The adapter is built once, so every caller gets the same instance for the
                    ' life of the tool.
                    Me.virtualToolValue = New NewToolPlaceHolderInfo(Me)
                End If

                Return Me.virtualToolValue
            End Get
        End Property

#End Region 'VirtualTool

#Region "NewToolPlaceHolderInfo"

        ''' <summary>
        ''' Exposes customize information without giving the placeholder a public interface
        ''' implementation of its own. Every member forwards to an internal member of the wrapped
        ''' tool, so it holds no state beyond that reference and always reflects the tool's current
        ''' ownership.
        ''' </summary>
        Private Class NewToolPlaceHolderInfo
            Implements IProvideToolCustomizeInfo

            ''' <summary>
            ''' Set once by the constructor; every property below dereferences it.
            ''' </summary>
            Private tool As NewToolPlaceHolderTool = Nothing

            Friend Sub New(ByVal tool As NewToolPlaceHolderTool)
                Me.tool = tool
            End Sub

            Private ReadOnly Property OwnerIsMenu() As Boolean Implements IProvideToolCustomizeInfo.OwnerIsMenu
                Get
                    Return Me.tool.OwnerIsMenuInternal
                End Get
            End Property

            Private ReadOnly Property OwnerIsToolbar() As Boolean Implements IProvideToolCustomizeInfo.OwnerIsToolbar
                Get
                    Return Me.tool.OwnerIsToolbarInternal
                End Get
            End Property

            Private ReadOnly Property OwningMenu() As PopupMenuTool Implements IProvideToolCustomizeInfo.OwningMenu
                Get
                    Return Me.tool.OwningMenuInternal
                End Get
            End Property

            Private ReadOnly Property OwningToolbar() As UltraToolbar Implements IProvideToolCustomizeInfo.OwningToolbar
                Get
                    Return Me.tool.OwningToolbarInternal
                End Get
            End Property

            Private ReadOnly Property ToolUIElement() As UIElement Implements IProvideToolCustomizeInfo.UIElement
                Get
                    Return Me.tool.UIElement
                End Get
            End Property

        End Class

#End Region 'NewToolPlaceHolderInfo

    End Class

#End Region

End Namespace
