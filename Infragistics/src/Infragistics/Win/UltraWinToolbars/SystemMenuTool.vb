Imports System.Runtime.InteropServices

Namespace Infragistics.Win.UltraWinToolbars

#Region "SystemMenuTool Class"
    ''' <summary>
    ''' Popup menu tool that mirrors a native menu handle. Each native item becomes a child tool,
    ''' and each submenu becomes a nested SystemMenuTool whose owner is this tool.
    ''' </summary>
    Friend NotInheritable Class SystemMenuTool
        Inherits Infragistics.Win.UltraWinToolbars.PopupMenuTool
        Private hMenu As IntPtr
        Private owner As Object = Nothing

        ''' <summary>
        ''' The owner is stored as given and returned by ActualOwner. For nested submenus it is the
        ''' parent SystemMenuTool.
        ''' </summary>
        Friend Sub New(ByVal owner As Object, ByVal hMenu As IntPtr)
            MyBase.New(String.Empty)
            Me.owner = owner
            Me.hMenu = hMenu
            ' let the tool know that it shouldn't serialize the tools or
            ' reset the tools collection
            Me.SharedProps.InternalSetRootTool(Me)
        End Sub

        Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As System.Drawing.Size
            If Me.OwnerIsMenuInternal Then
                Return MyBase.CalculateLogicalSizeOfToolInstance()
            Else
                ' Off menus the tool shows only its image (see the DefaultInstance properties
                ' below), so it takes a fixed 16x16 slot.
                Return New Size(16, 16)
            End If
        End Function

        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            ' The clone shares the same native menu handle and owner; it reads the same menu
            ' rather than a copy.
            Dim newTool As New SystemMenuTool(Me.owner, Me.hMenu)

            Call newTool.InitializeFrom(Me, cloneNewInstance)
            Return newTool
        End Function

        Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysTextOnToolbars() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysImageOnToolbars() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnPopulate()
            Me.PopuplateMenu(True)
        End Sub

        Protected Overrides Sub ResolveAppearancePhase( _
                                                       ByVal phase As AppearanceResolutionPhase, _
                                                       ByVal manager As UltraToolbarsManager, _
                                                       ByVal menuSettings As MenuSettings, _
                                                       ByVal toolbarSettings As ToolbarSettings, _
                                                       ByRef appearance As AppearanceData, _
                                                       ByRef requestedProps As AppearancePropFlags, _
                                                       ByVal editArea As Boolean, _
                                                       ByVal drawAsActive As Boolean, _
                                                       ByVal drawAsPressed As Boolean, _
                                                       ByVal largeImages As Boolean _
                                                       )

            ' Hot-tracked and pressed looks are not resolved for this tool, so it keeps its base
            ' appearance while hovered or pressed.
            Select Case phase
                Case AppearanceResolutionPhase.HotTrack, _
                        AppearanceResolutionPhase.Pressed
                    Return
            End Select

            MyBase.ResolveAppearancePhase( _
             phase, manager, menuSettings, toolbarSettings, appearance, _
             requestedProps, editArea, drawAsActive, drawAsPressed, largeImages _
             )
        End Sub

        Friend ReadOnly Property Handle() As IntPtr
            Get
                Return Me.hMenu
            End Get
        End Property

        Friend ReadOnly Property ActualOwner() As Object
            Get
                Return Me.owner
            End Get
        End Property

        ''' <summary>
        ''' Builds one child tool from a MENUITEMINFO that PopuplateMenu has already filled.
        ''' textbuff must hold at least 2048 bytes, the size passed to GetMenuStringApi.
        ''' </summary>
        Private Sub AddItemHelper( _
                            ByRef mii As NativeWindowMethods.MENUITEMINFO, _
                            ByVal position As Integer, _
                            ByVal textbuff As IntPtr, _
                            ByVal separatorFound As Boolean)

            Dim text As String = String.Empty
            Dim shortcutstr As String = String.Empty
            Dim tool As ToolBase

            ' cch is zero for items without text; their caption and shortcut string stay empty.
            If mii.cch <> 0 Then
                ' 1024 = MF_BYPOSITION
                NativeWindowMethods.GetMenuStringApi( _
              Me.hMenu, CType(position, UInt32), textbuff, 2048, _
              1024 _
              )

                text = Marshal.PtrToStringAnsi(textbuff)
                ' Only the first tab splits the text. For example, "Close" + Tab + "Alt+F4" gives
                ' the caption "Close" and the shortcut string "Alt+F4".
                Dim index As Integer = text.IndexOf(ControlChars.Tab)

                If index >= 0 Then
                    shortcutstr = text.Substring(index + 1)
                    text = text.Substring(0, index)
                End If
            End If

            If mii.hSubMenu <> IntPtr.Zero Then
                ' The submenu's items are read when its own OnPopulate runs, not here.
                tool = New SystemMenuTool(Me, mii.hSubMenu)
                tool.SharedProps.Caption = text
            Else
                ' 8 = MF_CHECKED
                tool = New SystemActionTool(CStr(position), Me, CInt(mii.wID), (mii.fState And 8UI) = 8UI, text)
            End If

            ' The tool is added first; its shortcut, enabled state, group start and image are set
            ' on it afterwards.
            Me.Tools.AddHelper(tool, False, -1)

            If shortcutstr.Length > 0 Then
                ' A result of 0 means no Shortcut value was recognized from the label.
                tool.SharedProps.Shortcut = Utilities.ParseShortcutString(shortcutstr)
                ' fall back to the standard shortcuts of the next window
                ' and close commands
                If tool.SharedProps.Shortcut = 0 AndAlso TypeOf tool Is Infragistics.Win.UltraWinToolbars.SystemActionTool Then
                    Select Case CInt(mii.wID)
                        Case 61504
                            tool.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlF6
                        Case 61536
                            tool.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlF4
                    End Select
                End If
                ' shortcutstr is the user-friendly shortcut string that should
                ' be initialized on the tool so that the tools user interface
                ' (say an ultra popup menu) can display it properly
                '
                If tool.SharedProps.Shortcut <> 0 Then
                    ' The display string is stored only when a Shortcut value exists, whether
                    ' parsed or taken from the fallback above.
                    tool.SharedProps.InitializeShortcutString(shortcutstr)
                End If
            End If

            ' 3 = MF_DISABLED Or MF_GRAYED
            tool.SharedProps.Enabled = (mii.fState And 3UI) <> 3UI
            ' True when one or more separators came right before this item in the native menu.
            tool.InstanceProps.IsFirstInGroup = separatorFound

            Me.GetItemImageHelper(tool, mii)
        End Sub

        ''' <summary>
        ''' Image precedence: the checked or unchecked bitmap matching IsChecked, then a bitmap-type
        ''' item's own bitmap, then hbmpItem.
        ''' </summary>
        Private Sub GetItemImageHelper(ByVal menuItemTool As ToolBase, ByRef mii As NativeWindowMethods.MENUITEMINFO)
            ' treat some of the bitmaps differently depending on the ids
            ' (popup close, restore, maximize and minimize bitmaps)
            '
            Select Case mii.hbmpItem.ToInt32
                Case 8, 9, 10, 11
                    Return
            End Select

            Dim image As Bitmap = Nothing

            ' we use a different image based on the tool state ( checked/uncheked )
            '
            If TypeOf menuItemTool Is SystemActionTool AndAlso CType(menuItemTool, SystemActionTool).IsChecked Then
                If mii.hbmpChecked <> IntPtr.Zero Then
                    image = System.Drawing.Image.FromHbitmap(mii.hbmpChecked)
                End If
            Else
                If mii.hbmpUnchecked <> IntPtr.Zero Then
                    image = System.Drawing.Image.FromHbitmap(mii.hbmpUnchecked)
                End If
            End If

            ' if there isn't any image set get the ltr/rtl/etc. stuff that
            ' windows does for us ( within hbmMenu... )
            '
            If image Is Nothing Then
                ' 4 = MF_BITMAP
                If (mii.fType And 4UI) = 4UI Then
                    ' For bitmap-type items, dwTypeData holds a bitmap handle instead of a text
                    ' pointer.
                    image = System.Drawing.Image.FromHbitmap(mii.dwTypeData)
                End If
            End If

            ' last resort : if we didn' get any image assigned, get use the hbmItem
            '          this member is also the one that holds user-defined images
            '
            If image Is Nothing AndAlso mii.hbmpItem <> IntPtr.Zero Then
                image = System.Drawing.Image.FromHbitmap(mii.hbmpItem)
            End If

            If Not image Is Nothing Then
                ' When no bitmap is found, the tool's small appearance image is left as it was.
                menuItemTool.SharedProps.AppearancesSmall.Appearance.Image = image
            End If
        End Sub

        ''' <summary>
        ''' forceReload clears and rebuilds from the native menu. Otherwise an already populated
        ''' menu is kept as-is and the native menu is not read again.
        ''' </summary>
        Friend Sub PopuplateMenu(ByVal forceReload As Boolean)
            If forceReload Then
                Me.Tools.ClearInternal()
            Else
                If Me.Tools.Count > 0 Then
                    Return
                End If
            End If

            Dim sp As System.Security.Permissions.SecurityPermission = Nothing

            Try
                ' Assert more permissions.
                '
                sp = New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
                ' The assert covers the unmanaged calls below for callers lacking UnmanagedCode
                ' permission, and it ends when this method returns.
                sp.Assert()

                Dim count As Integer = NativeWindowMethods.GetMenuItemCountApi(Me.hMenu)

                ' nothing to do if there aren't any itens in the collection
                '
                If count < 1 Then Return

                ' allocate this string only once
                '
                Dim textbuff As IntPtr = Marshal.AllocCoTaskMem(2048)
                ' textbuff receives the text through dwTypeData, while infostringbuf is reused by
                ' GetMenuStringApi in AddItemHelper.
                Dim infostringbuf As IntPtr = Marshal.AllocCoTaskMem(2048)
                ' Successive separators collapse into one group break. A trailing separator
                ' produces nothing.
                Dim separatorFound As Boolean = False
                Try

                ' Walk the items of the menu.
                '
                For i As Integer = 0 To (count - 1)
                    Dim mii As New NativeWindowMethods.MENUITEMINFO
                    ' cch gives the buffer size, and the call writes back the text length, which
                    ' AddItemHelper tests against zero.
                    mii.cch = 2048
                    mii.dwTypeData = textbuff
                    mii.fState = 0
                    ' 63 = MIIM_STATE Or MIIM_ID Or MIIM_SUBMENU Or MIIM_CHECKMARKS Or MIIM_TYPE Or MIIM_DATA
                    mii.fMask = 63UI
                    ' cbSize must equal the marshalled structure size for GetMenuItemInfo to
                    ' accept the structure.
                    mii.cbSize = CType(Marshal.SizeOf(GetType(NativeWindowMethods.MENUITEMINFO)), UInt32)
                    ' True selects by position, so i is the same 0-based position AddItemHelper
                    ' passes with MF_BYPOSITION.
                    NativeWindowMethods.GetMenuItemInfoApi(Me.hMenu, CType(i, UInt32), True, mii)

                    ' this is used to detect a separator, it is true if the current
                    ' item is a separator. The next non-separator item should have
                    ' this bool set to true
                    ' (2048 = MF_SEPARATOR)
                    '
                    If (mii.fType And 2048UI) = 2048UI Then
                        separatorFound = True
                        ' Separators create no tool; they only mark the next item as first in its
                        ' group.
                        Continue For
                    End If

                    ' populates menu
                    '
                    Me.AddItemHelper(mii, i, infostringbuf, separatorFound)
                    separatorFound = False
                Next

                Finally
                    Marshal.FreeCoTaskMem(textbuff)
                    Marshal.FreeCoTaskMem(infostringbuf)
                End Try

            Catch
            End Try
        End Sub
    End Class
#End Region

End Namespace
