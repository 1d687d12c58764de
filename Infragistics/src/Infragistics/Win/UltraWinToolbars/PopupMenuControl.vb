Imports System
Imports Infragistics
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Diagnostics
Imports Infragistics.Win.UltraWinToolbars


Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    '''   A popup control used to display a menu-based popup.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class PopupMenuControl
        Inherits PopupControlBase

#Region "Member Variables"

        ''' <summary>
        ''' Created on the first GetControlUIElement call and reused after that.
        ''' </summary>
        Private mainElement As PopupMenuControlUIElement = Nothing
        ''' <summary>
        ''' Set only for toolbar-style popups. For menu-style popups it is Nothing.
        ''' </summary>
        Private dockArea As UltraToolbarsDockArea = Nothing

#End Region

#Region "Constructors"

        Friend Sub New(ByVal menuAgent As MenuAgentBase)
            MyBase.New(menuAgent)
        End Sub

        Friend Sub New(ByVal menuAgent As MenuAgentBase, ByVal dockArea As UltraToolbarsDockArea)
            MyBase.New(menuAgent)
            Me.dockArea = dockArea
        End Sub


#End Region

#Region "Create"

        Friend Shared Function Create(ByVal menuAgent As MenuAgentBase) As PopupMenuControl
            Return Create(menuAgent, Nothing)
        End Function

        ''' <summary>
        ''' Asserts and demands window permission, then builds a PopupMenuControlTrusted. If any
        ''' step throws, a plain PopupMenuControl is returned instead, without the dialog-key
        ''' handling. The caller therefore always receives a control.
        ''' </summary>
        Friend Shared Function Create(ByVal menuAgent As MenuAgentBase, ByVal dockArea As UltraToolbarsDockArea) As PopupMenuControl
            Try
                Dim permission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                permission.Assert()
                permission.Demand()
                Return CreatePopupMenuControlFull(menuAgent, dockArea)
            Catch e As Exception
                Return New PopupMenuControl(menuAgent, dockArea)
            End Try
        End Function

        Private Shared Function CreatePopupMenuControlFull(ByVal menuAgent As MenuAgentBase, ByVal dockArea As UltraToolbarsDockArea) As PopupMenuControl
            Try
                Return New PopupMenuControlTrusted(menuAgent, dockArea)
            Catch e As Exception
                Return New PopupMenuControl(menuAgent, dockArea)
            End Try
        End Function


#End Region

#Region "Base Overrides"

        ''' <summary>
        '''   Processes a mnemonic character.
        ''' </summary>
        ''' <param name="charCode">The character to process.</param>
        ''' <returns>true if the character was processed as a mnemonic by the control. Otherwise, false.</returns>
        ''' <remarks>
        '''   <p class="note">
        '''     <b>Note:</b> Mnemonic characters are used to provide access to one of several controls displayed on a form. Mnemonics are generally designated with an underlined character in the control's Text property. By calling this method of a developed custom control, you can determine if the mnemonic is an acceptable character. You can also provide additional processing for the mnemonic by overriding this method.
        '''  </p>
        ''' </remarks>
        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            ' Outside customize mode, mnemonics go to the manager so they select menu items. While
            ' customizing, default handling applies.
            If Me.ToolbarsManager IsNot Nothing AndAlso Not Me.ToolbarsManager.Customizing Then
                Return Me.ToolbarsManager.ProcessMnemonic(charCode)
            Else
                Return MyBase.ProcessMnemonic(charCode)
            End If
        End Function

        ''' <summary>
        '''   Gets a value indicating whether animation should be done during display of the popup.
        ''' </summary>
        ''' <remarks>
        '''   <p class="note">
        '''     <b>Note:</b> This property may be overridden by derived classes. If the property is overridden, the <see cref="P:Infragistics.Win.UltraWinToolbars.PopupControlBase.AnimationType"/> property is used to determine the style of animation if the derived class is willing to perform animation.
        '''   </p>
        ''' </remarks>
        Protected Friend Overrides ReadOnly Property SupportsAnimation() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "GetControlUIElement"

        Protected Friend Overrides Function GetControlUIElement() As Win.ControlUIElementBase
            If Me.mainElement Is Nothing Then
                Me.mainElement = New PopupMenuControlUIElement(Me)
            End If

            Return Me.mainElement
        End Function

#End Region

    End Class


End Namespace
