' Builds per-page drawing arguments for Windows XP style tab headers. The header view info creates
' pages as WindowsXPTabPageViewInfo, whose UpdateInfo refreshes bounds and state on one argument
' object it keeps. UpdatePageInfo then sets that object's location and style, so those values stay
' on it until the next update.
Imports System.Drawing
Imports DevExpress.Utils.Drawing
Imports System.Windows.Forms

Namespace DevExpress.XtraTab.ViewInfo
	Public Class WindowsXPTabHeaderViewInfo
		Inherits BaseTabHeaderViewInfo
		Public Sub New(ByVal viewInfo As BaseTabControlViewInfo)
			MyBase.New(viewInfo)
		End Sub

		Protected Overrides Function CreatePage(ByVal page As IXtraTabPage) As BaseTabPageViewInfo
			Return New WindowsXPTabPageViewInfo(page)
		End Function

		Public Overridable Function UpdatePageInfo(ByVal pInfo As BaseTabPageViewInfo) As XPTabPageObjectInfoArgs
			Dim ptInfo As WindowsXPTabPageViewInfo = TryCast(pInfo, WindowsXPTabPageViewInfo)
			' The returned object is the page's stored instance, so the settings below change it
			' in place.
			Dim infoArgs As XPTabPageObjectInfoArgs = ptInfo.UpdateInfo()

			' Side headers get location 0 when the numeric HeaderLocation is 0, else 2; other
			' headers get 1 for Top and 3 otherwise.
			If IsSideLocation Then
				infoArgs.Location = CType(If(CInt(HeaderLocation) = 0, 0, 2), XPTabPageLocation)
			Else
				infoArgs.Location = CType(If(HeaderLocation = TabHeaderLocation.Top, 1, 3), XPTabPageLocation)
			End If

			infoArgs.Style = ViewInfo.TabControl.GetStyleByViewName("Control")
			Return infoArgs
		End Function

		Protected Overrides Function CalcBorderSideSize() As Integer
			Return 1
		End Function
	End Class
    Public Class WindowsXPTabPageViewInfo
		Inherits BaseTabPageViewInfo
        Private infoArgsValue As XPTabPageObjectInfoArgs
		Public Sub New(ByVal page As IXtraTabPage)
			MyBase.New(page)
			' Created once per page and reused on every update; bounds and state are set later by
			' UpdateInfo.
			Me.infoArgsValue = New XPTabPageObjectInfoArgs(Nothing, Rectangle.Empty, Nothing, ObjectState.Normal, XPTabPageLocation.Top)
		End Sub

		Public Overridable Function UpdateInfo() As XPTabPageObjectInfoArgs
			infoArgsValue.Bounds = Bounds
			infoArgsValue.State = PageState
			Return InfoArgs
		End Function
		Protected Overridable ReadOnly Property InfoArgs() As XPTabPageObjectInfoArgs
			Get
				Return infoArgsValue
			End Get
		End Property
    End Class

End Namespace
