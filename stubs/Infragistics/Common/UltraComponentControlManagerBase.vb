' Stand-in part of the control vendor's UltraComponentControlManagerBase (Infragistics.Win; the rest is the
' code base's own UltraComponentControlManagerBase.vb): every property change the manager notifies also reaches
' OnPropertyChanged, which the managers override. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public MustInherit Class UltraComponentControlManagerBase
        Implements IUltraComponent

        Private _designerChangeNotificationsEnabled As Boolean = True

        ''' <summary>Whether changes are passed to the designer's change service.</summary>
        Private Property DesignerChangeNotificationsEnabled() As Boolean Implements IUltraComponent.DesignerChangeNotificationsEnabled
            Get
                Return Me._designerChangeNotificationsEnabled
            End Get
            Set(ByVal value As Boolean)
                Me._designerChangeNotificationsEnabled = value
            End Set
        End Property

        Protected Overrides Sub NotifyPropChange(ByVal propId As Object, ByVal trigger As Infragistics.Shared.PropChangeInfo)
            MyBase.NotifyPropChange(propId, trigger)
            Me.OnPropertyChanged(New PropertyChangedEventArgs(New Infragistics.Shared.PropChangeInfo(Me, propId, trigger)))
        End Sub

        ''' <summary>Raised for each property change of the manager.</summary>
        Public Event PropertyChanged As PropertyChangedEventHandler

        ''' <summary>Called for each property change of the manager: the designer is told, then PropertyChanged is raised.</summary>
        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            Me.NotifyDesignEnvironmentOfChange()
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        ''' <summary>Tells the designer's change service (when sited in a designer) that the component changed.</summary>
        Protected Sub NotifyDesignEnvironmentOfChange()
            If Not Me._designerChangeNotificationsEnabled OrElse Me.Site Is Nothing OrElse Not Me.Site.DesignMode Then Return
            Dim service As System.ComponentModel.Design.IComponentChangeService = TryCast(Me.Site.GetService(GetType(System.ComponentModel.Design.IComponentChangeService)), System.ComponentModel.Design.IComponentChangeService)
            If service IsNot Nothing Then service.OnComponentChanged(Me, Nothing, Nothing, Nothing)
        End Sub

    End Class

End Namespace
