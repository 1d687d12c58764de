' Stand-in parts of the control vendor's core (Infragistics.Shared.PropChangeInfo, Infragistics.Win's UIElement,
' UIElementsCollection, DrawUtility) that only the schedule family calls, and the schedule's resource anchor.
' Written from the callers in UltraWinSchedule.
Namespace Infragistics.Shared

    Partial Public Class PropChangeInfo

        ''' <summary>The first source in the trigger chain that is of the type, or Nothing.</summary>
        Public Function FindSource(ByVal type As Type) As Object
            Dim pci As PropChangeInfo = Me
            While pci IsNot Nothing
                If pci.Source IsNot Nothing AndAlso type.IsInstanceOfType(pci.Source) Then Return pci.Source
                pci = pci.Trigger
            End While
            Return Nothing
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>The type whose namespace anchors the schedule's embedded resources.</summary>
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

    ''' <summary>The string customizer the schedule's SR consults before its resources.</summary>
    Friend NotInheritable Class ResourceCustomizerLocator
        Private Shared ReadOnly _customizer As New Infragistics.Shared.ResourceCustomizer()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Customizer() As Infragistics.Shared.ResourceCustomizer
            Get
                Return _customizer
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>The colours of the schedule's Office 2003 view style (working and non-working hours, today).</summary>
    Friend Class Outlook2003Colors

        Protected Sub New()
        End Sub

        Friend Shared ReadOnly Property WorkingHourTimeSlotBackColor() As Color
            Get
                Return Color.FromArgb(255, 255, 213)
            End Get
        End Property

        Friend Shared ReadOnly Property NonWorkingHourTimeSlotBackColor() As Color
            Get
                Return Color.FromArgb(255, 244, 188)
            End Get
        End Property

        ''' <summary>The lighter border between the slots of one hour, from the hour's border colour.</summary>
        Friend Shared Function GetIntraHourTimeSlotBorderColor(ByVal hourBorderColor As Color) As Color
            Return ControlPaint.Light(hourBorderColor)
        End Function

        Friend Shared Function GetTodayBorderColor(ByVal office2003 As Boolean) As Color
            Return If(office2003, Color.FromArgb(238, 147, 17), SystemColors.Highlight)
        End Function

        ''' <summary>The second colour of today's header gradient, from its first.</summary>
        Friend Shared Function GetTodayHeaderBackColor2(ByVal backColor As Color) As Color
            Return ControlPaint.Dark(backColor, 0.1F)
        End Function

    End Class

End Namespace

Namespace Infragistics.Win.Scheduler

    ''' <summary>The same colours under the name the day view's time slots use.</summary>
    Friend NotInheritable Class Outlook2003Colors
        Inherits Infragistics.Win.UltraWinSchedule.Outlook2003Colors
    End Class

End Namespace
