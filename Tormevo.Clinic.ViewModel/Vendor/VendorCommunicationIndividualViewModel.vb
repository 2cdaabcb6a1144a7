Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' An individual vendor communication (VendorCommunicationIndividualPopupView): the programme
    ''' level the communication is sent by, saved as soon as the user picks it.
    ''' </summary>
    Public Class VendorCommunicationIndividualViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        Private m_Communication As DataRecord
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            MaintenanceVendor = New VendorMaintenance With {.ProgramLevels = m_Facade.GetReferenceList("ProgramLevel").Select(Function(r) New ProgramLevelItem With {.MaintenanceListId = r.Code, .Description = r.Description}).ToList()}
            m_Communication = If(FindFirst("VendorCommunication", "Kind", "Individual"), New DataRecord())
            m_Communication("Kind") = "Individual"
        End Sub

#Region "Properties"
        Public ReadOnly Property MaintenanceVendor As VendorMaintenance

        ''' <summary>The communication record; its SentByLevel is the level chosen.</summary>
        Public ReadOnly Property Communication As DataRecord
            Get
                Return m_Communication
            End Get
        End Property

        ''' <summary>
        ''' The level the user picked (written by the view only): a level of the list is saved with
        ''' the communication; any other value is refused.
        ''' </summary>
        Public WriteOnly Property UserDistributionListId As Object
            Set(value As Object)
                Dim level As String = If(value, "").ToString()
                ClearValidationErrors("UserDistributionListId")
                If level.Length = 0 Then Return
                If Not MaintenanceVendor.ProgramLevels.Any(Function(l) l.MaintenanceListId = level) Then
                    AddValidationError("UserDistributionListId", New ArgumentException(String.Format("'{0}' is not a programme level.", level)))
                    Return
                End If
                m_Communication("SentByLevel") = level
                m_Communication = m_Facade.Save("VendorCommunication", m_Communication)
                ShowStatus("The communication level is saved.")
            End Set
        End Property
#End Region

    End Class

    ''' <summary>The vendor maintenance lists the communication popup offers.</summary>
    Public Class VendorMaintenance
        Public Property ProgramLevels As List(Of ProgramLevelItem)
    End Class

    ''' <summary>A programme level as the level combo box lists it.</summary>
    Public Class ProgramLevelItem
        Public Property MaintenanceListId As String
        Public Property Description As String
    End Class

End Namespace
