Imports System.Globalization
Imports System.IO
Imports System.Windows.Input
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' UploadFilePopupView: uploads a file of price quotes for the vendor. The file is the one
    ''' named by ScanUri or, when none is named, the one the user picks; the outcome is shown in
    ''' ImportFilePopupView through ImportFilePopupViewModel.
    ''' </summary>
    Public Class UploadFilePopupViewModel
        Inherits VendorViewModelBase

#Region "Fields"
        Private Const Entity As String = "VendorQuoteUpload"
        Private ReadOnly m_PickFile As Func(Of String)
#End Region

        Public Sub New()
            Me.New(Nothing, AddressOf PickFile)
        End Sub

        ''' <param name="pickFile">Asks the user for a file; returns Nothing when the user cancels.</param>
        Public Sub New(facade As DataFacadeProxy, pickFile As Func(Of String))
            MyBase.New(facade)
            m_PickFile = pickFile
            ShowUploadFileCommand = New RelayCommand(AddressOf Upload)
            CancelUploadFileCommand = New RelayCommand(Sub(p) NavigateBack())
        End Sub

#Region "Properties"
        ''' <summary>Path of the file to upload; Nothing lets the user pick it.</summary>
        Public Property ScanUri As String
        Public ReadOnly Property ShowUploadFileCommand As ICommand
        Public ReadOnly Property CancelUploadFileCommand As ICommand
        ''' <summary>The outcome of the last upload, shown by ImportFilePopupView.</summary>
        Public Property ImportFilePopupViewModel As ImportFilePopupViewModel
#End Region

#Region "Methods"
        ''' <summary>Saves the file's content with its name; a missing file is reported, not saved.</summary>
        Private Sub Upload(parameter As Object)
            Dim path As String = If(parameter, ScanUri)
            If String.IsNullOrEmpty(path) Then path = m_PickFile()
            If String.IsNullOrEmpty(path) Then Return
            If Not File.Exists(path) Then
                ImportFilePopupViewModel = New ImportFilePopupViewModel(String.Format("The file {0} was not found.", path), True,
                    New Dictionary(Of PopupCommandList, Action) From {{PopupCommandList.GoBack, Sub() NavigationManager.NavigateBack(Nothing)}})
            Else
                Dim record As New DataRecord()
                record("FileName") = IO.Path.GetFileName(path)
                record("Content") = Convert.ToBase64String(File.ReadAllBytes(path))
                record("UploadedOn") = Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                m_Facade.Save(Entity, record)
                ImportFilePopupViewModel = New ImportFilePopupViewModel(String.Format("The quotes of {0} are uploaded.", record("FileName")), False,
                    New Dictionary(Of PopupCommandList, Action) From {{PopupCommandList.Continue, AddressOf CloseBoth}})
            End If
            RaisePropertyChanged("ImportFilePopupViewModel")
            ShowView("ImportFilePopupView")
        End Sub

        ''' <summary>Closes the outcome and the upload popup.</summary>
        Private Shared Sub CloseBoth()
            NavigationManager.NavigateBack(Nothing)
            NavigationManager.NavigateBack(Nothing)
        End Sub

        ''' <summary>The open-file dialog of the program.</summary>
        Private Shared Function PickFile() As String
            Dim dialog As New Microsoft.Win32.OpenFileDialog()
            Return If(dialog.ShowDialog() = True, dialog.FileName, Nothing)
        End Function
#End Region

    End Class

    ''' <summary>The buttons of ImportFilePopupView (CommandParameter of its NavigateCommand).</summary>
    Public Enum PopupCommandList
        [Exit]
        GoBack
        Home
        [Continue]
        Print
    End Enum

    ''' <summary>
    ''' The outcome popup of a file import or upload: a text, an error image when it failed, and
    ''' a button for each thing the host lets the user do next.
    ''' </summary>
    Public Class ImportFilePopupViewModel

        Private ReadOnly m_Actions As Dictionary(Of PopupCommandList, Action)

        Public Sub New(text As String, isError As Boolean, actions As Dictionary(Of PopupCommandList, Action))
            PopupText = text
            ErrorImageVisible = isError
            m_Actions = actions
            NavigateCommand = New RelayCommand(Sub(p) m_Actions(CType(p, PopupCommandList))(), Function(p) p IsNot Nothing AndAlso m_Actions.ContainsKey(CType(p, PopupCommandList)))
        End Sub

        Public ReadOnly Property PopupText As String
        Public ReadOnly Property ErrorImageVisible As Boolean
        Public ReadOnly Property NavigateCommand As ICommand

        ''' <summary>The image beside the text of a failure; the view shows the image only then.</summary>
        Public ReadOnly Property PopupImageSource As String
            Get
                Return If(ErrorImageVisible, "pack://application:,,,/Tormevo.Clinic.View;component/images/Error.png", Nothing)
            End Get
        End Property

        Public ReadOnly Property TextVisible As Boolean
            Get
                Return Not String.IsNullOrEmpty(PopupText)
            End Get
        End Property

        Public ReadOnly Property ExitButtonVisible As Boolean
            Get
                Return m_Actions.ContainsKey(PopupCommandList.Exit)
            End Get
        End Property

        Public ReadOnly Property GoBackButtonVisible As Boolean
            Get
                Return m_Actions.ContainsKey(PopupCommandList.GoBack)
            End Get
        End Property

        Public ReadOnly Property HomeButtonVisible As Boolean
            Get
                Return m_Actions.ContainsKey(PopupCommandList.Home)
            End Get
        End Property

        Public ReadOnly Property ContinueButtonVisible As Boolean
            Get
                Return m_Actions.ContainsKey(PopupCommandList.Continue)
            End Get
        End Property

        Public ReadOnly Property PrintButtonVisible As Boolean
            Get
                Return m_Actions.ContainsKey(PopupCommandList.Print)
            End Get
        End Property
    End Class

End Namespace
