Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>The participant shown on a contact screen.</summary>
    Public Class ContactDemographics
        Public Property ParticipantName As String
    End Class

    ''' <summary>
    ''' The open family assessment contact and its participant (the open visit's, else the contact's);
    ''' saving stores the contact under the participant's name, which it needs.
    ''' </summary>
    Public Class FamilyAssessmentContactViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Contact As DataRecord
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            m_Contact = If(facade.Search("FamilyAssessmentContact", Criteria("Status", "Open")).LastOrDefault(), New DataRecord With {.Fields = Criteria("Status", "Open")})
            DemographicsInstance = New ContactDemographics With {.ParticipantName = If(facade.Search("Visit", Criteria("Status", "Open")).LastOrDefault()?("ParticipantName"), m_Contact("ParticipantName"))}
            SaveContactCommand = New RelayCommand(Sub(o) SaveContact())
        End Sub

        Public ReadOnly Property DemographicsInstance As ContactDemographics
        Public ReadOnly Property SaveContactCommand As ICommand

        ''' <summary>Stores the contact; a participant name is required.</summary>
        Private Sub SaveContact()
            ClearValidationErrors("ParticipantName")
            If String.IsNullOrWhiteSpace(DemographicsInstance.ParticipantName) Then
                AddValidationError("ParticipantName", New ArgumentException("The contact needs the participant's name."))
                Return
            End If
            m_Contact("ParticipantName") = DemographicsInstance.ParticipantName.Trim()
            m_Contact.Id = m_Facade.Save("FamilyAssessmentContact", m_Contact).Id
            ShowStatus("The family assessment contact is saved.")
        End Sub

    End Class

    ''' <summary>The family work flow: the local agencies and the clinics.</summary>
    Public Class FamilyWorkFlowViewModel
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            LocalAgencyStatictics = facade.GetReferenceList("LocalAgency").Select(Function(a) New WorkFlowItem With {.Id = a.Code, .Name = a.Description}).ToList()
            Clinics = facade.GetReferenceList("Clinic").Select(Function(c) New WorkFlowItem With {.Id = c.Code, .Name = c.Description}).ToList()
        End Sub

        Public ReadOnly Property LocalAgencyStatictics As List(Of WorkFlowItem)
        Public ReadOnly Property Clinics As List(Of WorkFlowItem)
    End Class

    ''' <summary>A local agency or clinic of the work flow.</summary>
    Public Class WorkFlowItem
        Public Property Id As String
        Public Property Name As String
    End Class

    ''' <summary>
    ''' The fifty percent analysis of the open visit's participant: the choices made in each
    ''' section (alternate instances, costs, exceptions, override) are stored as they change.
    ''' </summary>
    Public Class FiftyPercentAnalysisViewModel
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Analysis As DataRecord
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            Dim visit As DataRecord = facade.Search("Visit", Criteria("Status", "Open")).LastOrDefault()
            Dim visitId As String = If(visit Is Nothing, Nothing, visit.Id)
            m_Analysis = If(facade.Search("FiftyPercentAnalysis", Criteria("VisitId", visitId)).FirstOrDefault(), New DataRecord With {.Fields = Criteria("VisitId", visitId)})
            Participant = New AnalysisParticipant With {.Demographics = New ContactDemographics With {.ParticipantName = If(visit Is Nothing, Nothing, visit("ParticipantName"))}}
        End Sub

        Public ReadOnly Property Participant As AnalysisParticipant

        ''' <summary>The stored analysis (fields AlternateInstancesChosen, Costs, Exceptions, Override).</summary>
        Public ReadOnly Property Analysis As DataRecord
            Get
                Return m_Analysis
            End Get
        End Property

#Region "Receptor methods"
        Public Sub AlternatePossibleInstancesChosen(value As Object)
            Store("AlternateInstancesChosen", CountChange("AlternateInstancesChosen", value))
        End Sub

        ''' <summary>A cost typed; it must be an amount of money.</summary>
        Public Sub CostsChanged(value As Object)
            ClearValidationErrors("Costs")
            Dim amount As Decimal
            If Not Decimal.TryParse(CStr(value), amount) OrElse amount < 0 Then
                AddValidationError("Costs", New ArgumentException(String.Format("'{0}' is not an amount.", value)))
                Return
            End If
            Store("Costs", amount.ToString())
        End Sub

        Public Sub FiftyPercentAnalysisExceptionsChanged(value As Object)
            Store("Exceptions", CountChange("Exceptions", value))
        End Sub

        Public Sub FiftyPercentAnalysisOverrideChanged(value As Object)
            Store("Override", CountChange("Override", value))
        End Sub
#End Region

#Region "Methods"
        ''' <summary>The number of boxes checked in a section after a box is checked or cleared.</summary>
        Private Function CountChange(field As String, isChecked As Object) As String
            Dim count As Integer
            Integer.TryParse(m_Analysis(field), count)
            count += If(isChecked IsNot Nothing AndAlso CBool(isChecked), 1, -1)
            Return Math.Max(0, count).ToString()
        End Function

        Private Sub Store(field As String, value As String)
            m_Analysis(field) = value
            m_Analysis.Id = m_Facade.Save("FiftyPercentAnalysis", m_Analysis).Id
        End Sub
#End Region

    End Class

    ''' <summary>The participant of an analysis.</summary>
    Public Class AnalysisParticipant
        Public Property Demographics As ContactDemographics
    End Class

End Namespace
