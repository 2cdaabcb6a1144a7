Imports Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Corrects one data item of a participant. The items are the reference list UpdateDataItem
    ''' (permission code, name); an item whose name, without spaces, names a reference list takes a
    ''' code of that list, any other takes a date. Each correction is saved as a
    ''' ParticipantDataCorrection and logged in Status.
    ''' </summary>
    Public Class UpdateDataItemsVM
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private m_SelectedDataItem As UpdateDataItemsItem
        Private m_Values As New List(Of ReferenceItem)
        Private m_Status As String = ""
#End Region

#Region "Constructors"
        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            DataItems = facade.GetReferenceList("UpdateDataItem").Select(Function(i) New UpdateDataItemsItem With {.AppPermissionCode2 = CInt(i.Code), .Description = i.Description}).ToList()
            SaveCommand = New RelayCommand(AddressOf Save)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The data items that may be corrected.</summary>
        Public ReadOnly Property DataItems As List(Of UpdateDataItemsItem)

        ''' <summary>The item to correct; choosing one reads the codes it takes and clears the new value.</summary>
        Public Property SelectedDataItem As UpdateDataItemsItem
            Get
                Return m_SelectedDataItem
            End Get
            Set(value As UpdateDataItemsItem)
                m_SelectedDataItem = value
                m_Values = If(value Is Nothing, New List(Of ReferenceItem), m_Facade.GetReferenceList(value.Description.Replace(" ", "")))
                NewValue = Nothing
                NewDate = Nothing
                RaisePropertyChanged("Values")
                RaisePropertyChanged("NewValue")
                RaisePropertyChanged("NewDate")
            End Set
        End Property

        ''' <summary>The codes the chosen item takes; empty for a date item.</summary>
        Public ReadOnly Property Values As List(Of ReferenceItem)
            Get
                Return m_Values
            End Get
        End Property

        Public Property ParticipantID As String
        Public Property NewDate As Date?
        Public Property NewValue As String

        ''' <summary>One line per correction saved.</summary>
        Public ReadOnly Property Status As String
            Get
                Return m_Status
            End Get
        End Property

        Public ReadOnly Property SaveCommand As RelayCommand
#End Region

#Region "Methods"
        ''' <summary>Saves the new value of the chosen item for the participant, once item, participant and value are given.</summary>
        Public Sub Save(parameter As Object)
            ClearValidationErrors("Correction")
            Dim value As String = If(m_Values.Count > 0, NewValue, If(NewDate.HasValue, NewDate.Value.ToString("yyyy-MM-dd"), Nothing))
            Dim problem As String = Nothing
            If SelectedDataItem Is Nothing Then
                problem = "Choose the data item to correct."
            ElseIf String.IsNullOrWhiteSpace(ParticipantID) Then
                problem = "Enter the participant ID."
            ElseIf String.IsNullOrEmpty(value) Then
                problem = String.Format("Enter the new {0}.", SelectedDataItem.Description)
            End If
            If problem IsNot Nothing Then
                AddValidationError("Correction", New ArgumentException(problem))
                Return
            End If
            Dim record As New DataRecord()
            record("ParticipantID") = ParticipantID.Trim()
            record("DataItem") = SelectedDataItem.AppPermissionCode2.ToString()
            record("Value") = value
            m_Facade.Save("ParticipantDataCorrection", record)
            m_Status &= String.Format("Participant {0}: {1} set to {2}.{3}", record("ParticipantID"), SelectedDataItem.Description, value, Environment.NewLine)
            RaisePropertyChanged("Status")
        End Sub
#End Region

    End Class

End Namespace
