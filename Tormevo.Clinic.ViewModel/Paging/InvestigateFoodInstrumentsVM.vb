Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Investigate Food Instruments: the food instruments (records FoodInstrument) that the
    ''' server holds, shown a page at a time in the screen's paging grid.
    ''' </summary>
    Public Class InvestigateFoodInstrumentsVM
        Inherits ViewModelBase

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        ''' <summary>Shows the first page of all the food instruments.</summary>
        Public Sub New(facade As DataFacadeProxy)
            Controller = New PagingDataGridController(facade, "FoodInstrument")
            Controller.Search(Nothing)
        End Sub

        ''' <summary>The controller of the search results grid.</summary>
        Public ReadOnly Property Controller As PagingDataGridController

    End Class

End Namespace
