#Region "Imports"

Imports System
Imports Infragistics.Shared
Imports System.Drawing
Imports System.ComponentModel
Imports Infragistics.Win.Misc

#End Region

Namespace Infragistics.Win.Misc
''' <summary>
''' Utility class used by both UltraGroupBox and UltraExpandableGroupBoxPanel to avoid code duplication
''' and to provide some common constants. This class is not meant to be intended to be inherited from or
''' to be used directly by the programmer.
''' </summary>
Friend Class GroupBoxUtil


	' Prevent accidental creation of instances of this helper class
	Private Sub New()
	End Sub

    Friend Shared Function CreateAppearanceHolder(ByVal handler As Infragistics.Shared.SubObjectPropChangeEventHandler) As AppearanceHolder
        Dim appHolder As New AppearanceHolder()
        ' The handler is attached before the holder is returned, so every later property change on
        ' it reaches the handler.
        AddHandler appHolder.SubObjectPropChanged, handler
        Return appHolder
	End Function 'CreateAppearanceHolder

	' Helper methods to create pens based on office2003-like or vs2005 like color settings.
    Friend Shared Function GetOffice2003DarkPen(ByRef drawParams As UIElementDrawParams) As System.Drawing.Pen
		Dim co As Color = Office2003ColorTable.Colors.OutlookNavPaneBorder
		' An empty or Transparent BorderColor counts as unset and the theme colour is kept; any
		' other colour overrides it. The other three pen helpers follow the same rule.
		If (Not drawParams.AppearanceData.BorderColor.IsEmpty AndAlso drawParams.AppearanceData.BorderColor <> Color.Transparent) Then
			co = drawParams.AppearanceData.BorderColor
		End If
		Return drawParams.GetPen(DrawCache.PenType.Solid, co)
	End Function 'GetOffice2003DarkPen
    Friend Shared Function GetOffice2003LightPen(ByRef drawParams As UIElementDrawParams) As System.Drawing.Pen
		Dim co As Color = Office2003ColorTable.Colors.MainMenuBarGradientDark
		If (Not drawParams.AppearanceData.BorderColor.IsEmpty AndAlso drawParams.AppearanceData.BorderColor <> Color.Transparent) Then
			co = drawParams.AppearanceData.BorderColor
		End If
		Return drawParams.GetPen(DrawCache.PenType.Solid, co)
	End Function 'GetOffice2003LightPen
    Friend Shared Function GetVisualStudio2005DarkPen(ByRef drawParams As UIElementDrawParams) As System.Drawing.Pen
		Dim co As Color = Color.Gray
		If (Not drawParams.AppearanceData.BorderColor.IsEmpty AndAlso drawParams.AppearanceData.BorderColor <> Color.Transparent) Then
			co = drawParams.AppearanceData.BorderColor
		End If
		Return drawParams.GetPen(DrawCache.PenType.Solid, co)
	End Function 'GetVisualStudio2005DarkPen
    Friend Shared Function GetVisualStudio2005LightPen(ByRef drawParams As UIElementDrawParams) As System.Drawing.Pen
		Dim co As Color = Color.LightGray
		If (Not drawParams.AppearanceData.BorderColor.IsEmpty AndAlso drawParams.AppearanceData.BorderColor <> Color.Transparent) Then
			co = drawParams.AppearanceData.BorderColor
		End If
		Return drawParams.GetPen(DrawCache.PenType.Solid, co)
	End Function 'GetVisualStudio2005LightPen

	' Helper method used to decide whether the AppearanceData that we got from UIElement should be 'added' to the current AppearanceData
	Friend Shared Function ShouldUseNewAppearance(ByVal currentAppHolder As AppearanceHolder, ByVal newApp As AppearanceBase) As Boolean
		' Compares by reference, not by value, so an equal but separate appearance object still
		' counts as new. Returns False only when the holder already holds this very instance, so
		' the same appearance is not merged twice.
		Return (currentAppHolder Is Nothing OrElse Not currentAppHolder.HasAppearance OrElse newApp IsNot currentAppHolder.Appearance)
	End Function 'ShouldUseNewAppearance

    ' Helper method used to validate an enum property
	Friend Shared Sub ValidateEnumValue(ByVal enumType As Type, ByVal enumValue As Object)
		' IsDefined matches declared values only, so a flags combination such as 1 Or 2 = 3 is
		' rejected unless 3 itself is declared.
		If Not [Enum].IsDefined(enumType, enumValue) Then
            ' CInt expects the value to fit in an Integer; a larger Long value raises an
            ' OverflowException here instead.
            Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), CInt(enumValue), enumType)
		End If
	End Sub 'ValidateEnumValue

	' Some constants that are used by UltraGroupBox and/or UltraExpandableGroupBoxPanel
    Friend Shared ReadOnly Property CaptionOffset() As Integer
		Get
			Return 5
		End Get
	End Property 'CaptionOffset
    Friend Shared ReadOnly Property GapBetweenBorderAndExpansionIndicator() As Integer
		Get
			Return 2
		End Get
	End Property 'GapBetweenBorderAndExpansionIndicator

End Class 'GroupBoxUtil
End Namespace
