Imports System.Data
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' An entry of a pick list of the communication screens.
    ''' </summary>
    Public Class CommunicationListItem

#Region "Properties"
        Public Property Code As String
        Public Property ItemText As String
        Public Property IsExpired As Boolean
#End Region

    End Class

    ''' <summary>
    ''' What a results grid of the communication screens shows: the rows found, and the command of the
    ''' screen (search or save) with its caption.
    ''' </summary>
    Public Class SearchResults
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private m_Items As DataView
#End Region

        Public Sub New(command As ICommand, commandText As String)
            Me.Command = command
            Me.CommandText = commandText
        End Sub

#Region "Properties"
        Public ReadOnly Property Command As ICommand
        Public ReadOnly Property CommandText As String

        ''' <summary>The rows, one column a field.</summary>
        Public Property Items As DataView
            Get
                Return m_Items
            End Get
            Set(value As DataView)
                m_Items = value
                RaisePropertyChanged("Items")
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Base of the communication screens: the data facade they read and save through, their shared
    ''' labels, and saving a record then showing the saved records again.
    ''' </summary>
    Public MustInherit Class CommunicationScreenBase
        Inherits ViewModelBase

#Region "Fields"
        Protected ReadOnly m_Facade As DataFacadeProxy
#End Region

        ''' <summary>Uses the given facade, or the program's when it is Nothing.</summary>
        Protected Sub New(facade As DataFacadeProxy)
            m_Facade = If(facade, DataServicesFactory.GetDataFacade())
        End Sub

#Region "Properties"
        Public ReadOnly Property CommTypeText As String = "Communication Type"
        Public ReadOnly Property TemplateTypeText As String = "Template"
#End Region

#Region "Methods"
        ''' <summary>The entries of the named reference list as pick-list items.</summary>
        Protected Function ListOf(listName As String, Optional isExpired As Boolean = False) As List(Of CommunicationListItem)
            Return ToListItems(m_Facade.GetReferenceList(listName), isExpired)
        End Function

        ''' <summary>The first record of the entity matching the criteria, Nothing when none does.</summary>
        Protected Function FindFirst(entity As String, criteria As Dictionary(Of String, String)) As DataRecord
            Return m_Facade.Search(entity, criteria).FirstOrDefault()
        End Function

        ''' <summary>Shows every saved record of the entity in the results, one column a field.</summary>
        Protected Sub LoadResults(entity As String, results As SearchResults, ParamArray columns As String())
            results.Items = ToDataView(m_Facade.Search(entity, New Dictionary(Of String, String)), columns)
        End Sub

        ''' <summary>Saves the record, marks the page clean, shows the saved records and the message.</summary>
        Protected Sub SaveAndShow(entity As String, record As DataRecord, message As String, results As SearchResults, ParamArray columns As String())
            m_Facade.Save(entity, record)
            PageIsDirty = False
            LoadResults(entity, results, columns)
            ShowStatus(message)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Helpers of the screens: pick lists, grids of records and status messages.
    ''' </summary>
    Public Module ScreenHelpers

        ''' <summary>The entries of a reference list as pick-list items.</summary>
        Public Function ToListItems(items As IEnumerable(Of ReferenceItem), Optional isExpired As Boolean = False) As List(Of CommunicationListItem)
            Return items.Select(Function(i) New CommunicationListItem With {.Code = i.Code, .ItemText = i.Description, .IsExpired = isExpired}).ToList()
        End Function

        ''' <summary>A table of the records, one column a named field, for a grid.</summary>
        Public Function ToDataView(records As IEnumerable(Of DataRecord), ParamArray columns As String()) As DataView
            Dim table As New DataTable()
            For Each column As String In columns
                table.Columns.Add(column)
            Next
            For Each record As DataRecord In records
                table.Rows.Add(columns.Select(Function(c) CObj(record(c))).ToArray())
            Next
            Return table.DefaultView
        End Function

        ''' <summary>The code of the chosen pick-list item, Nothing when none is chosen.</summary>
        Public Function ChosenCode(item As Object) As String
            Dim chosen As CommunicationListItem = TryCast(item, CommunicationListItem)
            Return If(chosen Is Nothing, Nothing, chosen.Code)
        End Function

        ''' <summary>Shows a message in the Shell's status box.</summary>
        Public Sub ShowStatus(message As String, Optional type As StatusMessageTypeEnum = StatusMessageTypeEnum.Information)
            EventAggregatorservice.EventService.GetEvent(Of StatusMessageEvent)().Publish(New StatusMessageEventArgs With {.Message = message, .StatusMessageType = type})
        End Sub

    End Module

End Namespace
