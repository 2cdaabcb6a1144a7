Imports System.Globalization
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The latest news item (records NewsItem: ArticleDate yyyy-MM-dd, VolumeNumber, Title) with the
    ''' news links; an item whose date does not read is passed over.
    ''' </summary>
    Public Class NewsItemVM
        Inherits NewsLinksVM

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            Dim latest As Date = Date.MinValue
            For Each item As DataRecord In facade.Search("NewsItem", New Dictionary(Of String, String))
                Dim articleDate As Date
                If Date.TryParseExact(item("ArticleDate"), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, articleDate) AndAlso articleDate >= latest Then
                    latest = articleDate
                    Me.ArticleDate = articleDate.ToShortDateString()
                    VolumeNumber = item("VolumeNumber")
                    Title = item("Title")
                End If
            Next
        End Sub

        Public ReadOnly Property ArticleDate As String
        Public ReadOnly Property VolumeNumber As String
        Public ReadOnly Property Title As String

    End Class

End Namespace
