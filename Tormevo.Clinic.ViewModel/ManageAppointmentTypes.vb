Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>
''' The appointment types with their sub-types, and the adding of a new type.
''' </summary>
Public Class ManageAppointmentTypes
    Inherits ViewModelBase

#Region "Fields"
    Private ReadOnly m_Facade As DataFacadeProxy
    Private m_NewAppointmentTypeValue As String
#End Region

    Public Sub New()
        Me.New(DataServicesFactory.GetDataFacade())
    End Sub

    Public Sub New(facade As DataFacadeProxy)
        m_Facade = facade
        AddAppointmentTypeCommand = New RelayCommand(AddressOf AddAppointmentType)
        Load()
    End Sub

#Region "Properties"
    ''' <summary>The listed appointment types: the programme's own and those added here.</summary>
    Public ReadOnly Property AppointmentTypes As New ObservableCollection(Of AppointmentTypeItem)

    ''' <summary>The name of the type to add.</summary>
    Public Property NewAppointmentTypeValue As String
        Get
            Return m_NewAppointmentTypeValue
        End Get
        Set(value As String)
            m_NewAppointmentTypeValue = value
            ClearValidationErrors("NewAppointmentTypeValue")
            RaisePropertyChanged("NewAppointmentTypeValue")
        End Set
    End Property

    ''' <summary>Saves NewAppointmentTypeValue as a new appointment type.</summary>
    Public ReadOnly Property AddAppointmentTypeCommand As RelayCommand
#End Region

#Region "Methods"
    ''' <summary>Reads the types and each one's sub-types.</summary>
    Public Sub Load()
        AppointmentTypes.Clear()
        Dim types As IEnumerable(Of DataRecord) = m_Facade.GetReferenceList("AppointmentType").Select(Function(t) New DataRecord With {.Id = t.Code, .Fields = New Dictionary(Of String, String) From {{"Description", t.Description}}})
        For Each type As DataRecord In types.Concat(m_Facade.Search("AppointmentType", New Dictionary(Of String, String)))
            Dim item As New AppointmentTypeItem With {.AppointmentTypeId = type.Id, .AppointmentTypeValue = type("Description"), .ArchivedOn = type("ArchivedOn")}
            For Each subType As DataRecord In m_Facade.Search("AppointmentSubType", Criteria("TypeId", type.Id))
                item.AppointmentTypeSubTypesList.Add(New AppointmentSubTypeItem With {.AppointmentTypeSubTypeId = subType.Id, .AppointmentSubTypeValue = subType("Description"), .ArchivedOn = subType("ArchivedOn")})
            Next
            AppointmentTypes.Add(item)
        Next
    End Sub

    ''' <summary>Adds the named type unless the name is empty or already taken.</summary>
    Private Sub AddAppointmentType(parameter As Object)
        Dim name As String = If(NewAppointmentTypeValue, "").Trim()
        ClearValidationErrors("NewAppointmentTypeValue")
        If name = "" Then
            AddValidationError("NewAppointmentTypeValue", New ArgumentException("Enter the name of the appointment type."))
            Return
        End If
        If AppointmentTypes.Any(Function(t) String.Equals(t.AppointmentTypeValue, name, StringComparison.OrdinalIgnoreCase)) Then
            AddValidationError("NewAppointmentTypeValue", New ArgumentException("There is already an appointment type " & name & "."))
            Return
        End If
        Dim record As New DataRecord
        record("Description") = name
        m_Facade.Save("AppointmentType", record)
        NewAppointmentTypeValue = Nothing
        Load()
        ShowStatus("Appointment type " & name & " added.")
    End Sub
#End Region

End Class

''' <summary>An appointment type or sub-type in the list, with when it was archived.</summary>
Public MustInherit Class ArchivableAppointmentItem
    ''' <summary>When the item was archived; Nothing while it is in use.</summary>
    Public Property ArchivedOn As String

    Public ReadOnly Property ArchivedText As String
        Get
            Return If(ArchivedOn, "")
        End Get
    End Property

    ''' <summary>The colour of the archived text, a brush name.</summary>
    Public ReadOnly Property ArchivedDateColor As String
        Get
            Return If(String.IsNullOrEmpty(ArchivedOn), "Black", "Gray")
        End Get
    End Property
End Class

''' <summary>An appointment type in the list.</summary>
Public Class AppointmentTypeItem
    Inherits ArchivableAppointmentItem
    Public Property AppointmentTypeId As String
    Public Property AppointmentTypeValue As String
    Public ReadOnly Property AppointmentTypeSubTypesList As New ObservableCollection(Of AppointmentSubTypeItem)

    Public ReadOnly Property AppointmentSubTypeStringSeperatedBySeparator As String
        Get
            Return String.Join(", ", AppointmentTypeSubTypesList.Select(Function(s) s.AppointmentSubTypeValue))
        End Get
    End Property
End Class

''' <summary>A sub-type of an appointment type.</summary>
Public Class AppointmentSubTypeItem
    Inherits ArchivableAppointmentItem
    Public Property AppointmentTypeSubTypeId As String
    Public Property AppointmentSubTypeValue As String
    Public Property AddSubType As Boolean
End Class
End Namespace
