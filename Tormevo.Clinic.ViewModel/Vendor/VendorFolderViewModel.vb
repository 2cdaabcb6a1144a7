Imports System.Collections.ObjectModel
Imports System.Globalization
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Data context of the VendorFolder view: the events of the vendor's folder, newest first;
    ''' the view asks SortGrid to order them by date when the date column is clicked.
    ''' </summary>
    Public Class VendorFolder
        Inherits VendorViewModelBase

#Region "Fields"
        Private ReadOnly m_Events As List(Of VendorEvent)
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Dim vendor As DataRecord = FindFirst("Vendor")
            Dim events As List(Of DataRecord) = If(vendor Is Nothing, New List(Of DataRecord), m_Facade.Search("VendorEvent", New Dictionary(Of String, String) From {{"VendorId", vendor.Id}}))
            m_Events = events.Select(Function(r) New VendorEvent With {.EventDisplayDate = ReadDate(r("EventDate")), .Description = r("Description")}).ToList()
            SortGrid(False)
        End Sub

        ''' <summary>The events in the order last asked for.</summary>
        Public Property VendorEvents As ObservableCollection(Of VendorEvent)

        ''' <summary>Orders the events by date, oldest first when ascending.</summary>
        Public Sub SortGrid(ascending As Boolean)
            Dim sorted = If(ascending, m_Events.OrderBy(Function(e) e.EventDisplayDate), m_Events.OrderByDescending(Function(e) e.EventDisplayDate))
            VendorEvents = New ObservableCollection(Of VendorEvent)(sorted)
            RaisePropertyChanged("VendorEvents")
        End Sub

        Private Shared Function ReadDate(text As String) As Date
            Dim d As Date
            Date.TryParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d)
            Return d
        End Function

    End Class

    ''' <summary>An event of a vendor's folder.</summary>
    Public Class VendorEvent
        Public Property EventDisplayDate As Date
        Public Property Description As String
    End Class

End Namespace
