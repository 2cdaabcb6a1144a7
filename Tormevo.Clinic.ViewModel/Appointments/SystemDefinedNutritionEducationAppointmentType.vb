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

#Region "Fields"
    ''' <summary>Set by Load, which the base runs before this class's initializers would.</summary>
    Private m_SubTypes As ObservableCollection(Of AppointmentSubTypeItem)
#End Region

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(facade As DataFacadeProxy)
        MyBase.New("SystemDefinedNutritionEducation", facade)
    End Sub

    ''' <summary>The nutrition education sub-types; AddSubType marks those the profile offers.</summary>
    Public ReadOnly Property NutritionEducationAppointmentTypeSubTypesList As ObservableCollection(Of AppointmentSubTypeItem)
        Get
            Return m_SubTypes
        End Get
    End Property

    Public Overrides Sub Load()
        Dim offered As String() = {}
        m_SubTypes = New ObservableCollection(Of AppointmentSubTypeItem)
        MyBase.Load()
        If ProfileId IsNot Nothing Then offered = If(m_Facade.GetRecord("AppointmentProfile", ProfileId)("SubTypes"), "").Split(";"c)
        For Each subType As ReferenceItem In m_Facade.GetReferenceList("NutritionEducationSubType")
            m_SubTypes.Add(New AppointmentSubTypeItem With {.AppointmentTypeSubTypeId = subType.Code, .AppointmentSubTypeValue = subType.Description, .AddSubType = offered.Contains(subType.Code)})
        Next
    End Sub

End Class
End Namespace
