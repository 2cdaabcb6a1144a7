' Hosts a browser map page and pushes location data into it through the page's initialize script
' function. Loading the control points the browser at the server map page. When that page finishes
' loading, TriggerScript runs once, and each ReferralMapChangedEvent after the first reruns it.
' TriggerScript joins the locations into one '&'-separated string and retries a failed script
' call, using a retry counter that is reset only on page load, so retries started by map change
' events share whatever budget is left.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.Events.ParticipantServices
Imports SigPlusNET

<ComVisible(True)> _
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public Class ReferralContactMapPopup
    Inherits UserControl
    ''' <summary>
    ''' Set after the first script run, even one whose retries all failed, so later page loads skip
    ''' the script.
    ''' </summary>
    Private AddressHasBeenLoaded As Boolean = False
    Dim count As Integer = 0

    Public Property NeedReload As Boolean
        Get
            Return m_NeedReload
        End Get
        Set(value As Boolean)
            m_NeedReload = value
        End Set
    End Property

    Public Property IsLocationChanged As Boolean
        Get
            Return m_IsLocationChanged

        End Get
        Set(value As Boolean)
            m_IsLocationChanged = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        IsLocationChanged = False
        EventAggregatorService.EventService.GetEvent(Of ReferralMapChangedEvent).Subscribe(AddressOf ChangeMap)

    End Sub

    Dim flag As Boolean

    ''' <summary>
    ''' The first event only arms the flag; only later events redraw the map.
    ''' </summary>
    Private Sub ChangeMap(p As String)
        If flag Then
            TriggerScript()
        Else
            flag = True
        End If
    End Sub

    Private Sub ReferralContactMapPopup_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

    End Sub

    Private Sub ReferralContactMapPopup_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The location script runs each time the browser finishes loading a page: the map page of the server.
        AddHandler webBrowser.LoadCompleted, AddressOf WebBrowser_Loaded
        webBrowser.Source = Tormevo.ProxyService.WrapperHelper.GetServerPageURI("maps/ReferralContactMap.htm")

    End Sub

    Private Sub TriggerScript()
        Dim strScript As String = ""
        ' Before the browser has loaded, the call does nothing; the page-load handler covers that
        ' case.
        If Me.webBrowser.IsLoaded Then

            Me.webBrowser.Dispatcher.Invoke(
                Sub()
                    Dim regions As Array = WebBrowserUtility.GetBindableLocation(webBrowser).ToArray()
                    If regions IsNot Nothing Then
                        For Each region As Object In regions
                            ' Each location ends with '&', so two locations a and b give "a&b&".
                            strScript &= region.ToString() & "&"
                        Next
                        Try
                            webBrowser.InvokeScript("initialize", New Object() {strScript})
                        Catch ex As Exception
                            ' Starting from 0 on page load, this allows ten retries after the
                            ' first failure; each nested call runs on the same dispatcher thread
                            ' and rebuilds its own script string.
                            count += 1
                            If count < 11 Then
                                TriggerScript()
                            End If
                        End Try
                        AddressHasBeenLoaded = True
                        IsLocationChanged = False
                    End If
                End Sub)
        End If
    End Sub

    Private Sub WebBrowser_Loaded(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationEventArgs)
        If (Not AddressHasBeenLoaded) Then
            count = 0
            Call TriggerScript()
        End If
    End Sub
    Dim flag1 As Boolean = True
    Private m_NeedReload As Boolean = False
    Private m_IsLocationChanged As Boolean
End Class
