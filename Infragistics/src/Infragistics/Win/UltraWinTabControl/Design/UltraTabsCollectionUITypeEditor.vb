' Serves as the designer's collection editor for a tab control's tabs, built on the standard
' CollectionEditor. It tells the design host the control changed whenever removal is checked, and
' releases a tab's page before the base editor destroys the tab. For a bound control it offers no
' editor at all. Around each edit it remembers the selected tab and reselects it afterward if it
' is still in the collection.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTabControl.Design

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Class UltraTabsCollectionUITypeEditor
        Inherits CollectionEditor
        Public Sub New()
            MyBase.New(GetType(UltraTabsCollection))
        End Sub

        Protected Overrides Function CanRemoveInstance(ByVal value As Object) As Boolean

            If Me.Context IsNot Nothing AndAlso TypeOf Me.Context.Instance Is UltraTabControlBase Then
                Dim cs As IComponentChangeService = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)

                If (Not cs Is Nothing) Then
                    ' The changing/changed pair passes no member, so the whole control is reported
                    ' as modified before the base decides whether removal is allowed.
                    cs.OnComponentChanging(Me.Context.Instance, Nothing)
                    cs.OnComponentChanged(Me.Context.Instance, Nothing, Nothing, Nothing)
                End If
            End If

            Return MyBase.CanRemoveInstance(value)
        End Function


        Protected Overrides Sub DestroyInstance(ByVal instance As Object)

            If TypeOf instance Is UltraTab Then
                ' The tab's page is released first, and then the base destroys the tab itself.
                CType(instance, UltraTab).DestroyTabPage()
            End If

            MyBase.DestroyInstance(instance)
        End Sub

		Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

			If Not context Is Nothing AndAlso TypeOf context.Instance Is UltraTabControlBase Then
				Dim tabControl As UltraTabControlBase = TryCast(context.Instance, UltraTabControlBase)

				' A bound control gets edit style None, so the designer shows no editor button.
				If tabControl.IsBound Then
					Return System.Drawing.Design.UITypeEditorEditStyle.None
				End If
			End If

			Return MyBase.GetEditStyle(context)
		End Function


		Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
											ByVal provider As System.IServiceProvider, _
											ByVal value As Object) As Object

			' The selection is captured before the edit because the editing session may change it.
			Dim selectedTab As UltraTab = Nothing
			Dim tabControl As UltraTabControlBase = Nothing

			If context IsNot Nothing Then
                tabControl = TryCast(context.Instance, UltraTabControlBase)

				If tabControl IsNot Nothing Then
					selectedTab = tabControl.SelectedTab
				End If
			End If

			Dim newValue As Object = MyBase.EditValue(context, provider, value)

			' tabControl is non-null here because selectedTab is only set when it is; if the tab
			' was removed, the selection is left as the edit left it.
			If selectedTab IsNot Nothing AndAlso _
				tabControl.Tabs.Contains(selectedTab) Then

				tabControl.SelectedTab = selectedTab
			End If

			Return newValue
		End Function

    End Class

End Namespace
