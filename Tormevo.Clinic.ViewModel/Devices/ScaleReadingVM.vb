Imports HealthOMeterV2Scales
Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Receives the readings the scale's host control publishes: the weight in kilograms, or why
    ''' there is none.
    ''' </summary>
    Public Class ScaleReadingVM
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private m_Weight As Decimal?
        Private m_Message As String
#End Region

#Region "Constructor"
        ''' <summary>Subscribes to the readings that HealthOMeterHost publishes.</summary>
        Public Sub New()
            EventAggregatorservice.EventService.GetEvent(Of HealthOMeterValuesChangedEvent)().Subscribe(AddressOf OnReading, ThreadOption.UIThread)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The last weight read, in kilograms; Nothing when the scale gave none.</summary>
        Public Property Weight As Decimal?
            Get
                Return m_Weight
            End Get
            Set(value As Decimal?)
                m_Weight = value
                RaisePropertyChanged("Weight")
            End Set
        End Property

        Public Property Message As String
            Get
                Return m_Message
            End Get
            Set(value As String)
                m_Message = value
                RaisePropertyChanged("Message")
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>A weight becomes Weight; an error clears it and says why.</summary>
        Private Sub OnReading(reading As ScaleReading)
            If reading Is Nothing OrElse reading.ScaleError <> ScaleErrors.None Then
                Weight = Nothing
                Message = "The scale gave no weight. Step on the scale or check that it is connected."
            Else
                Weight = reading.Weight
                Message = Nothing
            End If
        End Sub
#End Region

    End Class

End Namespace
