' Backs a screen that lists attendees of a nutrition education class. The view builds an
' AttendeesNutritionEducationClassListVMList and makes it the DataContext, so bindings read
' Attendees, SelectedAttende and ControlTitle from it. The view's cancel command navigates back
' through the shared event aggregator. The list model fills itself with three fixed attendee rows
' when constructed, and each row holds display strings and an integer ID.
' FamilyAppointmentResultsVM has the same seven fields in the same plain form.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Logging

Public Class AnticipatedNutritionEducationClassList
    Inherits ViewBase

    Public Sub New()

        InitializeComponent()
        ' The list model is built after InitializeComponent and assigned as DataContext, so every
        ' binding in the loaded markup resolves against it.
        Dim x As New AttendeesNutritionEducationClassListVMList
        DataContext = x

    End Sub

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' Each read of this property returns a new RelayCommand that wraps OnCancel, because
            ' no instance is cached.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal obj As Object)
        ' Publishes the navigate-back event with no payload, and the command parameter is ignored.
        ' Subscribers to the event carry out the navigation, not this view.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)

    End Sub

End Class


Public Class AttendeesNutritionEducationClassListVMList
    Inherits ViewModelBase
    ''' <summary>
    ''' Backing store for Attendees. It is a plain List, so adding or removing items in place raises
    ''' no notification and bound views will not refresh.
    ''' </summary>
    Private m_AttendeesNutritionEducationClassListVMList As List(Of AttendeesNutritionEducationClassListVM)
    Private m_SelectedAttende As AttendeesNutritionEducationClassListVM

#Region "Constructor"
    Public Sub New()
        m_AttendeesNutritionEducationClassListVMList = New List(Of AttendeesNutritionEducationClassListVM)
        ' Three fixed rows with IDs 143, 210 and 250 share the same date, time and Group type.
        ' Dates and times stay as display strings and are never parsed.
        m_AttendeesNutritionEducationClassListVMList.Add(New AttendeesNutritionEducationClassListVM() With {.ParticipantID = 143, .ParticipantName = "Alex P Sample", .SpecialNeeds = "Wheel Chair", .Comments = "Comments", .AptDate = "12/10/2010", .AptTime = "10.00 AM", .Type = "Group"})
        m_AttendeesNutritionEducationClassListVMList.Add(New AttendeesNutritionEducationClassListVM() With {.ParticipantID = 210, .ParticipantName = "Morgan T Example", .SpecialNeeds = "No", .Comments = "Comments", .AptDate = "12/10/2010", .AptTime = "10.00 AM", .Type = "Group"})
        m_AttendeesNutritionEducationClassListVMList.Add(New AttendeesNutritionEducationClassListVM() With {.ParticipantID = 250, .ParticipantName = "Jamie K Tester", .SpecialNeeds = "Visually Impaired", .Comments = "Comments", .AptDate = "12/10/2010", .AptTime = "10.00 AM", .Type = "Group"})

        RaisePropertyChanged("Attendees")
    End Sub
#End Region

#Region "Propery"
    Public Property Attendees() As List(Of AttendeesNutritionEducationClassListVM)
        Get
            Return m_AttendeesNutritionEducationClassListVMList
        End Get
        Set(value As List(Of AttendeesNutritionEducationClassListVM))
            ' Replacing the whole list is how bindings are made to refresh, because the
            ' notification names Attendees. The string must match the property name exactly.
            m_AttendeesNutritionEducationClassListVMList = value
            RaisePropertyChanged("Attendees")
        End Set
    End Property

    Public Property SelectedAttende() As AttendeesNutritionEducationClassListVM
        Get
            Return m_SelectedAttende
        End Get
        Set(value As AttendeesNutritionEducationClassListVM)
            ' The notification name must stay spelled exactly as the property, SelectedAttende, or
            ' selection bindings will not see changes.
            m_SelectedAttende = value
            RaisePropertyChanged("SelectedAttende")
        End Set
    End Property

    Public ReadOnly Property ControlTitle() As String
        Get
            ' A constant title with no setter or notification, so it never changes while bound.
            Return "Day Template"
        End Get
    End Property
#End Region

End Class

''' <summary>
''' One attendee row. Its setters store values without raising change notification, so edits to a
''' row that is already bound do not reach the view until the list is replaced.
''' </summary>
Public Class AttendeesNutritionEducationClassListVM
    Inherits ViewModelBase

#Region "Variables"
    Private m_ParticipantID As Integer
    Private m_ParticipantName As String
    Private m_SpecialNeeds As String
    Private m_Comments As String
    Private m_AptDate As String
    Private m_AptTime As String
    Private m_Type As String

#End Region
#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Propery"
    Public Property ParticipantID() As Integer
        Get
            Return m_ParticipantID
        End Get
        Set(value As Integer)
            m_ParticipantID = value
        End Set
    End Property

    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(value As String)
            m_ParticipantName = value
        End Set
    End Property

    Public Property SpecialNeeds() As String
        Get
            Return m_SpecialNeeds
        End Get
        Set(value As String)
            m_SpecialNeeds = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
        End Set
    End Property

    Public Property AptDate() As String
        Get
            Return m_AptDate
        End Get
        Set(value As String)
            m_AptDate = value
        End Set
    End Property

    Public Property AptTime() As String
        Get
            Return m_AptTime
        End Get
        Set(value As String)
            m_AptTime = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property

#End Region
End Class

''' <summary>
''' Holds the same fields as an attendee row, and its setters also raise no change notification.
''' Values are kept exactly as assigned, including Nothing.
''' </summary>
Public Class FamilyAppointmentResultsVM
    Inherits ViewModelBase

#Region "Variables"
    Private m_ParticipantID As Integer
    Private m_ParticipantName As String
    Private m_SpecialNeeds As String
    Private m_Comments As String
    Private m_AptDate As String
    Private m_AptTime As String
    Private m_Type As String
#End Region

    Public Sub New()

    End Sub
#Region "Property"
    Public Property ParticipantID() As Integer
        Get
            Return m_ParticipantID
        End Get
        Set(value As Integer)
            m_ParticipantID = value
        End Set
    End Property

    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(value As String)
            m_ParticipantName = value
        End Set
    End Property

    Public Property SpecialNeeds() As String
        Get
            Return m_SpecialNeeds
        End Get
        Set(value As String)
            m_SpecialNeeds = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
        End Set
    End Property

    Public Property AptDate() As String
        Get
            Return m_AptDate
        End Get
        Set(value As String)
            m_AptDate = value
        End Set
    End Property

    Public Property AptTime() As String
        Get
            Return m_AptTime
        End Get
        Set(value As String)
            m_AptTime = value

        End Set
    End Property

    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property
#End Region


End Class
