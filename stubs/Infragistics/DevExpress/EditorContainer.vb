' Stand-in for the other vendor's editor container core (DevExpress.XtraEditors.Container: IEditorContainer and
' ContainerHelper; DevExpress.XtraEditors.Repository: IRepositoryItemsSupport and PersistentRepository;
' DevExpress.Utils.ToolTipController). Written from Infragistics' Container files: a container of in-place editors
' keeps its own repository items, may share an external repository, and hears its editors' keys.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Something that holds repository items and may take more from an external repository.</summary>
    Public Interface IRepositoryItemsSupport
        ReadOnly Property RepositoryItems() As RepositoryItemCollection
        Property ExternalRepository() As PersistentRepository
    End Interface

    ''' <summary>A component of repository items that several containers share.</summary>
    Public Class PersistentRepository
        Inherits Component
        Private _items As New RepositoryItemCollection()

        Public ReadOnly Property Items() As RepositoryItemCollection
            Get
                Return _items
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.Utils

    ''' <summary>Shows the tool tips of a container's editors; the shared default serves containers with none.</summary>
    Public Class ToolTipController
        Inherits Component
        Private Shared _default As New ToolTipController()

        Public Shared ReadOnly Property DefaultController() As ToolTipController
            Get
                Return _default
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Container

    ''' <summary>A host of in-place editors: the editors report their keys and showing/hiding to it.</summary>
    Public Interface IEditorContainer
        Inherits IRepositoryItemsSupport
        Sub OnEditorKeyDown(ByVal e As KeyEventArgs)
        Sub OnEditorKeyUp(ByVal e As KeyEventArgs)
        Sub OnEditorKeyPress(ByVal e As KeyPressEventArgs)
        Sub OnShowEditor(ByVal editor As BaseEdit)
        Sub OnHideEditor(ByVal editor As BaseEdit)
        Sub OnRequireHideEditor()
    End Interface

    ''' <summary>Keeps an editor container's repository items and its link to an external repository.</summary>
    Public MustInherit Class ContainerHelper
        Implements IDisposable
        Private _owner As IEditorContainer
        Private _items As New RepositoryItemCollection()
        Private _externalRepository As PersistentRepository

        Public Sub New(ByVal owner As IEditorContainer)
            _owner = owner
        End Sub

        Protected ReadOnly Property Owner() As IEditorContainer
            Get
                Return _owner
            End Get
        End Property

        Protected Overridable ReadOnly Property IsLoading() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property InplaceContainerType() As InplaceType
            Get
                Return InplaceType.Standalone
            End Get
        End Property

        Public Overridable ReadOnly Property RealToolTipController() As DevExpress.Utils.ToolTipController
            Get
                Return DevExpress.Utils.ToolTipController.DefaultController
            End Get
        End Property

        Public ReadOnly Property RepositoryItems() As RepositoryItemCollection
            Get
                Return _items
            End Get
        End Property

        Public Property ExternalRepository() As PersistentRepository
            Get
                Return _externalRepository
            End Get
            Set(ByVal value As PersistentRepository)
                _externalRepository = value
            End Set
        End Property

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            _items.Clear()
            _externalRepository = Nothing
        End Sub
    End Class

End Namespace
