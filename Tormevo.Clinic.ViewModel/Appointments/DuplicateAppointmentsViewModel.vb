Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The duplicate appointments of a clinic: a client (WicId) booked more than once on the same day
    ''' (of StartTime), in the Appointment fields the master calendar books with.
    ''' </summary>
    Public Class DuplicateAppointmentsViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade(), If(LoginVM.CurrentUser Is Nothing, Nothing, LoginVM.CurrentUser("ClinicId")))
        End Sub

        Public Sub New(facade As DataFacadeProxy, clinicId As String)
            m_Facade = facade
            Load(clinicId)
        End Sub

#Region "Properties"
        ''' <summary>The clinic whose appointments are checked.</summary>
        Public ReadOnly Property _currentClinic As New DuplicateAppointmentsClinic

        ''' <summary>The clinic categories to show the clinic's category by.</summary>
        Public ReadOnly Property GP_DATA As New DuplicateAppointmentsChoices

        ''' <summary>Every appointment that shares client and day with another.</summary>
        Public ReadOnly Property DuplicateAppointments As New ObservableCollection(Of DuplicateAppointment)
#End Region

#Region "Methods"
        ''' <summary>Reads the categories, the clinic and its appointments, and keeps the duplicates.</summary>
        Public Sub Load(clinicId As String)
            For Each category As ReferenceItem In m_Facade.GetReferenceList("ClinicCategory")
                GP_DATA.clinic_categories.Add(New ClinicCategory With {.DATA_CLINIC_CATEGORY_ID = category.Code, .CLINIC_CATEGORY_NAME = category.Description})
            Next
            If String.IsNullOrEmpty(clinicId) Then Return
            Dim clinic As DataRecord = m_Facade.Search("ClinicSetting", Criteria("ClinicId", clinicId)).FirstOrDefault()
            If clinic IsNot Nothing Then _currentClinic.clinic_category_id = clinic("CategoryId")
            Dim appointments As List(Of DataRecord) = m_Facade.Search("Appointment", Criteria("Clinic", clinicId))
            For Each sameDay In appointments.GroupBy(Function(a) a("WicId") & "|" & Left(a("StartTime"), 10)).Where(Function(g) g.Count() > 1 AndAlso Not g.Key.StartsWith("|"))
                For Each appointment As DataRecord In sameDay
                    DuplicateAppointments.Add(New DuplicateAppointment With {.CLIENT_FIRST_NAME = appointment("FirstName"), .ACTION_TYPE_CODE = appointment("AppointmentType"), .APPOINTMENT_ACTION = appointment("CanceledBy")})
                Next
            Next
        End Sub
#End Region

    End Class

    ''' <summary>The checked clinic.</summary>
    Public Class DuplicateAppointmentsClinic
        Public Property clinic_category_id As String
    End Class

    ''' <summary>The choices of the duplicate appointments screen.</summary>
    Public Class DuplicateAppointmentsChoices
        Public ReadOnly Property clinic_categories As New ObservableCollection(Of ClinicCategory)
    End Class

    ''' <summary>A clinic category.</summary>
    Public Class ClinicCategory
        Public Property DATA_CLINIC_CATEGORY_ID As String
        Public Property CLINIC_CATEGORY_NAME As String
    End Class

    ''' <summary>One appointment of a duplicate pair; DiscardReason is ticked to discard it.</summary>
    Public Class DuplicateAppointment
        Public Property CLIENT_FIRST_NAME As String
        Public Property DiscardReason As Boolean
        Public Property ACTION_TYPE_CODE As String
        Public Property APPOINTMENT_ACTION As String
    End Class

End Namespace
