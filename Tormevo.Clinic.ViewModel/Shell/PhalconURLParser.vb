Imports System.Collections.Specialized

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Reads the page that the query string of the program's address asks for.
    ''' </summary>
    Public Class PhalconURLParser

        Private Const PageKey As String = "phalconrequestedpagemode"
        Private ReadOnly m_Query As NameValueCollection

        Public Sub New(query As NameValueCollection)
            m_Query = query
        End Sub

        ''' <summary>The view name the address asks for.</summary>
        Public Property RequestedPage As String

        ''' <summary>
        ''' True when the address names a page that the menu opens; otherwise tells the user, and the Shell shows the login.
        ''' </summary>
        Public Function ProcessURL() As Boolean
            Dim key As String = m_Query.AllKeys.FirstOrDefault(Function(k) String.Equals(k, PageKey, StringComparison.OrdinalIgnoreCase))
            RequestedPage = If(key Is Nothing, Nothing, m_Query(key))
            If String.IsNullOrWhiteSpace(RequestedPage) OrElse Menu.FindEntry(RequestedPage) Is Nothing Then
                MessageBox.Show("The address does not name a page to open.", "Tormevo", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End If
            Return True
        End Function

    End Class

End Namespace
