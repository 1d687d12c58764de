' Root element of the calendar combo control: it lazily creates a single
' CalendarComboEditorUIElement and lays it over the whole area inside its borders. Appearance, key
' mappings, current state and key actions are handed straight to the owning UltraCalendarCombo.
' The element reports no border of its own, so the editor can fill the control edge to edge.
Imports System.Drawing

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    ''' <summary>
    ''' Calendar combo UI element that aggregates the combo editor element.
    ''' </summary>
    Public Class UltraCalendarComboUIElement
        Inherits ControlUIElementBase

        Private comboEditorElement As CalendarComboEditorUIElement = Nothing

#Region " Constructor "

        ''' <summary>
        ''' Initializes a new <see cref="UltraCalendarComboUIElement"/>
        ''' </summary>
        ''' <param name="owningControl">The owning <see cref="UltraCalendarCombo"/></param>
        Public Sub New(ByVal owningControl As UltraCalendarCombo)
            MyBase.New(owningControl, owningControl)
        End Sub

#End Region ' Constructor

#Region " Properties "

        Public ReadOnly Property UltraCalendarCombo() As UltraCalendarCombo
            Get
                Return CType(Me.UltraControl, UltraCalendarCombo)
            End Get
        End Property

#End Region ' Properties

#Region " CalendarComboElement "

        ''' <summary>
        ''' Created on first use and reused for every later layout, so the editor element keeps its
        ''' identity across repaints; the control's embeddable owner and editor are read only at
        ''' that first access.
        ''' </summary>
        Private ReadOnly Property CalendarComboElement() As CalendarComboEditorUIElement
            Get
                If Me.comboEditorElement Is Nothing Then
                    Me.comboEditorElement = New CalendarComboEditorUIElement(Me, Me.UltraCalendarCombo.EmbeddableOwner, Me.UltraCalendarCombo.Editor, Nothing, True, False, True, False)
                End If
                Return Me.comboEditorElement
            End Get
        End Property

#End Region ' CalendarComboElement

#Region " Base class overrides  "
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Me.UltraCalendarCombo.ResolveAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim rect As Rectangle = Me.RectInsideBorders
            Me.ChildElements.Clear()
            Dim element As UIElement = Me.CalendarComboElement
            element.Rect = Me.RectInsideBorders
            ' The collection is cleared first, so the editor element is the only child after each
            ' layout.
            Me.ChildElements.Add(element)
        End Sub

        Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                Return Me.UltraCalendarCombo.KeyActionMappings
            End Get
        End Property

        Protected Overrides ReadOnly Property CurrentState() As Long
            Get
                Return CType(Me.UltraCalendarCombo.CurrentState, Long)
            End Get
        End Property

        ''' <summary>
        ''' actionCode must hold a CalendarComboAction value; the cast fails for any other enum
        ''' type.
        ''' </summary>
        Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Return Me.UltraCalendarCombo.PerformAction(CType(actionCode, CalendarComboAction), shift, control)
        End Function
#End Region ' Base class overrides

    End Class

End Namespace
