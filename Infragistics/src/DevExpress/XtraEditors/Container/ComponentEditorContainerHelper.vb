' Helper base that connects ContainerHelper to a ComponentEditorContainer owner. It reports
' loading from the owner's init counter, declares the grid in-place type, and resolves the tooltip
' controller, falling back to the shared default.
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors.Container

    Public MustInherit Class ComponentEditorContainerHelper
        Inherits ContainerHelper
        Public Sub New(ByVal owner As ComponentEditorContainer)
            MyBase.New(owner)
        End Sub
        Protected ReadOnly Property Owner() As ComponentEditorContainer
            Get
                ' TryCast returns Nothing for any other owner type, but the members below use the
                ' result unchecked; they rely on the constructor's typed parameter.
                Return TryCast(MyBase.Owner, ComponentEditorContainer)
            End Get
        End Property

        Protected Overrides ReadOnly Property IsLoading() As Boolean
            Get
                Return Owner.IsLoading
            End Get
        End Property

        Public Overrides ReadOnly Property InplaceContainerType() As InplaceType
            Get
                Return InplaceType.Grid
            End Get
        End Property

        Public Overrides ReadOnly Property RealToolTipController() As ToolTipController
            Get
                ' Mirrors the owner's GetToolTipController, so the helper and the container
                ' resolve the same controller.
                If Owner.ToolTipController IsNot Nothing Then
                    Return Owner.ToolTipController
                End If
                Return ToolTipController.DefaultController
            End Get
        End Property
    End Class
End Namespace
