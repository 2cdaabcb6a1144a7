' Moves keyboard focus to the last-name text box whenever GetsInitialFocus is assigned True, and
' subscribes to the save-success event when the control is constructed.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel
Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>
''' Interaction logic for ApplicantControl.xaml
''' </summary>
Partial Public Class ApplicantControl
    ''' <summary>
    ''' Registered with ViewBase as the owner type; the GetsInitialFocus property below keeps its
    ''' value in a field instead.
    ''' </summary>
    Public Shared Property GetsInitialFocusProperty As DependencyProperty = _
     DependencyProperty.Register("GetsInitialFocus", GetType(Boolean), GetType(Global.Tormevo.Clinic.View.ViewBase))

    Public Sub New()
        InitializeComponent()
        ' ThreadOption.UIThread makes the aggregator call OnSaveSuccessfull on the UI thread,
        ' whatever thread publishes the event.
        EventAggregatorservice.EventService.GetEvent(Of Events.SaveSuccessfull).Subscribe(AddressOf OnSaveSuccessfull, ThreadOption.UIThread)
    End Sub


    Private m_GetsInitialFocus As Boolean

    Public Property GetsInitialFocus As Boolean
        Get
            Return Me.m_GetsInitialFocus
        End Get
        Set(value As Boolean)
            Me.m_GetsInitialFocus = value

            ' Assigning False only stores the value; focus stays where it is.
            If value Then
                Dim TextBox = Me.ApplicantControl_LastName
                Keyboard.Focus(TextBox)
            End If

        End Set
    End Property

#Region "Methods"


    Private Sub OnSaveSuccessfull(Value As String)

    End Sub

    Private Sub AppName_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

    End Sub

#End Region
End Class
