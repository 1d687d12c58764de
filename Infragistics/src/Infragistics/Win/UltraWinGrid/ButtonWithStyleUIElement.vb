Namespace Infragistics.Win.UltraWinGrid
    ''' <summary>
    ''' Represents a button ui element with a specific style.
    ''' </summary>
    Public Class ButtonWithStyleUIElement
        Inherits ButtonUIElementBase

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' The column if the context if this is a CellButtonUIElement or EditButtonUIElement
        ''' </summary>
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return DirectCast(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the element is pressed
        ''' </summary>
        Public ReadOnly Property IsPressed() As Boolean
            Get
                ' Both the mouse-down and the mouse-over bits must be set, so a button held down
                ' while the pointer is dragged off it does not count as pressed.
                Return (Me.ButtonState And UIElementButtonState.MouseDownAndOver) = UIElementButtonState.MouseDownAndOver
            End Get
        End Property

        ''' <summary>Returns the button style</summary>
        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                ' The column's band takes precedence over the row's band. Button3D is used only
                ' when neither context gives a band.
                If Not Nothing Is Me.Column AndAlso Not Nothing Is Me.Column.Band Then
                    Return Me.Column.Band.ButtonStyleResolved
                ElseIf Not Nothing Is Me.Row AndAlso Not Nothing Is Me.Row.BandInternal Then
                    Return Me.Row.BandInternal.ButtonStyleResolved
                End If

                Return UIElementButtonStyle.Button3D
            End Get
        End Property

        ''' <summary>
        ''' The row if the context if this is a CellButtonUIElement or EditButtonUIElement
        ''' </summary>
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return DirectCast(Me.GetContext(GetType(UltraGridRow), True), UltraGridRow)
            End Get
        End Property

        ''' <summary>
        ''' The button is clicked 
        ''' </summary>
        Protected Overrides Sub OnClick()
            Dim parentElement As UIElement = Me.Parent
            ' Only a button whose parent is a CellUIElement raises a cell button click. The parent
            ' and the button must both be enabled.
            If TypeOf parentElement Is CellUIElement AndAlso parentElement.Enabled AndAlso Me.Enabled Then
                DirectCast(parentElement, CellUIElement).Cell.OnButtonClick()
            End If
        End Sub

        ''' <summary>
        ''' AndAlso short-circuits, so the base theme drawing is never attempted for non-3D styles.
        ''' </summary>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' only 3D buttons are themed
            Return Me.ButtonStyle = UIElementButtonStyle.Button3D AndAlso MyBase.DrawTheme(drawParams)
        End Function

    End Class


End Namespace
