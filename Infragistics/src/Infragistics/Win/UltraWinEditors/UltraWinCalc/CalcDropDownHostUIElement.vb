' Serves as the root UI element of the calculator drop-down host: it lays out optional OK and
' Cancel buttons below the hosted calculator, takes its border style from the host and its
' appearance from the calculator. PositionChildElements rebuilds the child list on each layout
' pass. The two button elements are created lazily on first use, wired to the host's
' OKButtonPressed and CancelButtonPressed handlers, and then reused. The host is found by casting
' the control passed to the base constructor, and most members go through it.
#Region "Using directives"
Imports Infragistics.Shared
Imports Infragistics.Win
#End Region ' Using directives

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc
    Public Class CalcDropDownHostUIElement
        Inherits ControlUIElementBase

#Region "Constructor"
        '
        ' CONSTRUCTOR
        '
        Public Sub New(ByVal calcDropDownHost As CalcDropDownHost)
            MyBase.New(calcDropDownHost, calcDropDownHost)
        End Sub
#End Region

#Region "PositionChildElements"
        ''' <summary>
        ''' Positions the child elements
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' Clearing first means that no buttons remain from an earlier pass when ShowOKCancel
            ' is off; when it is on, the same cached elements are re-added with fresh rects.
            Me.ChildElements.Clear()

            ' Add OK/Cancel if desired
            '
            If Me.CalcDropDownHost.ShowOKCancel Then
                ' Cancel button in bottom-right corner
                '
                Dim rect As New Rectangle( _
                    New Point( _
                    Me.CalcDropDownHost.UltraCalculator.Location.X + Me.CalcDropDownHost.UltraCalculator.Size.Width - Me.CalcDropDownHost.DefaultButtonSize.Width, _
                    Me.CalcDropDownHost.UltraCalculator.Location.Y + Me.CalcDropDownHost.UltraCalculator.Size.Height + Me.CalcDropDownHost.DefaultButtonVPad), _
                    Me.CalcDropDownHost.DefaultButtonSize)
                ' Example: with the calculator at (4,4) and size 200x150, a button size of 75x23
                ' and a vertical pad of 5, the Cancel rect starts at (129,159). It is
                ' right-aligned with the calculator and sits just below it.
                Me.CancelButtonElement.Rect = rect

                ' OK button off to the left
                '
                rect.Offset(-(rect.Width + Me.CalcDropDownHost.DefaultButtonHPad), 0)
                ' With a horizontal pad of 6, the rect moves left by 75+6=81 to (48,159), so OK
                ' sits beside Cancel with one pad between them.
                Me.OKButtonElement.Rect = rect

                ' If there's not enough room on the bottom right, make the buttons full width
                '
                If rect.Left < Me.RectInsideBorders.Left Then
                    ' When the right-aligned OK button would start left of the border, each button
                    ' becomes half the inner width less two pads, with Y and height unchanged. For
                    ' example, inner left 1, width 150 and pad 6 give OK at X 7 with width 63, and
                    ' Cancel at X 7+63+6=76.
                    rect.X = Me.RectInsideBorders.Left + Me.CalcDropDownHost.DefaultButtonHPad
                    rect.Width = Me.RectInsideBorders.Width \ 2 - Me.CalcDropDownHost.DefaultButtonHPad * 2
                    Me.OKButtonElement.Rect = rect
                    rect.Offset(rect.Width + Me.CalcDropDownHost.DefaultButtonHPad, 0)
                    Me.CancelButtonElement.Rect = rect
                End If

                ' OK is added before Cancel, so the child order matches their left-to-right
                ' placement.
                Me.ChildElements.Add(Me.OKButtonElement)
                Me.ChildElements.Add(Me.CancelButtonElement)
            End If

        End Sub
#End Region

#Region "CalcDropDownHost"
        '
        ' CalcDropDownHost
        '
        Friend ReadOnly Property CalcDropDownHost() As CalcDropDownHost
            Get
                ' TryCast yields Nothing if the control is not a CalcDropDownHost, and then the
                ' members below that dereference it would throw.
                Return TryCast(Me.Control, CalcDropDownHost)
            End Get
        End Property
#End Region

#Region "OKButtonElement"
        '
        ' OKButtonElement
        '
        Private m_okButtonElement As CalcDropDownHostButtonUIElement = Nothing
        Private ReadOnly Property OKButtonElement() As ButtonUIElement
            Get
                If Me.m_okButtonElement Is Nothing Then
                    ' The element is created on first access and cached, so the click handler is
                    ' attached only once however many layout passes read this property.
                    m_okButtonElement = New CalcDropDownHostButtonUIElement(Me, CalcDropDownHostButtonType.OK)
                    AddHandler m_okButtonElement.ElementClick, AddressOf Me.CalcDropDownHost.OKButtonPressed
                    m_okButtonElement.Text = SR.GetString("DropDownHostOK")
                End If
                Return m_okButtonElement
            End Get
        End Property
#End Region

#Region "CancelButtonElement"
        '
        ' CancelButtonElement
        '
        Private m_cancelButtonElement As CalcDropDownHostButtonUIElement = Nothing
        Private ReadOnly Property CancelButtonElement() As ButtonUIElement
            Get
                If Me.m_cancelButtonElement Is Nothing Then
                    ' This follows the same lazy pattern as the OK button, with its caption taken
                    ' from the DropDownHostCancel resource string.
                    m_cancelButtonElement = New CalcDropDownHostButtonUIElement(Me, CalcDropDownHostButtonType.Cancel)
                    AddHandler m_cancelButtonElement.ElementClick, AddressOf Me.CalcDropDownHost.CancelButtonPressed
                    m_cancelButtonElement.Text = SR.GetString("DropDownHostCancel")
                End If
                Return m_cancelButtonElement
            End Get
        End Property
#End Region

#Region "BorderStyle"
        '
        ' BorderStyle
        '
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return Me.CalcDropDownHost.BorderStyleResolved
            End Get
        End Property
#End Region ' BorderStyle

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' The calculator resolves the appearance before the base implementation is called.
            Me.CalcDropDownHost.UltraCalculator.ResolveAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

#End Region ' InitAppearance
    End Class
End Namespace
