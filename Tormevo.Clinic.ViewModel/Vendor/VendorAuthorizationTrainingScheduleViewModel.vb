Imports System.Data
Imports System.Globalization
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' VendorAuthorizationTrainingSchedule: the authorization trainings of vendors (records
    ''' VendorTraining) from today on, the earliest first; past and undated ones are left out.
    ''' </summary>
    Public Class VendorAuthorizationTrainingScheduleViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        Friend Const Entity As String = "VendorTraining"
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Dim today As String = Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Dim coming = m_Facade.Search(Entity, New Dictionary(Of String, String)).
                Where(Function(r) String.CompareOrdinal(If(r("TrainingDate"), ""), today) >= 0).OrderBy(Function(r) r("TrainingDate"), StringComparer.Ordinal)
            Results = ToDataView(coming, "TrainingDate", "StartTime", "Location", "VendorName")
        End Sub

        ''' <summary>One row a training (the view's Results grid).</summary>
        Public ReadOnly Property Results As DataView

    End Class

End Namespace
