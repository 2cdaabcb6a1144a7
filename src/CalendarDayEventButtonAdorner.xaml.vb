' Code-behind for the control placed inside each event button's callout; it declares only an
' EventData dependency property, which CalendarDayEventButton passes to AddBindingDP together with
' its own EventData.
Imports Tormevo.Clinic.ViewModel
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Windows.Interop
Imports Microsoft.Win32
Public Class EventButtonAdornerControl
    ''' <summary>
    ''' The default is a CalendarEvent created once at registration, so an unlinked control still
    ''' reports a non-null EventData.
    ''' </summary>
    Public Shared ReadOnly EventDataProperty As DependencyProperty = DependencyProperty.Register("EventData",
                                                                                                 GetType(ICalendarEvent),
                                                                                                 GetType(EventButtonAdornerControl),
                                                                                                 New PropertyMetadata(New CalendarEvent))


    Public Property EventData() As ICalendarEvent
        Get
            Return GetValue(EventDataProperty)
        End Get
        Set(value As ICalendarEvent)
            SetValue(EventDataProperty, value)
        End Set
    End Property

End Class
