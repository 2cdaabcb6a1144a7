Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' VendorPriceSurveysView: the items of a vendor's price survey with the average and the
    ''' vendor's cost. A cost the user types is saved with the item; text that is no amount is
    ''' refused and counted in the item's error count.
    ''' </summary>
    Public Class VendorPriceSurveysViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        Private Const Entity As String = "PriceSurveyItem"
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Results = New ObservableCollection(Of PriceSurveyItem)(m_Facade.Search(Entity, New Dictionary(Of String, String)).Select(Function(r) New PriceSurveyItem(Me, r)))
            CheckAllCommand = New RelayCommand(Sub(p) CheckAll(True))
            UncheckAllCommand = New RelayCommand(Sub(p) CheckAll(False))
        End Sub

        Public ReadOnly Property Results As ObservableCollection(Of PriceSurveyItem)
        Public ReadOnly Property CheckAllCommand As ICommand
        Public ReadOnly Property UncheckAllCommand As ICommand

        ''' <summary>Ticks or clears every item of the survey; each item that changes is saved.</summary>
        Private Sub CheckAll(isChecked As Boolean)
            For Each item As PriceSurveyItem In Results.Where(Function(i) i.IsChecked <> isChecked)
                item.IsChecked = isChecked
            Next
        End Sub

        ''' <summary>Saves the item's record (its tick or its cost).</summary>
        Friend Sub SaveItem(item As PriceSurveyItem)
            item.Record = m_Facade.Save(Entity, item.Record)
        End Sub

        ''' <summary>Saves the item's new cost, or refuses text that is no amount of zero or more.</summary>
        Friend Sub ChangeCost(item As PriceSurveyItem, value As String)
            ClearValidationErrors("cost")
            Dim amount As Decimal
            If Not Decimal.TryParse(value, NumberStyles.Number, CultureInfo.CurrentCulture, amount) OrElse amount < 0 Then
                AddValidationError("cost", New ArgumentException(String.Format("'{0}' is not a price.", value)))
                item.Record("ErrorCount") = (item.error_count + 1).ToString(CultureInfo.InvariantCulture)
                Return
            End If
            item.Record("Cost") = amount.ToString(CultureInfo.InvariantCulture)
            SaveItem(item)
            ShowStatus(String.Format("The price of {0} is saved.", item.itm_nm))
        End Sub

    End Class

    ''' <summary>An item of a price survey (grid row of VendorPriceSurveysView).</summary>
    Public Class PriceSurveyItem
        Inherits NotifyPropertyChangedBase

        Private ReadOnly m_Owner As VendorPriceSurveysViewModel

        Public Sub New(owner As VendorPriceSurveysViewModel, record As DataRecord)
            m_Owner = owner
            Me.Record = record
        End Sub

        Public Property Record As DataRecord

        Public ReadOnly Property itm_nb As String
            Get
                Return Record("ItemNumber")
            End Get
        End Property

        Public ReadOnly Property itm_nm As String
            Get
                Return Record("ItemName")
            End Get
        End Property

        Public ReadOnly Property average_cost As String
            Get
                Return Record("AverageCost")
            End Get
        End Property

        Public Property cost As String
            Get
                Return Record("Cost")
            End Get
            Set(value As String)
                m_Owner.ChangeCost(Me, value)
                RaisePropertyChanged("cost")
                RaisePropertyChanged("error_count")
            End Set
        End Property

        ''' <summary>The item's tick (field Checked, Y or N), saved as it changes.</summary>
        Public Property IsChecked As Boolean
            Get
                Return Record("Checked") = "Y"
            End Get
            Set(value As Boolean)
                Record("Checked") = If(value, "Y", "N")
                m_Owner.SaveItem(Me)
                RaisePropertyChanged("IsChecked")
            End Set
        End Property

        Public ReadOnly Property error_count As Integer
            Get
                Dim count As Integer
                Integer.TryParse(Record("ErrorCount"), count)
                Return count
            End Get
        End Property
    End Class

    ''' <summary>
    ''' VendorPriceSurveyExeptionReasonPopup: the exception code given for the current kit of a
    ''' price survey; OK saves it, Cancel closes the popup.
    ''' </summary>
    Public Class VendorPriceSurveyExceptionReasonViewModel
        Inherits VendorViewModelBase

        Private ReadOnly m_Kit As DataRecord

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            m_Kit = If(FindFirst("PriceSurveyKit"), New DataRecord())
            ExceptionReasons = ToListItems("PriceSurveyExceptionReason")
            vendr_svy_resn_cd = m_Kit("ExceptionReason")
            SaveCommand = New RelayCommand(AddressOf Save)
            CancelCommand = New RelayCommand(Sub(p) NavigateBack())
        End Sub

#Region "Properties"
        Public ReadOnly Property catl_id As String
            Get
                Return m_Kit("CatalogId")
            End Get
        End Property

        Public ReadOnly Property ExceptionReasons As List(Of VendorListItem)
        ''' <summary>Code of the exception reason chosen.</summary>
        Public Property vendr_svy_resn_cd As String
        Public ReadOnly Property SaveCommand As ICommand
        Public ReadOnly Property CancelCommand As ICommand
#End Region

        ''' <summary>Saves the reason with the kit and closes; a code not in the list is refused.</summary>
        Private Sub Save(parameter As Object)
            ClearValidationErrors("vendr_svy_resn_cd")
            If Not ExceptionReasons.Any(Function(r) r.ListItemID = vendr_svy_resn_cd) Then
                AddValidationError("vendr_svy_resn_cd", New ArgumentException("Choose an exception code of the list."))
                Return
            End If
            m_Kit("ExceptionReason") = vendr_svy_resn_cd
            m_Facade.Save("PriceSurveyKit", m_Kit)
            NavigateBack()
        End Sub

    End Class

End Namespace
