' Acts as the root element of an UltraCombo control and hosts the combo editor's embeddable
' element as its only child, sized to the area inside its borders. Appearance, cursor, key
' mappings, current state and key actions all come from the owning combo, so this element holds no
' state of its own beyond its children. Each layout pass pulls out the existing editor element,
' clears the children and asks the editor for an element again, passing the old one in for reuse.
' Mouse enter and leave dirty the children before the base handling runs.
Namespace Infragistics.Win.UltraWinGrid
Public Class UltraComboUIElement
    Inherits ControlUIElementBase

#Region "Constructor"

    Friend Sub New(ByVal combo As UltraCombo)

        ' The same combo is passed as both base constructor arguments and is also set as the
        ' primary context.
        MyBase.New(combo, combo)

        Me.PrimaryContext = combo

    End Sub

#End Region ' Constructor

#Region "Combo"
    Public ReadOnly Property Combo() As UltraCombo
		Get
			Return CType(Me.Control, UltraCombo)
		End Get
	End Property
#End Region ' Combo

#Region "InitAppearance"
	''' <summary>
	''' Both structures are passed ByRef straight to the combo, so whatever the combo resolves is
	''' what this element uses.
	''' </summary>
	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.Combo.ResolveAppearance(appearance, requestedProps)
	End Sub
#End Region ' InitAppearance

#Region "BorderStyle"
	Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
		Get
			Return UIElementBorderStyle.None
		End Get
	End Property
#End Region ' BorderStyle

#Region "OnMouseEnter/Leave"
    Protected Overrides Sub OnMouseEnter()
        ' Editors need to be redrawn on a mouse enter and leave
        '
        Me.DirtyChildElements()
        Call MyBase.OnMouseEnter()
    End Sub

    Protected Overrides Sub OnMouseLeave()
        ' Editors need to be redrawn on a mouse enter and leave
        '
        Me.DirtyChildElements()
        Call MyBase.OnMouseLeave()
    End Sub
#End Region ' OnMouseEnter/Leave

#Region "BorderSides"
	Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
		Get
			Return Border3DSide.All
		End Get
	End Property
#End Region ' BorderSides

#Region "ClipChildren"
	Protected Overrides ReadOnly Property ClipChildren() As Boolean
		Get
			' We should clip so the child element cannot be drawn
			' outside of this element.
			'
			Return True
		End Get
	End Property
#End Region ' ClipChildren

#Region "PositionChildElements"
    Protected Overrides Sub PositionChildElements()
        ' The existing editor element is pulled out before the children are cleared, so it can be
        ' handed back below as the element to reuse.
        Dim prev As EmbeddableUIElementBase = CType(UIElement.ExtractExistingElement(Me.ChildElements, Me.Combo.InternalEditor.GetEmbeddableElementType, True), EmbeddableUIElementBase)
        ' Any other child that was present is dropped here; after this pass the editor element is
        ' the only possible child.
        Me.ChildElements.Clear()
        Dim embed As EmbeddableUIElementBase = Me.Combo.InternalEditor.GetEmbeddableElement(Me, Me.Combo.EditorOwner, _
            Me.Combo, True, False, True, prev)
        ' When the editor supplies no element, this element is left with no children.
        If Not embed Is Nothing Then
            ' With BorderStyle None, the editor fills the whole area inside this element's
            ' borders.
            embed.Rect = Me.RectInsideBorders
            Me.ChildElements.Add(embed)
        End If
    End Sub
#End Region ' PositionChildElements

#Region "OnPreMouseDown"
	Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
		' Always returns False, so this element takes no action of its own before mouse-down
		' processing.
		Return False
	End Function
#End Region ' OnPreMouseDown 

#Region "Cursor"
	Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
		Get
			' A fresh AppearanceData with only the Cursor flag requested asks the combo to resolve
			' just the cursor.
			Dim appearance As AppearanceData = New AppearanceData
			Me.Combo.ResolveAppearance(appearance, AppearancePropFlags.Cursor)

			' Falls back to the base cursor when the combo's appearance chain sets no cursor.
			If Not appearance.Cursor Is Nothing Then
				Return appearance.Cursor
			Else
				Return MyBase.Cursor
			End If
		End Get
	End Property
#End Region ' Cursor

#Region "KeyActionMappings"
    Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
        Get
            Return Me.Combo.KeyActionMappings
        End Get
    End Property
#End Region ' KeyActionMappings

#Region "CurrentState"
    Protected Overrides ReadOnly Property CurrentState() As Long
        Get
            ' Implemented CurrentState and PerformKeyAction in the 
            ' UltraComboUIElement and its associated classes.
            Return CType(Me.Combo.CurrentState, Long)
        End Get
    End Property
#End Region ' CurrentState

#Region "PerformKeyAction"
    Protected Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        ' The combo's result is passed back unchanged.
        Return Me.Combo.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
    End Function
#End Region ' PerformKeyAction

End Class
End Namespace
