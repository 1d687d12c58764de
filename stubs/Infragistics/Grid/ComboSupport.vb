' Stand-in for the control vendor's grid classes ComboDropDownControl, ComboEventManager, DropDownEventManager,
' ComboKeyActionMappings and GridKeyActionMapping (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The control that shows an UltraCombo's rows while it is dropped down.</summary>
    Public Class ComboDropDownControl
        Inherits System.Windows.Forms.Control

        Private ReadOnly _combo As UltraCombo

        Public Sub New(ByVal combo As UltraCombo)
            Me._combo = combo
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        End Sub

        Public ReadOnly Property Combo() As UltraCombo
            Get
                Return Me._combo
            End Get
        End Property

        ''' <summary>Draws the combo's rows (its grid element, which takes this control's mouse input).</summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Me._combo.ResetFirstDrawFlag()
            Me._combo.GridElement.Draw(e.Graphics, e.ClipRectangle, False, AlphaBlendMode.Standard)
            MyBase.OnPaint(e)
        End Sub
    End Class

    ''' <summary>Which of an UltraCombo's events are enabled and which are in progress.</summary>
    Public Class ComboEventManager
        Inherits Infragistics.Shared.EventManagerBase

        Private ReadOnly _combo As UltraCombo

        Public Sub New(ByVal combo As UltraCombo)
            MyBase.New([Enum].GetValues(GetType(ComboEventIds)).Length)
            Me._combo = combo
        End Sub

        ''' <summary>True when the event is enabled (a disabled event is not fired).</summary>
        Public Function CanFireEvent(ByVal eventId As [Enum]) As Boolean
            Return Me.IsEnabled(Convert.ToInt32(eventId))
        End Function
    End Class

    ''' <summary>Which of an UltraDropDown's events are enabled and which are in progress.</summary>
    Public Class DropDownEventManager
        Inherits Infragistics.Shared.EventManagerBase

        Private ReadOnly _dropDown As UltraDropDown

        Public Sub New(ByVal dropDown As UltraDropDown)
            MyBase.New([Enum].GetValues(GetType(DropDownEventIds)).Length)
            Me._dropDown = dropDown
        End Sub

        ''' <summary>True when the event is enabled (a disabled event is not fired).</summary>
        Public Function CanFireEvent(ByVal eventId As [Enum]) As Boolean
            Return Me.IsEnabled(Convert.ToInt32(eventId))
        End Function
    End Class

    ''' <summary>The keys an UltraCombo maps to its actions, and the states each action needs.</summary>
    Public Class ComboKeyActionMappings
        Inherits Infragistics.Win.KeyActionMappingsBase

        Public Sub New()
            MyBase.New(12)
        End Sub

        Public Overrides Sub LoadDefaultMappings()
            Dim mappings As GridKeyActionMapping() = New GridKeyActionMapping() { _
                New GridKeyActionMapping(Keys.F4, UltraComboAction.ToggleDropdown, 0, 0, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.Down, UltraComboAction.ToggleDropdown, 0, 0, SpecialKeys.Ctrl Or SpecialKeys.Shift, SpecialKeys.Alt), _
                New GridKeyActionMapping(Keys.Up, UltraComboAction.ToggleDropdown, 0, 0, SpecialKeys.Ctrl Or SpecialKeys.Shift, SpecialKeys.Alt), _
                New GridKeyActionMapping(Keys.Escape, UltraComboAction.CloseDropdown, 0, UltraComboState.IsDroppedDown, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.Enter, UltraComboAction.CloseDropdown, 0, UltraComboState.IsDroppedDown, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.Down, UltraComboAction.NextRow, 0, 0, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.Up, UltraComboAction.PrevRow, 0, 0, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.PageDown, UltraComboAction.PageDown, 0, 0, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.PageUp, UltraComboAction.PageUp, 0, 0, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.Home, UltraComboAction.FirstRow, UltraComboState.Editable, 0, SpecialKeys.All, 0), _
                New GridKeyActionMapping(Keys.End, UltraComboAction.LastRow, UltraComboState.Editable, 0, SpecialKeys.All, 0) _
            }
            For Each mapping As GridKeyActionMapping In mappings
                Me.Add(mapping)
            Next
        End Sub

        ''' <summary>Loads the mappings of all the combo's actions (the default ones).</summary>
        Friend Sub InternalLoadAllActions()
            Me.Clear()
            Me.LoadDefaultMappings()
        End Sub

        Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
            Dim values As Array = [Enum].GetValues(GetType(UltraComboAction))
            Dim stateMappings As ActionStateMapping() = New ActionStateMapping(values.Length - 1) {}
            For i As Integer = 0 To values.Length - 1
                Dim action As UltraComboAction = CType(values.GetValue(i), UltraComboAction)
                Dim required As Long = If(action = UltraComboAction.CloseDropdown, CLng(UltraComboState.IsDroppedDown), 0L)
                stateMappings(i) = New ActionStateMapping(action, 0L, required)
            Next
            Return New ActionStateMappingsCollection(stateMappings)
        End Function
    End Class

    ''' <summary>A key mapped to a grid or combo action, with the states that forbid and require it.</summary>
    Public Class GridKeyActionMapping
        Inherits Infragistics.Win.KeyActionMappingBase

        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As [Enum], ByVal stateDisallowed As Long, ByVal stateRequired As Long, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub
    End Class

End Namespace
