Imports System.ComponentModel

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A span of time that a time range control edits.
    ''' </summary>
    Public Interface ITimeDuration
        Inherits IDuration, INotifyPropertyChanged
        ReadOnly Property Duration As TimeSpan
    End Interface

    ''' <summary>
    ''' A start and an end; the end is never before the start (an earlier end is moved up to the start).
    ''' </summary>
    Public Class TimeDuration
        Inherits NotifyPropertyChangedBase
        Implements ITimeDuration

        Private m_StartTime As Date
        Private m_EndTime As Date

        Public Sub New(startTime As Date, length As TimeSpan)
            m_StartTime = startTime
            m_EndTime = If(length < TimeSpan.Zero, startTime, startTime + length)
        End Sub

        ''' <summary>A start after the end moves the end along with it.</summary>
        Public Property StartTime As Date Implements IDuration.StartTime
            Get
                Return m_StartTime
            End Get
            Set(value As Date)
                m_StartTime = value
                If m_EndTime < value Then m_EndTime = value
                RaisePropertyChanged()
            End Set
        End Property

        Public Property EndTime As Date Implements IDuration.EndTime
            Get
                Return m_EndTime
            End Get
            Set(value As Date)
                m_EndTime = If(value < m_StartTime, m_StartTime, value)
                RaisePropertyChanged()
            End Set
        End Property

        Public ReadOnly Property Duration As TimeSpan Implements ITimeDuration.Duration
            Get
                Return m_EndTime - m_StartTime
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The bounds of the program's day for time pickers.
    ''' </summary>
    Public Class TimeHelper
        ''' <summary>Today at 00:00 by the program's clock.</summary>
        Public Shared Function CurrentDayMinimumTime() As Date
            Return Global.Tormevo.ViewModel.TormevoDateAndTimeForView.TormevoDate
        End Function

        ''' <summary>The last second of today by the program's clock.</summary>
        Public Shared Function CurrentDayMaximumTime() As Date
            Return CurrentDayMinimumTime().AddDays(1).AddSeconds(-1)
        End Function
    End Class

End Namespace

Namespace Tormevo.ViewModel

    ''' <summary>
    ''' The program's clock for the views.
    ''' </summary>
    Public Class TormevoDateAndTimeForView
        Public Shared ReadOnly Property TormevoDateTime As Date
            Get
                Return Date.Now
            End Get
        End Property

        Public Shared ReadOnly Property TormevoDate As Date
            Get
                Return TormevoDateTime.Date
            End Get
        End Property
    End Class

End Namespace
