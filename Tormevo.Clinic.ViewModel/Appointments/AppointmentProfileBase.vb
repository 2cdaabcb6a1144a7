Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' An appointment profile screen (custom, sub-type, system-defined, cancel future appointments):
    ''' shows the stored profile of its kind, editable only by a user who may change appointments.
    ''' </summary>
    Public MustInherit Class AppointmentProfileBase
        Inherits ViewModelBase

#Region "Fields"
        Protected ReadOnly m_Facade As DataFacadeProxy
#End Region

        Protected Sub New(facade As DataFacadeProxy)
            m_Facade = facade
        End Sub

#Region "Properties"
        ''' <summary>The kind of profile, as stored in the AppointmentProfile record.</summary>
        Protected MustOverride ReadOnly Property Kind As String

        ''' <summary>The id of the stored profile; Nothing while none is stored.</summary>
        Public Property ProfileId As String

        ''' <summary>True when the signed-in user may change appointment settings.</summary>
        Public Property HasChangePrivileges As Boolean
#End Region

#Region "Methods"
        ''' <summary>Finds the profile of this kind and the user's right to change it.</summary>
        Public Overridable Sub Load()
            Dim profile As DataRecord = m_Facade.Search("AppointmentProfile", Criteria("Kind", Kind)).FirstOrDefault()
            ProfileId = If(profile Is Nothing, Nothing, profile.Id)
            HasChangePrivileges = UserMayChangeAppointments()
            RaisePropertyChanged()
        End Sub
#End Region

    End Class

End Namespace
