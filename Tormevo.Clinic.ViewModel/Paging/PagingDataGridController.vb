Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Drives a paging data grid: asks the data server for the records of an entity that match
    ''' the criteria, orders them by the grid's sort and shows one page of them in Items. Each page
    ''' is read from the server again, so it shows what the server holds now.
    ''' </summary>
    Public Class PagingDataGridController
        Inherits NotifyPropertyChangedBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Entity As String
        Private ReadOnly m_PageSize As Integer
        Private ReadOnly m_Sorts As New List(Of SortDescription)
        Private ReadOnly m_Items As New ObservableCollection(Of DataRecord)
        Private m_Criteria As New Dictionary(Of String, String)
        Private m_PageNumber As Integer = 1
        Private m_PageCount As Integer = 1
        Private m_AutoToolTipDictionary As New Dictionary(Of Integer, String)
#End Region

#Region "Events"
        Public Event PageNumberChanged(newPageNumber As Integer)
        Public Event PageCountChanged(newPageCount As Integer)
        ''' <summary>Raised with the preview text of every page after the pages were counted again.</summary>
        Public Event PagePreviewsChanged(previews As IDictionary(Of Integer, String))
#End Region

#Region "Constructors"
        Public Sub New(facade As DataFacadeProxy, entity As String, Optional pageSize As Integer = 20)
            m_Facade = facade
            m_Entity = entity
            m_PageSize = pageSize
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The records of the page shown now.</summary>
        Public ReadOnly Property Items As ObservableCollection(Of DataRecord)
            Get
                Return m_Items
            End Get
        End Property

        ''' <summary>
        ''' The page shown, from 1. Setting it reads that page (again, when it is the same number,
        ''' so a new sort shows); a number past the last page shows the last page.
        ''' </summary>
        Public Property PageNumber As Integer
            Get
                Return m_PageNumber
            End Get
            Set(value As Integer)
                LoadPage(value)
            End Set
        End Property

        ''' <summary>The number of pages, at least 1.</summary>
        Public ReadOnly Property PageCount As Integer
            Get
                Return m_PageCount
            End Get
        End Property

        ''' <summary>Per page number, the sort values of its first and last record.</summary>
        Public ReadOnly Property AutoToolTipDictionary As Dictionary(Of Integer, String)
            Get
                Return m_AutoToolTipDictionary
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Shows the first page of the records that match the criteria.</summary>
        Public Overridable Sub Search(criteria As Dictionary(Of String, String))
            m_Criteria = If(criteria, New Dictionary(Of String, String))
            LoadPage(1)
        End Sub

        Public Sub ClearSort()
            m_Sorts.Clear()
        End Sub

        ''' <summary>Orders the records by the field, after the sorts added before it.</summary>
        Public Sub AddSort(propertyName As String, direction As ListSortDirection)
            m_Sorts.Add(New SortDescription(propertyName, direction))
        End Sub

        ''' <summary>All the matching records, in the order the pages show them.</summary>
        Protected Overridable Function GetOrderedRecords() As List(Of DataRecord)
            Return SortRecords(ReadRecords())
        End Function

        Protected Function ReadRecords() As List(Of DataRecord)
            Return m_Facade.Search(m_Entity, m_Criteria)
        End Function

        ''' <summary>
        ''' Orders by the sorts in turn. Values that are all numbers or all dates compare as such;
        ''' other values compare as text, ignoring case. A record without the field comes first.
        ''' </summary>
        Protected Function SortRecords(records As List(Of DataRecord)) As List(Of DataRecord)
            If m_Sorts.Count = 0 Then Return records
            Dim ordered As IOrderedEnumerable(Of DataRecord) = Nothing
            For Each sort As SortDescription In m_Sorts
                Dim field As String = sort.PropertyName
                Dim key As Func(Of DataRecord, IComparable) = SortKey(records, field)
                If ordered Is Nothing Then
                    ordered = If(sort.Direction = ListSortDirection.Ascending, records.OrderBy(key), records.OrderByDescending(key))
                Else
                    ordered = If(sort.Direction = ListSortDirection.Ascending, ordered.ThenBy(key), ordered.ThenByDescending(key))
                End If
            Next
            Return ordered.ToList()
        End Function

        Private Shared Function SortKey(records As List(Of DataRecord), field As String) As Func(Of DataRecord, IComparable)
            Dim values = records.Select(Function(r) r(field)).Where(Function(v) Not String.IsNullOrEmpty(v)).ToList()
            Dim number As Decimal, day As Date
            If values.All(Function(v) Decimal.TryParse(v, number)) Then
                Return Function(r) If(Decimal.TryParse(r(field), number), CType(number, IComparable), Decimal.MinValue)
            End If
            If values.All(Function(v) Date.TryParse(v, day)) Then
                Return Function(r) If(Date.TryParse(r(field), day), CType(day, IComparable), Date.MinValue)
            End If
            Return Function(r) If(r(field), "").ToUpperInvariant()
        End Function

        ''' <summary>
        ''' Reads the records, counts the pages, fills Items with the asked page and tells the grid
        ''' of a new page number, page count and previews.
        ''' </summary>
        Private Sub LoadPage(pageNumber As Integer)
            Dim records As List(Of DataRecord) = GetOrderedRecords()
            Dim count As Integer = Math.Max(1, CInt(Math.Ceiling(records.Count / m_PageSize)))
            Dim page As Integer = Math.Min(Math.Max(1, pageNumber), count)

            m_Items.Clear()
            For Each record As DataRecord In records.Skip((page - 1) * m_PageSize).Take(m_PageSize)
                m_Items.Add(record)
            Next

            Dim field As String = If(m_Sorts.Count > 0, m_Sorts(0).PropertyName, Nothing)
            m_AutoToolTipDictionary = New Dictionary(Of Integer, String)
            For p As Integer = 1 To count
                Dim onPage = records.Skip((p - 1) * m_PageSize).Take(m_PageSize).ToList()
                If onPage.Count > 0 Then
                    m_AutoToolTipDictionary(p) = PreviewValue(onPage.First(), field) & " - " & PreviewValue(onPage.Last(), field)
                End If
            Next
            RaiseEvent PagePreviewsChanged(m_AutoToolTipDictionary)

            If count <> m_PageCount Then
                m_PageCount = count
                RaiseEvent PageCountChanged(count)
                RaisePropertyChanged("PageCount")
            End If
            If page <> m_PageNumber Then
                m_PageNumber = page
                RaiseEvent PageNumberChanged(page)
                RaisePropertyChanged("PageNumber")
            End If
        End Sub

        Private Shared Function PreviewValue(record As DataRecord, field As String) As String
            Return If(field Is Nothing, record.Id, record(field))
        End Function
#End Region

    End Class

End Namespace
