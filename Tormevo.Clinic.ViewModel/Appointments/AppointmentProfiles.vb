Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' An appointment profile screen (custom, sub-type, system-defined, cancel future appointments):
    ''' shows the stored profile of its kind, editable only by a user who may change appointments.
    ''' Each screen's view model names its kind; this base loads it.
    ''' </summary>
    Public MustInherit Class AppointmentProfileBase
        Inherits ViewModelBase

#Region "Fields"
        Protected ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Kind As String
#End Region

        ''' <summary>Loads the profile of the kind through the facade; Nothing takes the server's.</summary>
        Protected Sub New(kind As String, facade As DataFacadeProxy)
            m_Kind = kind
            m_Facade = If(facade, DataServicesFactory.GetDataFacade())
            Load()
        End Sub

#Region "Properties"
        ''' <summary>The id of the stored profile; Nothing while none is stored.</summary>
        Public Property ProfileId As String

        ''' <summary>True when the signed-in user may change appointment settings.</summary>
        Public Property HasChangePrivileges As Boolean
#End Region

#Region "Methods"
        ''' <summary>Finds the profile of this kind and the user's right to change it.</summary>
        Public Overridable Sub Load()
            Dim profile As DataRecord = m_Facade.Search("AppointmentProfile", Criteria("Kind", m_Kind)).FirstOrDefault()
            ProfileId = If(profile Is Nothing, Nothing, profile.Id)
            HasChangePrivileges = LoginVM.CurrentUserHasRole("Administrator", "Nutritionist")
            RaisePropertyChanged()
        End Sub
#End Region

    End Class

    ''' <summary>The cancel future appointments profile screen.</summary>
    Public Class CancelFutureAppointmentsViewModel
        Inherits AppointmentProfileBase
        Public Sub New()
            Me.New(Nothing)
        End Sub
        Public Sub New(facade As DataFacadeProxy)
            MyBase.New("CancelFuture", facade)
        End Sub
    End Class

    ''' <summary>The custom appointment profile screen.</summary>
    Public Class CustomAppointment
        Inherits AppointmentProfileBase
        Public Sub New()
            Me.New(Nothing)
        End Sub
        Public Sub New(facade As DataFacadeProxy)
            MyBase.New("Custom", facade)
        End Sub
    End Class

    ''' <summary>The sub-type appointment profile screen.</summary>
    Public Class SubTypeAppointment
        Inherits AppointmentProfileBase
        Public Sub New()
            Me.New(Nothing)
        End Sub
        Public Sub New(facade As DataFacadeProxy)
            MyBase.New("SubType", facade)
        End Sub
    End Class

    ''' <summary>The system-defined appointment type profile screen.</summary>
    Public Class SystemDefinedAppointmentType
        Inherits AppointmentProfileBase
        Public Sub New()
            Me.New(Nothing)
        End Sub
        Public Sub New(facade As DataFacadeProxy)
            MyBase.New("SystemDefined", facade)
        End Sub
    End Class

End Namespace
