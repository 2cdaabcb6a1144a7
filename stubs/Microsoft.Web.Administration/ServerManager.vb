' Stand-in for IIS administration (Microsoft.Web.Administration), whose host can't be had here.
' ServerManager reads the sites and applications that the local IIS configuration file holds
' (applicationHost.config); with no IIS there is no such file and it finds no sites.
Imports System.IO
Imports System.Collections.ObjectModel

Namespace Microsoft.Web.Administration

  ''' <summary>An application of a site, known by its virtual path ("/TormevoServices").</summary>
  Public Class Application
    Public ReadOnly Property Path As String

    Public Sub New(ByVal path As String)
      Me.Path = path
    End Sub
  End Class

  Public Class ApplicationCollection
    Inherits Collection(Of Application)

    ''' <summary>The application with this path (case ignored), or Nothing.</summary>
    Default Public Overloads ReadOnly Property Item(ByVal path As String) As Application
      Get
        Return Me.FirstOrDefault(Function(a) String.Equals(a.Path, path, StringComparison.OrdinalIgnoreCase))
      End Get
    End Property
  End Class

  Public Class Site
    Public ReadOnly Property Name As String
    Public ReadOnly Property Applications As New ApplicationCollection

    Public Sub New(ByVal name As String)
      Me.Name = name
    End Sub
  End Class

  Public Class SiteCollection
    Inherits Collection(Of Site)
  End Class

  ''' <summary>Reads the local IIS configuration when it is made.</summary>
  Public Class ServerManager
    Implements IDisposable

    Private ReadOnly m_Sites As New SiteCollection

    Public Sub New()
      Dim windir = Environment.GetEnvironmentVariable("windir")
      If String.IsNullOrEmpty(windir) Then Return
      Dim configPath = Path.Combine(windir, "system32", "inetsrv", "config", "applicationHost.config")
      If Not File.Exists(configPath) Then Return
      Dim sites = XDocument.Load(configPath).Root.Element("system.applicationHost")?.Element("sites")
      If sites Is Nothing Then Return
      For Each siteElement In sites.Elements("site")
        Dim site As New Site(CStr(siteElement.Attribute("name")))
        For Each appElement In siteElement.Elements("application")
          site.Applications.Add(New Application(CStr(appElement.Attribute("path"))))
        Next
        m_Sites.Add(site)
      Next
    End Sub

    Public ReadOnly Property Sites() As SiteCollection
      Get
        Return m_Sites
      End Get
    End Property

    ''' <summary>Holds nothing once read, so there is nothing to release.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

  End Class

End Namespace
