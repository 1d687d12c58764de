' Designer property tab that, for a control hosted in a dockable control pane, shows the pane's
' properties instead of the control's. The dock manager is found by scanning the designer host's
' container, and CanExtend offers the tab only for controls the manager maps to a pane.
' GetProperties wraps each pane property except Control in SurrogatePropertyDescriptor, which
' reports the selected control's type but forwards every read, write, reset and serialization
' query to the pane. The tab image is loaded from an embedded resource when the tab is built and
' released in Dispose.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing

Namespace Infragistics.Win.UltraWinDock.Design

    ''' <summary>
    ''' Defines a property exclusive to DockableControlPane objects.
    ''' </summary>
    Public Class ControlPanePropertyTab : Inherits PropertyTab

        ''' <summary>
        ''' Owned by the tab and disposed with it.
        ''' </summary>
        Private bitmapValue As Bitmap

        ''' <summary>
        ''' Queried for IDesignerHost on every DockManager access; nothing is cached.
        ''' </summary>
        Private provider As IServiceProvider

        ''' <summary>
        ''' The component arguments the grid passes in are ignored; each call goes to the stored
        ''' pane instead.
        ''' </summary>
        Private Class SurrogatePropertyDescriptor : Inherits PropertyDescriptor

            Private baseDescriptor As PropertyDescriptor = Nothing
            Private component As Object = Nothing
            Private propComponent As Object = Nothing

            Public Sub New(propComponent As Object, component As Object, baseDescriptor As PropertyDescriptor, attributes As Attribute())
                ' Keeps the wrapped property's name and receives a copy of its attributes.
                MyBase.New(baseDescriptor.Name, attributes)
                Me.propComponent = propComponent
                Me.component = component
                Me.baseDescriptor = baseDescriptor
            End Sub

            Public Overrides Function CanResetValue(component As Object) As Boolean

                Return baseDescriptor.CanResetValue(Me.propComponent)
            End Function

            Public Overrides ReadOnly Property ComponentType() As Type

                Get

                    ' Reports the selected control's type even though the values come from the
                    ' pane.
                    Return component.[GetType]()
                End Get
            End Property

            Public Overrides Function GetValue(component As Object) As Object

                Return baseDescriptor.GetValue(Me.propComponent)
            End Function

            Public Overrides ReadOnly Property IsReadOnly() As Boolean

                Get

                    Return baseDescriptor.IsReadOnly
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType() As Type

                Get

                    Return baseDescriptor.PropertyType
                End Get
            End Property

            Public Overrides Sub ResetValue(component As Object)

                baseDescriptor.ResetValue(Me.propComponent)
            End Sub

            Public Overrides Sub SetValue(component As Object, value As Object)

                baseDescriptor.SetValue(Me.propComponent, value)
            End Sub

            Public Overrides Function ShouldSerializeValue(component As Object) As Boolean

                Return baseDescriptor.ShouldSerializeValue(Me.propComponent)
            End Function
        End Class

        Public Sub New(provider As IServiceProvider)
            Me.provider = provider
            Me.bitmapValue = GetPropertyPageImage()
        End Sub

        Private Function GetPropertyPageImage() As Bitmap
            ' The manifest resource name is scoped by the namespace of AssemblyRef.ResourcesType.
            Dim strm As Stream = GetType(UltraDockManager).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "UltraDockManager.bmp")

            ' Nothing if the decoded image is not a Bitmap.
            Return TryCast(Image.FromStream(strm), Bitmap)
        End Function

        Private ReadOnly Property DesignerHost() As IDesignerHost
            Get

                Return TryCast(provider.GetService(GetType(IDesignerHost)), IDesignerHost)
            End Get
        End Property

        ''' <summary>
        ''' Returns the first UltraDockManager in the designer container, or Nothing when there is
        ''' no host, no container or no manager.
        ''' </summary>
        Private ReadOnly Property DockManager() As UltraDockManager
            Get
                Dim designer As IDesignerHost = Me.DesignerHost

                If designer Is Nothing Then
                    Return Nothing
                End If

                If designer.Container Is Nothing Then
                    Return Nothing
                End If


                For Each comp As IComponent In designer.Container.Components
                    If TypeOf comp Is UltraDockManager Then
                        Return DirectCast(comp, UltraDockManager)
                    End If
                Next

                Return Nothing
            End Get

        End Property

        Public Overrides Function CanExtend(extendee As Object) As Boolean
            Dim extendeeControl As Control = TryCast(extendee, Control)

            If extendeeControl Is Nothing Then
                Return False
            End If

            Dim manager As UltraDockManager = Me.DockManager

            If manager Is Nothing Then
                Return False
            End If

            ' True only when the manager maps this control to a pane.
            Return Not(manager.PaneFromControl(extendeeControl) Is Nothing)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)

            ' The reference is cleared so a second Dispose call does not touch the bitmap again.
            If disposing AndAlso Not bitmapValue Is Nothing Then
                bitmapValue.Dispose()
                bitmapValue = Nothing
            End If

            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Function GetProperties(component As Object, attributes As Attribute()) As PropertyDescriptorCollection

            ' Uses no context, so the overload below handles both entry points.
            Return Me.GetProperties(Nothing, component, attributes)
        End Function

        Public Overrides Function GetProperties(context As ITypeDescriptorContext, component As Object, attributes As Attribute()) As PropertyDescriptorCollection

            Dim manager As UltraDockManager = Me.DockManager
            Dim pane As DockableControlPane = If(manager Is Nothing, Nothing, manager.PaneFromControl(TryCast(component, Control)))

            If manager Is Nothing OrElse pane Is Nothing Then
                ' A control without a pane gets no properties in this tab. Other objects fall back
                ' to their converter's properties, or to TypeDescriptor's when there is no
                ' converter.
                If TypeOf (component) Is Control Then
                    Return Nothing
                End If

                Dim converter As TypeConverter = TypeDescriptor.GetConverter(component)

                If converter IsNot Nothing Then
                    Return converter.GetProperties(context, component, attributes)
                Else
                    Return TypeDescriptor.GetProperties(component, attributes)
                End If
            End If

            ' Panes marked as inherited show no properties.
            If manager.IsInheritedPane(pane) Then
                Return Nothing
            End If

            Dim paneConverter As TypeConverter = TypeDescriptor.GetConverter(pane)
            Dim pdc As PropertyDescriptorCollection = paneConverter.GetProperties(Nothing, pane, attributes)
            Dim propList As New ArrayList()

            For Each propertyDescriptor As PropertyDescriptor In pdc
                If propertyDescriptor.Name = "Control" Then
                    Continue For
                End If

                ' Each remaining descriptor is wrapped with a copy of its attributes, pairing the
                ' pane as the target of reads and writes with the selected component.
                Dim attrs As AttributeCollection = propertyDescriptor.Attributes
                Dim copy(attrs.Count - 1) As Attribute

                attrs.CopyTo(copy, 0)
                Dim sdp As New SurrogatePropertyDescriptor(pane, component, propertyDescriptor, copy)
                propList.Add(sdp)
            Next

            ' The untyped ArrayList is converted to the typed array the collection constructor
            ' needs.
            Dim propArray As PropertyDescriptor() = CType(propList.ToArray(GetType(PropertyDescriptor)), PropertyDescriptor())
            Dim newProps As New PropertyDescriptorCollection(propArray)

            Return newProps
        End Function

        Public Overrides ReadOnly Property Bitmap() As Bitmap
            Get

                ' May be Nothing if the resource did not decode to a Bitmap.
                Return bitmapValue
            End Get
        End Property

        Public Overrides ReadOnly Property TabName() As String
            Get

                ' The caption is read from the localized string resources.
                Return SR.GetString("ControlPanePropertyTabName")
            End Get
        End Property
    End Class

End Namespace
