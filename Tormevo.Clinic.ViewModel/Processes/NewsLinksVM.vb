Imports System.Collections.ObjectModel
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The news links of the dashboard and of a news item (reference list NewsLink): the web
    ''' addresses that the views open in the browser.
    ''' </summary>
    Public Class NewsLinksVM
        Inherits ObservableCollection(Of String)

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        ''' <summary>Keeps only the entries that are web addresses (http or https).</summary>
        Public Sub New(facade As DataFacadeProxy)
            For Each link As ReferenceItem In facade.GetReferenceList("NewsLink")
                Dim address As Uri = Nothing
                If Uri.TryCreate(link.Code, UriKind.Absolute, address) AndAlso (address.Scheme = Uri.UriSchemeHttp OrElse address.Scheme = Uri.UriSchemeHttps) Then Add(address.ToString())
            Next
        End Sub

    End Class

End Namespace
