Imports Tormevo.Clinic.ViewModel
Imports System.ComponentModel
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.ViewModelBase
Partial Public Class VendorShell
    Inherits System.Windows.Controls.UserControl

    Private Shared EventsRegistered As Boolean = False
    ''' <summary>
    ''' Destinations are resolved as this assembly's name plus "." plus the destination text, so
    ''' destinations must be type names in this assembly.
    ''' </summary>
    Private ReadOnly m_AssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
    ''' <summary>
    ''' Compared with the next view to detect navigation back to the same instance.
    ''' </summary>
    Private m_LastView As System.Windows.Controls.UserControl


    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Current singleton instance of VendorShell
    ''' </summary>
    ''' <returns>VendorShell</returns>
    ''' <remarks>
    ''' This is a nasty hack that will probably make mainenance a living hell.
    ''' Didn't have time to create a proper messaging framework and this has
    ''' a quick apply easy remove fix to a problem with minimum impact to the
    ''' rest of the VB code.
    ''' </remarks>
    Public Shared Property CurrentPage As VendorShell

    ''' <summary>
    ''' Only a non-empty ShellNavigationPayload swaps the content; every other property change is
    ''' ignored.
    ''' </summary>
    Private Sub ViewModelContext_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles ViewModelDataContext.PropertyChanged
        Select Case e.PropertyName
            Case "ShellNavigationPayload"
                If ViewModelDataContext.ShellNavigationPayload Is Nothing = False Then
                    Try
                        Dim _ViewType As Type = Type.GetType(Me.m_AssemblyName & "." & ViewModelDataContext.ShellNavigationPayload.Destination)
                        Dim _NewView As System.Windows.Controls.UserControl = ViewFactory.GetView(_ViewType)

                        If Me.m_LastView IsNot Nothing Then
                        End If

                        ' Without a payload data context, the view is shown with no dirty-state
                        ' handling.
                        If ViewModelDataContext.ShellNavigationPayload.DataContext Is Nothing = False Then
                            _NewView.DataContext = ViewModelDataContext.ShellNavigationPayload.DataContext
                            ' Both handlers are removed first so a reused view never gets them
                            ' twice; removing one that was never added does nothing.
                            RemoveHandler _NewView.Loaded, AddressOf Me.ResetPageIsDirtyOnNewUserControlLoaded
                            RemoveHandler _NewView.Loaded, AddressOf Me.DisplayPageIsDirtyNotificationOnNewUserControlLoaded

                            Dim viewModel As Tormevo.Clinic.ViewModel.ViewModelBase = TryCast(_NewView.DataContext, Tormevo.Clinic.ViewModel.ViewModelBase)
                            If viewModel IsNot Nothing Then
                                viewModel.RaisePropertyChanged()
                                'This code changes the view model's PageIsDirty property BEFORE the view's data is populated therefore causing a false positive
                                'that causes the PageIsDirty icon to blink when no data at all has been entered in the view. The modifications below corrects the issue.
                                If _NewView IsNot Me.m_LastView Then    'If you try to transfer home the prev child twice, the child is reloaded. We don't want to dirty the page when this happens.
                                    ' New records are marked clean on Loaded, after bindings have
                                    ' filled the view and may have set the dirty flag.
                                    If ViewModelDataContext.ShellNavigationPayload.IsDataContextNewObject Then
                                        AddHandler _NewView.Loaded, AddressOf Me.ResetPageIsDirtyOnNewUserControlLoaded
                                    Else
                                        ' Existing records keep their dirty flag; the indicator is
                                        ' only shown again if it is already set.
                                        AddHandler _NewView.Loaded, AddressOf Me.DisplayPageIsDirtyNotificationOnNewUserControlLoaded
                                    End If
                                Else
                                    ' The same view instance is already in place and will not load
                                    ' again, so the state is applied at once.
                                    If ViewModelDataContext.ShellNavigationPayload.IsDataContextNewObject Then
                                        viewModel.PageIsDirty = False
                                        viewModel.TriggerPageIsDirtyDisplay(False)
                                        viewModel.RaisePageLoadedEvent()
                                    Else
                                        If viewModel.PageIsDirty Then
                                            viewModel.PageIsDirty = True
                                            viewModel.TriggerPageIsDirtyDisplay(True)
                                        End If
                                    End If
                                End If

                            End If


                        End If
                        ' Recorded before the content swap so the next navigation can compare
                        ' against this view.
                        Me.m_LastView = _NewView
                        Me.VendorServicesMainContent.Content = _NewView
                    Catch ex As Exception
                        Throw ex
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Loaded handler for new records: clears the dirty flag, hides the indicator, then signals the
    ''' page has loaded.
    ''' </summary>
    Private Sub ResetPageIsDirtyOnNewUserControlLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim uc As System.Windows.Controls.UserControl = CType(sender, System.Windows.Controls.UserControl)
        If uc IsNot Nothing Then
            Dim viewModel As ViewModelBase = TryCast(uc.DataContext, ViewModelBase)
            If viewModel IsNot Nothing Then
                viewModel.PageIsDirty = False
                viewModel.TriggerPageIsDirtyDisplay(False)
                viewModel.RaisePageLoadedEvent()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loaded handler for existing records: never clears the flag, only redisplays it when set.
    ''' </summary>
    Private Sub DisplayPageIsDirtyNotificationOnNewUserControlLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim uc As System.Windows.Controls.UserControl = CType(sender, System.Windows.Controls.UserControl)
        If uc IsNot Nothing Then
            Dim viewModel As ViewModelBase = TryCast(uc.DataContext, ViewModelBase)
            If viewModel IsNot Nothing Then
                If viewModel.PageIsDirty Then
                    viewModel.PageIsDirty = True
                    viewModel.TriggerPageIsDirtyDisplay(True)
                End If
            End If
        End If
    End Sub

    Private Sub Shell_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        If Not EventsRegistered Then
            EventsRegistered = True
        End If
        ' The most recently loaded shell replaces any earlier one.
        CurrentPage = Me
    End Sub


End Class
