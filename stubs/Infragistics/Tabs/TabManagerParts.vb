' Stand-in part of the control vendor's TabManager (Infragistics.Win.UltraWinTabs; the rest is in
' stubs/Infragistics/Common/TabManager.vb): the settings and hooks a tab manager of the Tabs family overrides (the
' tabbed MDI's tab group manager). Written from the callers in Infragistics (MdiTabGroup.MdiTabGroupManager).

Namespace Infragistics.Win.UltraWinTabs

    Partial Public MustInherit Class TabManager

        ''' <summary>Whether the strip shows a close button.</summary>
        Protected Overridable ReadOnly Property AllowClose() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Where the strip's buttons stand across it.</summary>
        Protected Overridable ReadOnly Property ButtonAlignment() As VAlign
            Get
                Return VAlign.Middle
            End Get
        End Property

        ''' <summary>Whether a tab that does not fit is shown cut.</summary>
        Protected Overridable ReadOnly Property ShowPartialTabs() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Whether the strip shows the button that lists every tab.</summary>
        Protected Overridable ReadOnly Property ShowTabListButton() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property TabListContextMenuStyle() As Infragistics.Win.IGControls.MenuStyle
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The room left around the tab area.</summary>
        Protected Overridable ReadOnly Property TabAreaMargins() As Margins
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The object that moves tabs by dragging them.</summary>
        Protected Overridable Function CreateDragManager() As TabDragManager
            Return New TabDragManager(Me)
        End Function

        Protected Overridable Sub ResolveCloseButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal buttonState As UIElementButtonState)
        End Sub

        Protected Overridable Sub ResolveTabListButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal buttonState As UIElementButtonState)
        End Sub

        ''' <summary>The close button was clicked.</summary>
        Protected Overridable Sub CloseButtonClick()
        End Sub

        ''' <summary>True when the mouse down on the tab was handled and the tab is not to be clicked.</summary>
        Protected Overridable Function MouseDownTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As MouseEventArgs) As Boolean
            Return Me.AfterMouseDownTab(element, tab, e)
        End Function

        ''' <summary>The image list the tab's image comes from: the provider's.</summary>
        Protected Overridable Function GetImageList(ByVal tab As ITabItem) As ImageList
            Dim provider As ITabProvider = Me.TabProvider
            Return If(provider Is Nothing, Nothing, provider.ImageList)
        End Function

        ''' <summary>The image shown for the tab in the tab list.</summary>
        Protected Overridable Function GetTabListItemImage(ByVal tab As ITabItem) As Image
            Return Nothing
        End Function

    End Class

End Namespace
