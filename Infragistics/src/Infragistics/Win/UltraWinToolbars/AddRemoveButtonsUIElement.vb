' Builds the element for the add/remove buttons menu item, drawing its border to show whether the
' quick customize menus are open and whether the item is hovered or active. OnMouseEnter and
' OnMouseLeave keep a private hover flag that BorderStyle reads. Toolbar recovers the owning
' toolbar from the element's primary context, and both border properties reach the
' QuickCustomizeTool through it. Double-click is overridden with an empty body, so it does nothing
' here.
#Region "Imports"

Imports Infragistics.Shared
Imports Infragistics.Win


#End Region ' Imports 

Namespace Infragistics.Win.UltraWinToolbars
    
#Region "ToolbarUIElement"

#Region "AddRemoveButtonsUIElement"

    Public Class AddRemoveButtonsUIElement
        Inherits PopupMenuItemUIElement


#Region "Constructor"

        Friend Sub New(ByVal parent As UIElement, ByVal menuItem As AddRemoveButtonsMenuItem)
            MyBase.New(parent, CType(menuItem, MenuItemBase))
        End Sub
#End Region

#Region "Tool"

        ''' <summary>
        ''' Set by OnMouseEnter and cleared by OnMouseLeave; BorderStyle uses it to choose the hover
        ''' border.
        ''' </summary>
        Private mouseOverElement As Boolean = False

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' This is checked first, so when MSColors is set no sides are drawn, whatever the
                ' menu state below.
                If ToolbarsManager.MSColors IsNot Nothing Then
                    Return CType(0, System.Windows.Forms.Border3DSide)
                End If


                Dim tool As QuickCustomizeTool = Me.Toolbar.QuickCustomizeTool

                ' If the popup is open then make the button look pressed.
                '
                If Not (tool Is Nothing) AndAlso _
                        Me.Toolbar.QuickCustomizeTool.IsAddRemoveButtonsMenuOpen AndAlso tool.ToolbarsManager.Style = ToolbarStyle.Office2003 Then
                    ' The side facing the dropdown is left open. For example, with the menu Below,
                    ' Left, Top and Right are returned and the bottom edge joins the popup.
                    Select Case tool.DropDownLocation
                        Case DropDownLocation.Below
                            Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right

                        Case DropDownLocation.Above
                            Return Border3DSide.Left Or Border3DSide.Bottom Or Border3DSide.Right

                        Case DropDownLocation.Left
                            Return Border3DSide.Top Or Border3DSide.Bottom Or Border3DSide.Right

                        Case DropDownLocation.Right
                            Return Border3DSide.Top Or Border3DSide.Bottom Or Border3DSide.Left

                        Case Else
                            Return MyBase.BorderSides

                    End Select
                Else
                    ' Any case except an open Office2003 add/remove menu draws all four sides, and
                    ' BorderStyle decides how they look.
                    Return Border3DSide.All
                End If
            End Get
        End Property

#End Region

#Region "Border"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Return the pressed style if the menu is dropped down
                If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                    If Me.Toolbar.QuickCustomizeTool.IsAddRemoveButtonsMenuOpen Then
                        Return UIElementBorderStyle.InsetSoft
                    End If
                Else ' Office2003 style
                    ' If the menu is open, then we should display no border.
                    '
                    If ToolbarStyle.Office2003 = ToolbarsManager.Style AndAlso Me.Toolbar.QuickCustomizeTool.IsToolbarPickerMenuOpen Then
                        Return UIElementBorderStyle.None
                    ElseIf ToolbarsManager.MSColors IsNot Nothing AndAlso Me.Toolbar.QuickCustomizeTool.IsToolbarPickerMenuOpen Then
                        Return UIElementBorderStyle.Solid
                    End If
                End If

                ' Priority runs from the open-menu checks above, to hover or active drawing here,
                ' to no border at all. Office2000 uses InsetSoft and other styles use Solid.
                If Me.mouseOverElement OrElse Me.MenuItem.DrawAsActive Then
                    If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                        Return UIElementBorderStyle.InsetSoft
                    Else
                        Return UIElementBorderStyle.Solid
                    End If
                End If


                ' Return the borderless style
                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region

#Region "Double Click"

        ' Overrode the base and added and empty implementation since this element
        ' doesn't support adjustable borders. Otherwise, it would delegate to the
        ' top level ViewStyleBase
        ' 
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
        End Sub

#End Region

#Region "OnMouseEnter"

        Protected Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()

            Me.mouseOverElement = True
        End Sub

#End Region

#Region "OnMouseLeave"

        Protected Overrides Sub OnMouseLeave()
            MyBase.OnMouseLeave()

            Me.mouseOverElement = False
        End Sub

#End Region

        Public ReadOnly Property Toolbar() As UltraToolbar

            Get
                ' Returns Nothing when the primary context is not an AddRemoveButtonsMenuItem.
                Dim menuItem As AddRemoveButtonsMenuItem = TryCast(Me.PrimaryContext, AddRemoveButtonsMenuItem)

                If menuItem IsNot Nothing Then
                    Return menuItem.Toolbar
                End If

                Return Nothing
            End Get
        End Property
    End Class
#End Region

#End Region

End Namespace
