Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Food basket analysis (FoodBasketAnalysis view): choosing the section loads the food basket
    ''' items to analyse from the data server.
    ''' </summary>
    Public Class FoodBasketAnalysisViewModel
        Inherits VendorViewModelBase

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
        End Sub

#Region "Properties"
        ''' <summary>The food basket items of the analysis; empty until the section is chosen.</summary>
        Public Property FoodBasketItems As New List(Of DataRecord)
#End Region

#Region "Methods"
        ''' <summary>
        ''' The user checked or unchecked the section (Receptor PopulateFoodBasketChosen): loads the
        ''' food basket items, or clears them. Without any item defined, the user is told so.
        ''' </summary>
        Public Sub PopulateFoodBasketChosen(chosen As Object)
            If chosen Is Nothing OrElse Not CBool(chosen) Then
                FoodBasketItems = New List(Of DataRecord)
            Else
                FoodBasketItems = m_Facade.Search("FoodBasketItem", New Dictionary(Of String, String))
                If FoodBasketItems.Count = 0 Then ShowStatus("No food basket items are defined to analyse.", StatusMessageTypeEnum.Warning)
            End If
            RaisePropertyChanged("FoodBasketItems")
        End Sub
#End Region

    End Class

End Namespace
