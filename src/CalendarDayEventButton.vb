' A toggle button for a calendar event that carries the event in EventData and attaches a callout
' as its adorned panel content. The constructor reads EventAdorner, which lazily builds a
' CalloutContentControl holding an EventButtonAdornerControl. The callout is made non-focusable
' and invisible to hit testing before it is attached. IsSelected pushes its value into IsChecked,
' and a double-click runs the callout's CloseAdornerCommand.
Imports Tormevo.Clinic.ViewModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class CalendarDayEventButton : Inherits System.Windows.Controls.Primitives.ToggleButton
#Region "Dependency Properties"
    Public Shared ReadOnly EventDataProperty As DependencyProperty = DependencyProperty.Register("EventData",
                                                                                                 GetType(ICalendarEvent),
                                                                                                 GetType(CalendarDayEventButton),
                                                                                                 New PropertyMetadata(Nothing, AddressOf CalendarDayEventButton.OnEventDataChanged))

    Public Shared ReadOnly IsSelectedProperty As DependencyProperty = DependencyProperty.Register("IsSelected",
                                                                                                  GetType(Boolean),
                                                                                                  GetType(CalendarDayEventButton),
                                                                                                  New PropertyMetadata(False, AddressOf CalendarDayEventButton.OnIsSelectedChanged))

#End Region
    Sub New()

        EventAdorner.SetValue(FocusableProperty, False)
        EventAdorner.SetValue(IsHitTestVisibleProperty, False)
        Me.SetValue(AdornedPanelService.PanelContentProperty, EventAdorner)
        ' InitialShowDelay is in milliseconds, so the tooltip waits half a second.
        Me.SetValue(ToolTipService.InitialShowDelayProperty, 500)
    End Sub

    ''' <summary>
    ''' Public fields filled on the first EventAdorner read; because the constructor performs that
    ''' read, m_Callout is set before any handler can run.
    ''' </summary>
    Public m_Adorner As EventButtonAdornerControl, m_Callout As CalloutContentControl
    Public ReadOnly Property EventAdorner() As CalloutContentControl
        Get
            If m_Callout Is Nothing Then
                m_Callout = New CalloutContentControl
                m_Adorner = New EventButtonAdornerControl

                ' Hands AddBindingDP this button, its EventDataProperty and the adorner's
                ' EventDataProperty; this runs only once, when m_Callout is still Nothing.
                m_Adorner.AddBindingDP(Of CalendarDayEventButton)(Me,
                                                                  EventDataProperty,
                                                                  EventButtonAdornerControl.EventDataProperty)


                m_Callout.Content = m_Adorner
            End If
            Return m_Callout
        End Get

    End Property
    Public Property EventData() As ICalendarEvent
        Get
            Return GetValue(EventDataProperty)
        End Get
        Set(value As ICalendarEvent)
            SetValue(EventDataProperty, value)
        End Set
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return GetValue(IsSelectedProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSelectedProperty, value)
        End Set
    End Property


    Private Sub CalendarDayEventButton_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDoubleClick
        ' Relies on m_Callout having been created in the constructor; the command receives True as
        ' its parameter.
        m_Callout.CloseAdornerCommand.Execute(True)
    End Sub

    Public Shared Sub OnEventDataChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim CalendarDayEventButton As CalendarDayEventButton = TryCast(d, CalendarDayEventButton)
        If CalendarDayEventButton Is Nothing Then Return

    End Sub

    Public Shared Sub OnIsSelectedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim CalendarDayEventButton As CalendarDayEventButton = TryCast(d, CalendarDayEventButton)
        If CalendarDayEventButton Is Nothing Then Return

        Dim NewValue As Boolean = DirectCast(e.NewValue, Boolean)
        ' IsChecked is nullable: when it is Nothing the comparison yields Nothing, which If treats
        ' as False, so an indeterminate button is left unchanged. Syncing runs only from
        ' IsSelected to IsChecked; a click changes IsChecked without writing IsSelected.
        If CalendarDayEventButton.IsChecked <> NewValue Then
            CalendarDayEventButton.IsChecked = NewValue
            ' Assigns the value IsSelected already holds, so no second change notification or
            ' recursion follows.
            CalendarDayEventButton.IsSelected = NewValue
        End If
    End Sub

End Class
