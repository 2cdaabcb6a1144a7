Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A paging controller that asks the data server once per search and pages through the
    ''' records it keeps. The grid's sort reorders the kept records while IsSorting is set.
    ''' </summary>
    Public Class CachedPagingDataGridController
        Inherits PagingDataGridController

#Region "Fields"
        Private m_Cache As List(Of DataRecord)
#End Region

        ''' <summary>Pages through the records of the entity that the facade finds, pageSize a page.</summary>
        Public Sub New(facade As DataFacadeProxy, entity As String, Optional pageSize As Integer = 20)
            MyBase.New(facade, entity, pageSize)
        End Sub

        ''' <summary>
        ''' Set by the grid around a sort: a page read while it is set puts the kept records in
        ''' the order of the sorts, which they keep after the sorts are cleared.
        ''' </summary>
        Public Property IsSorting As Boolean

        ''' <summary>Forgets the kept records and reads them again from the server.</summary>
        Public Overrides Sub Search(criteria As Dictionary(Of String, String))
            m_Cache = Nothing
            MyBase.Search(criteria)
        End Sub

        Protected Overrides Function GetOrderedRecords() As List(Of DataRecord)
            If m_Cache Is Nothing Then
                m_Cache = SortRecords(ReadRecords())
            ElseIf IsSorting Then
                m_Cache = SortRecords(m_Cache)
            End If
            Return m_Cache
        End Function

    End Class

End Namespace
