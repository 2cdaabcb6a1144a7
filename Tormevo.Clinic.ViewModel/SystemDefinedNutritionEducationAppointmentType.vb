Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>
''' The system-defined nutrition education appointment type: its sub-types, checked when the stored
''' profile offers them.
''' </summary>
Public Class SystemDefinedNutritionEducationAppointmentType
    Inherits AppointmentProfileBase

    Public Sub New()
        Me.New(DataServicesFactory.GetDataFacade())
    End Sub

    Public Sub New(facade As DataFacadeProxy)
        MyBase.New(facade)
        Load()
    End Sub

    Protected Overrides ReadOnly Property Kind As String
        Get
            Return "SystemDefinedNutritionEducation"
        End Get
    End Property

    ''' <summary>The nutrition education sub-types; AddSubType marks those the profile offers.</summary>
    Public ReadOnly Property NutritionEducationAppointmentTypeSubTypesList As New ObservableCollection(Of AppointmentSubTypeItem)

    Public Overrides Sub Load()
        MyBase.Load()
        Dim offered As String() = {}
        If ProfileId IsNot Nothing Then offered = If(m_Facade.GetRecord("AppointmentProfile", ProfileId)("SubTypes"), "").Split(";"c)
        NutritionEducationAppointmentTypeSubTypesList.Clear()
        For Each subType As ReferenceItem In m_Facade.GetReferenceList("NutritionEducationSubType")
            NutritionEducationAppointmentTypeSubTypesList.Add(New AppointmentSubTypeItem With {.AppointmentTypeSubTypeId = subType.Code, .AppointmentSubTypeValue = subType.Description, .AddSubType = offered.Contains(subType.Code)})
        Next
    End Sub

End Class
End Namespace
