' Tracks whether a content control has become too narrow for its full text, and exposes the answer
' as the IsShortTextWidth dependency property beside its Text and EventSubType values. The Loaded
' and SizeChanged handlers run the same width test against ShortTextWidth. The flag is therefore
' set once the control is first laid out and kept current on every later resize. A change to
' ShortTextWidth alone does not re-run the test; the flag is recalculated only on those two
' events.
Imports Tormevo.Clinic.ViewModel
Imports System.Windows

Public Class AppointmentsLabel : Inherits System.Windows.Controls.ContentControl
#Region "Dependency Properties"
    Public Shared ReadOnly EventSubTypeProperty As DependencyProperty = DependencyProperty.Register("EventSubType", GetType(CalendarEventSubType), GetType(AppointmentsLabel), New PropertyMetadata(New CalendarEventSubType))

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text",
                                                                                           GetType(String),
                                                                                           GetType(AppointmentsLabel),
                                                                                           New FrameworkPropertyMetadata(""))


    ''' <summary>
    ''' Width threshold compared with ActualWidth, in the same device-independent units; it defaults
    ''' to 15.0.
    ''' </summary>
    Public Shared ReadOnly ShortTextWidthProperty As DependencyProperty = DependencyProperty.Register("ShortTextWidth",
                                                                                                      GetType(Double),
                                                                                                      GetType(AppointmentsLabel),
                                                                                                      New FrameworkPropertyMetadata(15.0))

    ''' <summary>
    ''' Written by the two handlers below, so any value set from outside is replaced at the next
    ''' load or resize.
    ''' </summary>
    Public Shared ReadOnly IsShortTextWidthProperty As DependencyProperty = DependencyProperty.Register("IsShortTextWidth",
                                                                                         GetType(Boolean),
                                                                                         GetType(AppointmentsLabel),
                                                                                         New FrameworkPropertyMetadata(False))
#End Region

    Public Property EventSubType() As CalendarEventSubType
        Get
            Return GetValue(EventSubTypeProperty)
        End Get
        Set(value As CalendarEventSubType)
            SetValue(EventSubTypeProperty, value)
        End Set
    End Property

    Public Property Text() As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property ShortTextWidth() As Double
        Get
            Return GetValue(ShortTextWidthProperty)
        End Get
        Set(value As Double)
            SetValue(ShortTextWidthProperty, value)
        End Set
    End Property


    Public Property IsShortTextWidth() As Boolean
        Get
            Return GetValue(IsShortTextWidthProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsShortTextWidthProperty, value)
        End Set
    End Property

    Private Sub AppointmentsLabel_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A width strictly greater than the threshold means full text: with the default 15.0, an
        ' ActualWidth of 16 clears the flag, while 15 or less sets it.
        If Me.ActualWidth > Me.ShortTextWidth Then

            ' Assigns only when the value would differ, so an unchanged flag gets no new SetValue.
            If IsShortTextWidth Then
                IsShortTextWidth = False
            End If
        Else

            If Not IsShortTextWidth Then
                IsShortTextWidth = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Repeats the Loaded test because Loaded fires once; every later size change must re-check the
    ''' threshold.
    ''' </summary>
    Private Sub AppointmentsLabel_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        If Me.ActualWidth > Me.ShortTextWidth Then

            If IsShortTextWidth Then
                IsShortTextWidth = False
            End If
        Else

            If Not IsShortTextWidth Then
                IsShortTextWidth = True
            End If
        End If

    End Sub

End Class
