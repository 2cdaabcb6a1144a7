Imports System.Collections.ObjectModel
Imports System.IO
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Events

Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>
''' View model of the Shell menu: the views users open by name, from the menu definition, shown once
''' a user has signed in. Choosing one navigates to the view with a new view model of its kind.
''' </summary>
Public Class Menu
    Inherits ViewModelBase

#Region "Fields"
    Private m_IsSignedIn As Boolean
#End Region

    Public Sub New()
        Using reader As New StreamReader(GetType(Menu).Assembly.GetManifestResourceStream("MenuDefinition.txt"))
            Items = New ObservableCollection(Of MenuEntry)(LoadDefinition(reader))
        End Using
        NavigateCommand = New RelayCommand(AddressOf Navigate)
        EventAggregatorservice.EventService.GetEvent(Of UserSignedInEvent)().Subscribe(AddressOf OnUserSignedIn, ThreadOption.UIThread)
    End Sub

#Region "Properties"
    ''' <summary>The menu groups, each holding the views it opens.</summary>
    Public ReadOnly Property Items As ObservableCollection(Of MenuEntry)

    ''' <summary>Opens the view of the MenuEntry given as parameter.</summary>
    Public ReadOnly Property NavigateCommand As RelayCommand

    Public Property IsSignedIn As Boolean
        Get
            Return m_IsSignedIn
        End Get
        Set(value As Boolean)
            m_IsSignedIn = value
            RaisePropertyChanged("IsSignedIn")
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reads the menu definition: one view a line, as Group|Header|View|ViewModel|Shell (the last two
    ''' may be empty). Blank lines and lines starting with # are skipped.
    ''' </summary>
    Public Shared Function LoadDefinition(reader As TextReader) As List(Of MenuEntry)
        Dim groups As New List(Of MenuEntry)
        Dim line As String = reader.ReadLine()
        While line IsNot Nothing
            If line.Trim().Length > 0 AndAlso Not line.TrimStart().StartsWith("#") Then
                Dim parts As String() = (line & "||||").Split("|"c).Select(Function(p) p.Trim()).ToArray()
                Dim group As MenuEntry = groups.FirstOrDefault(Function(g) g.Header = parts(0))
                If group Is Nothing Then
                    group = New MenuEntry With {.Header = parts(0)}
                    groups.Add(group)
                End If
                Dim entry As New MenuEntry With {.Header = parts(1), .Destination = parts(2), .ViewModel = parts(3)}
                If parts(4).Length > 0 Then entry.Shell = DirectCast([Enum].Parse(GetType(Shells), parts(4)), Shells)
                group.Children.Add(entry)
            End If
            line = reader.ReadLine()
        End While
        Return groups
    End Function

    ''' <summary>The menu definition's entry that opens the named view; Nothing when no entry does.</summary>
    Public Shared Function FindEntry(destination As String) As MenuEntry
        Using reader As New StreamReader(GetType(Menu).Assembly.GetManifestResourceStream("MenuDefinition.txt"))
            Return LoadDefinition(reader).SelectMany(Function(g) g.Children).FirstOrDefault(Function(e) e.Destination = destination)
        End Using
    End Function

    ''' <summary>
    ''' Navigates to the entry's view, with a new instance of its view model when it names one. A group
    ''' opens no view.
    ''' </summary>
    Public Shared Sub Navigate(parameter As Object)
        Dim entry = DirectCast(parameter, MenuEntry)
        If String.IsNullOrEmpty(entry.Destination) Then Return
        Dim dataContext As Object = Nothing
        If Not String.IsNullOrEmpty(entry.ViewModel) Then dataContext = Activator.CreateInstance(GetType(Menu).Assembly.GetType(entry.ViewModel, True))
        NavigationManager.Navigate(New ShellNavigationPayload With {.Destination = entry.Destination, .DataContext = dataContext, .IsDataContextNewObject = True, .Shell = entry.Shell})
    End Sub

    Private Sub OnUserSignedIn(user As Tormevo.ProxyService.DataRecord)
        IsSignedIn = True
    End Sub
#End Region

End Class

''' <summary>
''' A menu group or a view that the menu opens.
''' </summary>
Public Class MenuEntry
    Public Property Header As String
    Public Property Destination As String
    ''' <summary>Full name of the view model type to create for the view.</summary>
    Public Property ViewModel As String
    Public Property Shell As Shells?
    Public ReadOnly Property Children As New List(Of MenuEntry)
End Class
End Namespace
