' A progress bar editor whose value is an Integer kept within Minimum..Maximum of its
' RepositoryItemProgressBar. Every EditValue assignment passes through ConvertCheckValue.
' Position, PerformStep, Increment and Decrement all go through EditValue, so they are clamped the
' same way. When the item's range changes, it calls OnMinMaxChanged, which clamps the current
' position again.
#Region "Usings"
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils

#End Region

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' A best way to extend a progress bar with the various features supported by other editors.
    ''' </summary>
    <ToolboxItem(True)> _
    Public Class ProgressBarControl
        Inherits BaseEdit

        #Region "ctor & base methods"
        ''' <summary>
        ''' The initial value 0 is written to the field directly, bypassing the EditValue setter,
        ''' and the old value is made equal to it.
        ''' </summary>
        Public Sub New()
            MyBase.new()
            MyBase.TabStop = False
            Me.fEditValue = 0
            fOldEditValue = Me.fEditValue
        End Sub

        <Description("Gets the editor's class name.")>  _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ProgressBarControl"
            End Get
        End Property

        <Description("Gets an object containing properties, methods and events specific to progress bar controls."), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <Category("Properties")> _
        Public Shadows ReadOnly Property Properties() As RepositoryItemProgressBar
            Get
                Return TryCast(MyBase.Properties, RepositoryItemProgressBar)
            End Get
        End Property

        #End Region

        <DefaultValue(0), Browsable(False)> _
        Public Overrides Property EditValue() As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal value As Object)
                ' Nothing and DBNull are stored unchanged. Anything else is converted and clamped:
                ' with Maximum 100, the string "150" becomes 100, and an unconvertible value
                ' becomes Minimum.
                MyBase.EditValue = ConvertCheckValue(value)
            End Set
        End Property

        <DefaultValue(0), Description("Gets or sets progress bar position."), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        RefreshProperties(RefreshProperties.All)> _
        Public Overridable Property Position() As Integer
            Get
                ' A Nothing EditValue converts to 0 and is then clamped, so with Minimum 10
                ' Position reads 10.
                Return Properties.ConvertValue(EditValue)
            End Get
            Set(ByVal value As Integer)
                EditValue = Properties.CheckValue(value)
            End Set
        End Property

        Protected Overridable Function ConvertCheckValue(ByVal val As Object) As Object
            If val Is Nothing OrElse TypeOf val Is DBNull Then
                Return val
            End If
            Return Properties.ConvertValue(val)
        End Function

        ''' <summary>
        ''' Step is not validated, but the result is clamped: Position 95 with Step 10 and Maximum
        ''' 100 gives 100.
        ''' </summary>
        Public Overridable Sub PerformStep()
            Me.Position += Properties.Step
        End Sub

        Public Sub Increment(ByVal val As Integer)
            Me.Position += val
        End Sub

        Public Sub Decrement(ByVal val As Integer)
            Me.Position -= val
        End Sub

        #Region "misc"

        ''' <summary>
        ''' Skipped while loading, so that properties read in any order do not clamp the value too
        ''' early. Otherwise the position is clamped to the new range.
        ''' </summary>
        Protected Friend Overridable Sub OnMinMaxChanged()
            If IsLoading Then
                Return
            End If
            Me.Position = Properties.CheckValue(Position)
        End Sub

        #End Region
    End Class
End Namespace
