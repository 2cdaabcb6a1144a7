Imports Tormevo.Clinic.ViewModel.Events
Imports System.Globalization
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' VendorMonitoringVisitView: the date, assessor and type of a monitoring visit to a vendor,
    ''' saved with Enter (SaveCommand).
    ''' </summary>
    Public Class VendorMonitoringVisitViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        ''' <summary>
        ''' Entity name used both to load the visit (FindFirst) and to save it, so both always work
        ''' on the same entity.
        ''' </summary>
        Private Const Entity As String = "VendorMonitoringVisit"
#End Region

        Public Sub New()
            ' Passing Nothing makes the base class fall back to the program's data facade.
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            ' Only the codes of the VendorBypassReasonCode reference list are kept, not their
            ' descriptions, and the list is read once here.
            Details = m_Facade.GetReferenceList("VendorBypassReasonCode").Select(Function(r) r.Code).ToList()
            ' When FindFirst returns Nothing, an empty DataRecord is edited instead; its Id stays
            ' Nothing until Save stores the record the facade returns. The two lists feed the
            ' assessor and visit-type combo boxes.
            SelectedVendorMonitoringVisit = New MonitoringVisit(If(FindFirst(Entity), New DataRecord()), ToListItems("VendorMonitor"), ToListItems("VendorMonitoringVisitType"))
            SaveCommand = New RelayCommand(AddressOf Save)
            PrintDocumentsCommand = New RelayCommand(AddressOf PrintDocuments)
        End Sub

#Region "Properties"
        ''' <summary>Codes of the bypass reasons a visit may give (filter of the bypass reason list).</summary>
        Public ReadOnly Property Details As List(Of String)
        Public ReadOnly Property SelectedVendorMonitoringVisit As MonitoringVisit
        Public ReadOnly Property SaveCommand As ICommand
        Public ReadOnly Property PrintDocumentsCommand As ICommand
#End Region

#Region "Methods"
        ''' <summary>Saves the visit; it needs a date no later than today and a visit type.</summary>
        Private Sub Save(parameter As Object)
            Dim visit As MonitoringVisit = SelectedVendorMonitoringVisit
            ' All three keys are cleared first, including PrintDocuments, so a print warning from
            ' before disappears once the user saves.
            ClearValidationErrors("visit_dt")
            ClearValidationErrors("vis_typ_cd")
            ClearValidationErrors("PrintDocuments")
            ' Both bounds are inclusive: a date exactly one year before today passes, one day
            ' earlier fails, and tomorrow fails. A VisitDate that is missing or not stored as
            ' yyyy-MM-dd reads as no value and fails too.
            If Not visit.visit_dt.HasValue OrElse visit.visit_dt.Value > visit.MaxAllowedDate OrElse visit.visit_dt.Value < visit.MinAllowedDate Then
                AddValidationError("visit_dt", New ArgumentException("Enter the visit date, within the last year and not after today."))
            End If
            If String.IsNullOrEmpty(visit.vis_typ_cd) Then AddValidationError("vis_typ_cd", New ArgumentException("Choose the visit type."))
            ' The check counts every validation error on the view model, not only the two just
            ' added.
            If ValidationErrors.Count > 0 Then Return
            ' The record the facade returns replaces Record, so the Id it carries is what
            ' PrintDocuments checks afterwards.
            visit.Record = m_Facade.Save(Entity, visit.Record)
            PageIsDirty = False
            ShowStatus("The monitoring visit is saved.")
        End Sub

        ''' <summary>Opens the print of the visit's documents in the vendor shell; a visit not yet saved has none.</summary>
        Private Sub PrintDocuments(parameter As Object)
            ClearValidationErrors("PrintDocuments")
            ' A visit whose record was never returned by the facade has no Id, so there is nothing
            ' to print yet.
            If SelectedVendorMonitoringVisit.Record.Id Is Nothing Then
                AddValidationError("PrintDocuments", New ArgumentException("Save the visit before printing its documents."))
                Return
            End If
            ' The print screen gets a new view model on the same facade; the visit itself is not
            ' passed to it.
            NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = "VendorPrintVerificationView", .DataContext = New VendorPrintVerificationViewModel(m_Facade), .IsDataContextNewObject = True, .Shell = Shells.Vendor})
        End Sub
#End Region

    End Class

    ''' <summary>A vendor monitoring visit record as VendorMonitoringVisitView edits it.</summary>
    Public Class MonitoringVisit
        Inherits NotifyPropertyChangedBase

        Public Sub New(record As DataRecord, assessors As List(Of VendorListItem), types As List(Of VendorListItem))
            Me.Record = record
            VisitAssessedByList = assessors
            vis_type = types
        End Sub

        Public Property Record As DataRecord
        Public ReadOnly Property VisitAssessedByList As List(Of VendorListItem)
        Public ReadOnly Property vis_type As List(Of VendorListItem)

        ''' <summary>A visit is entered at most a year after it took place.</summary>
        Public ReadOnly Property MinAllowedDate As Date
            Get
                ' Both bounds are recomputed from Date.Today on every read, so they move forward
                ' at midnight without reloading the view.
                Return Date.Today.AddYears(-1)
            End Get
        End Property

        Public ReadOnly Property MaxAllowedDate As Date
            Get
                Return Date.Today
            End Get
        End Property

        Public Property visit_dt As Date?
            Get
                Dim d As Date
                ' Only text in exact yyyy-MM-dd form parses; any other stored text reads as
                ' Nothing, which Save rejects.
                If Date.TryParseExact(Record("VisitDate"), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Return Nothing
            End Get
            Set(value As Date?)
                ' Clearing the date writes Nothing to the field. A set date is written back in the
                ' same invariant format the getter parses.
                Record("VisitDate") = If(value.HasValue, value.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), Nothing)
                RaisePropertyChanged("visit_dt")
            End Set
        End Property

        Public Property vis_typ_cd As String
            Get
                ' The code is returned exactly as stored; Save only rejects Nothing or empty text.
                Return Record("VisitType")
            End Get
            Set(value As String)
                Record("VisitType") = value
                RaisePropertyChanged("vis_typ_cd")
            End Set
        End Property
    End Class

End Namespace
