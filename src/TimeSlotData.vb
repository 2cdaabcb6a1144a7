' Represents one time slot of the day grid as a start and end time with change notification, plus
' read-only values derived from the start time for display. Setting StartTime, EndTime or SlotType
' raises PropertyChanged for that name. The derived properties raise nothing of their own, so the
' parameterless RaisePropertyChanged is the way to announce all of them at once. An unset slot
' type reads as an unavailable default.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework

#Region " TimeSlotData "

Public Class TimeSlotData : Implements IDuration, INotifyPropertyChanged

    ''' <summary>
    ''' Both ends default to the current local time, each read separately, so a new slot starts with
    ''' a near-zero duration.
    ''' </summary>
    Private m_StartTime As DateTime = Now
    Private m_EndTime As DateTime = Now

    Public Overridable Property StartTime As DateTime Implements IDuration.StartTime
        Get
            Return m_StartTime
        End Get
        Set(value As DateTime)
            m_StartTime = value
            RaisePropertyChanged("StartTime")
        End Set
    End Property

    Public Overridable Property EndTime As DateTime Implements IDuration.EndTime
        Get
            Return m_EndTime
        End Get
        Set(value As DateTime)
            m_EndTime = value
            RaisePropertyChanged("EndTime")
        End Set
    End Property

#Region " Extended Properties "

    ''' <summary>
    ''' Checks only the minute, so 9:00:30 still counts as the top of the hour.
    ''' </summary>
    Public ReadOnly Property IsTopOfTheHour As Boolean
        Get
            Return StartTime.Minute = 0
        End Get
    End Property

    Public ReadOnly Property Hour As Integer
        Get
            Return StartTime.Hour
        End Get
    End Property

    ''' <summary>
    ''' Formats the whole start time with the current culture's short time pattern, so 9:30 keeps
    ''' its minutes instead of showing only the hour.
    ''' </summary>
    Public ReadOnly Property FormattedHour As String
        Get
            Return StartTime.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern)
        End Get
    End Property

#End Region

#Region " IDuration "

    Public ReadOnly Property Duration As TimeSpan
        Get
            Return UIExtentionMethods.Length(Me)
        End Get
    End Property

#End Region

#Region " Slot Type "

    Private m_SlotType As ICalendarSlotType

    Property SlotType As ICalendarSlotType
        Get
            ' Each read while unset builds a new default instance with precedence -1, so two reads
            ' return different objects, and changes made to one are lost.
            If m_SlotType Is Nothing Then
                'return default 
                Return New CalendarSlotTypeDefault With {.PrecedenceID = -1, .IsAvailable = False, .Name = "DefaultTimeSlot"}
            Else
                Return m_SlotType
            End If
        End Get
        Set(ByVal value As ICalendarSlotType)

            m_SlotType = value
            RaisePropertyChanged("SlotType")
        End Set
    End Property

#End Region

#Region " INotfyPropertyChanged Methods "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises a change for every property that Reflection.FindProperties returns for the runtime
    ''' type, which covers the derived read-only properties.
    ''' </summary>
    Public Sub RaisePropertyChanged()
        For Each t As System.Reflection.PropertyInfo In Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New PropertyChangedEventArgs(t.Name))
        Next t
    End Sub

    Protected Sub RaisePropertyChanged(ParamArray PropertyNames As String())
        For Each PropertyName As String In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))
        Next
    End Sub

    Protected Sub OnPropertyChanged(args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

#End Region

End Class

#End Region

#Region " CalendarHostItemContainer "

''' <summary>
''' Adds nothing to ContentControl; it is a separate type that styles and type checks can target on
''' their own.
''' </summary>
Public Class CalendarHostItemContainer : Inherits ContentControl

End Class

#End Region
