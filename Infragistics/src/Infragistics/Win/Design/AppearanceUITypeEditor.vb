' Offers a property-grid drop-down for choosing an appearance from the same collection that holds
' the edited value. EditValue gets the editor service from the provider and keeps it in edSvc. It
' then builds a DropDownListBox from the members of the value's Holder.Collection and shows it.
' The click handler attached in CreateListBox uses the same edSvc to close the drop-down. The
' original value is returned unless an item was both selected and clicked.
#Region "Using directives"
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

#End Region

Namespace Infragistics.Win.Design

    <ComVisible(False)> _
    Public Class AppearanceUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor
        ''' <summary>
        ''' Kept between EditValue and OnListClick so the click handler can close the drop-down that
        ''' EditValue opened.
        ''' </summary>
        Private edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService = Nothing

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            If Not context Is Nothing AndAlso Not context.Instance Is Nothing AndAlso Not provider Is Nothing Then
                edSvc = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

                If Not edSvc Is Nothing AndAlso Not value Is Nothing AndAlso TypeOf (value) Is Infragistics.Win.AppearanceBase Then
                    Dim lookFrom As AppearanceBase = CType(value, AppearanceBase)
                    ' Returns the value unchanged when there is no Holder, no collection or an
                    ' empty one, so GetAppearanceItems is never reached from here with a missing
                    ' Holder.
                    If (lookFrom.Holder Is Nothing) OrElse (lookFrom.Holder.Collection Is Nothing) OrElse (lookFrom.Holder.Collection.Count = 0) Then Return value

                    Dim lb As DropDownListBox = Me.CreateListBox(lookFrom)

                    ' Shrinks the list to its preferred height when that is smaller, e.g. a
                    ' preferred height of 60 in a 150-high box gives 60; the box is never
                    ' enlarged.
                    If lb.PreferredHeight < lb.Height Then
                        lb.Height = lb.PreferredHeight
                    End If

                    ' Returns only after the drop-down closes, so the selection is read
                    ' afterwards.
                    edSvc.DropDownControl(lb)

                    If Not lb.SelectedItem Is Nothing AndAlso lb.WasItemClicked Then
                        value = lb.SelectedItem
                    End If
                    lb.Dispose()
                End If
            End If
            Return value
        End Function

        Private Function CreateListBox(ByVal appearance As Infragistics.Win.AppearanceBase) As DropDownListBox
            Dim lb As DropDownListBox = Nothing

            Dim items() As Object = Me.GetAppearanceItems(appearance)

            lb = New DropDownListBox(items, appearance)

            AddHandler lb.Click, New EventHandler(AddressOf Me.OnListClick)

            Return lb
        End Function

        Private Function GetAppearanceItems(ByVal appearance As Infragistics.Win.AppearanceBase) As Object()
            If appearance Is Nothing OrElse appearance.Holder Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_4"))
            End If

            Dim appearances As Infragistics.Win.AppearancesCollection = appearance.Holder.Collection
            If appearances Is Nothing Then Return New Object() {}

            Dim items As ArrayList = New ArrayList(appearances.Count)
            For Each tmp As Infragistics.Win.Appearance In appearances
                items.Add(tmp)
            Next
            Return DirectCast(items.ToArray(GetType(Object)), Object())
        End Function

        Private Sub OnListClick(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.edSvc Is Nothing Then
                Me.edSvc.CloseDropDown()
            End If
        End Sub
    End Class
End Namespace
