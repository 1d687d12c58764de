#Region "Using directives"

Imports System

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

	''' <summary>
	''' The designer for use with UltraCalculatorDropDown.
	''' </summary>
	Public Class UltraCalculatorDropDownDesigner
		Inherits UltraControlDesigner

#Region "SelectionRules"

		Public Overrides ReadOnly Property SelectionRules As System.Windows.Forms.Design.SelectionRules
			Get
				Dim dropDown As UltraCalculatorDropDown = TryCast(Me.Control, UltraCalculatorDropDown)
				If dropDown IsNot Nothing AndAlso dropDown.AutoSize Then
					' While AutoSize is on, the top and bottom grab handles are removed and the
					' width stays sizeable.
					Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
				End If

				Return MyBase.SelectionRules
			End Get
		End Property

#End Region ' SelectionRules
	End Class

	''' <summary>
	''' Represents non-clientarea element.
	''' </summary>
	Public Class UltraCalculatorDropDownUIElement
		Inherits EditorWithTextDropDownControlUIElementBase

#Region "Constructor"

		''' <summary>
		''' Initializes a new instance of the <see cref="UltraCalculatorDropDownUIElement"/> class. 
		''' </summary>
		''' <param name="control">The parent control.</param>
		Public Sub New(ByVal control As UltraCalculatorDropDown)
			MyBase.New(control)

		End Sub

#End Region ' Constructor
	End Class

	''' <summary>
	''' Implementation of ElementOwnerInfoBase interface to provide owner specific information at child element level
	''' </summary>
	Public Class UltraCalculatorDropDownOwnerInfo
		Inherits EditorWithTextDropDownControlOwnerBase

#Region "Member Variables"

		Private owner As UltraCalculatorDropDown = Nothing

#End Region ' Member Variables

#Region "Constructor"

		''' <summary>
		''' Initialize the new instance of UltraCalculatorDropDownOwnerInfo class
		''' </summary>
		''' <param name="owner">Owner of the concerned elements</param>
		Public Sub New(ByVal owner As UltraCalculatorDropDown)
			MyBase.New(owner)
			Me.owner = owner
		End Sub

#End Region ' Constructor

#Region "Methods"

		''' <summary>
		''' Gets the format and provider.
		''' </summary>
		''' <param name="ownerContext">context of the owner.</param>
		''' <param name="format">Format string</param>
		''' <param name="provider">The format culture.</param>
		Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As System.IFormatProvider)
			' The format is always Nothing. Only the provider varies.
			format = Nothing
			provider = Nothing

			' With both symbols auto-detected the provider stays Nothing.
			If Me.owner.AutoDetectDecimalSymbol AndAlso Me.owner.AutoDetectGroupSymbol Then
				provider = Nothing
				Return
			End If

			' When the custom symbols match the current culture, that culture object is returned
			' itself and no copy is made.
			If Me.owner.DecimalSymbol = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator AndAlso
				Me.owner.GroupSymbol = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator Then
				provider = System.Globalization.CultureInfo.CurrentCulture
				Return
			End If

			' A CultureInfo built by name is writable, so its separators can change without
			' touching CurrentCulture. With en-US, DecimalSymbol "," and GroupSymbol ".", 1234.5
			' is written as 1.234,5.
			Dim ultraCalcCultureInfo As New System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name)

			' Each separator is overridden only when its own auto-detect flag is off.
			If Not Me.owner.AutoDetectDecimalSymbol OrElse
				Not Me.owner.AutoDetectGroupSymbol Then
				Dim nfi As System.Globalization.NumberFormatInfo = TryCast(ultraCalcCultureInfo.GetFormat(GetType(System.Globalization.NumberFormatInfo)), System.Globalization.NumberFormatInfo)

				If nfi IsNot Nothing AndAlso Not Me.owner.AutoDetectDecimalSymbol Then
					nfi.NumberDecimalSeparator = Me.owner.DecimalSymbol
				End If

				If nfi IsNot Nothing AndAlso Not Me.owner.AutoDetectGroupSymbol Then
					nfi.NumberGroupSeparator = Me.owner.GroupSymbol
				End If
			End If

			provider = ultraCalcCultureInfo
		End Sub

#End Region ' Methods
	End Class
End Namespace
