Imports System.Configuration
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Settings of this computer, read from the program's appSettings; and, as the view model of the
    ''' Configuration Settings screen, the programme's settings stored on the server, each stored as
    ''' it is changed.
    ''' </summary>
    Public Class ConfigurationSettings
        Inherits ViewModelBase

#Region "Fields"
        Private ReadOnly m_Facade As DataFacadeProxy
        Private ReadOnly m_Settings As DataRecord
#End Region

        Public Sub New()
            Me.New(DataServicesFactory.GetDataFacade())
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            m_Facade = facade
            m_Settings = If(facade.Search("ConfigurationSetting", New Dictionary(Of String, String)).FirstOrDefault(), New DataRecord)
        End Sub

#Region "Properties"
        Public Property AllowAlternateFunding As Boolean
            Get
                Return m_Settings("AllowAlternateFunding") = "True"
            End Get
            Set(value As Boolean)
                Store("AllowAlternateFunding", value.ToString())
            End Set
        End Property

        Public Property ShowProvisionalBreastfeeding As Boolean
            Get
                Return m_Settings("ShowProvisionalBreastfeeding") = "True"
            End Get
            Set(value As Boolean)
                Store("ShowProvisionalBreastfeeding", value.ToString())
            End Set
        End Property

        Public Property UtilizeFarmersMarket As Boolean
            Get
                Return m_Settings("UtilizeFarmersMarket") = "True"
            End Get
            Set(value As Boolean)
                Store("UtilizeFarmersMarket", value.ToString())
            End Set
        End Property

        Public Property VoidFIAfterForcePay As Boolean
            Get
                Return m_Settings("VoidFIAfterForcePay") = "True"
            End Get
            Set(value As Boolean)
                Store("VoidFIAfterForcePay", value.ToString())
            End Set
        End Property

        ''' <summary>The length of electronic check numbers: a whole number from 1 to 20.</summary>
        Public Property EbtNumberLength As String
            Get
                Return m_Settings("EbtNumberLength")
            End Get
            Set(value As String)
                ClearValidationErrors("EbtNumberLength")
                Dim length As Integer
                If Not Integer.TryParse(value, length) OrElse length < 1 OrElse length > 20 Then
                    AddValidationError("EbtNumberLength", New ArgumentException("The check number length is a whole number from 1 to 20."))
                    Return
                End If
                Store("EbtNumberLength", length.ToString())
            End Set
        End Property
#End Region

#Region "Methods"
        Private Sub Store(field As String, value As String)
            m_Settings(field) = value
            m_Settings.Id = m_Facade.Save("ConfigurationSetting", m_Settings).Id
        End Sub

        ''' <summary>The signature pad attached here: "Topaz Systems" or "ePad-ink" (appSettings key SigPadType).</summary>
        Public Shared Function GetSigPadType() As String
            Return ConfigurationManager.AppSettings("SigPadType")
        End Function

        ''' <summary>Addresses of the spell-check dictionaries, one a line (appSettings key CustomSpellCheckDictionaryPaths).</summary>
        Public Shared Function GetCustomSpellCheckDictionaryPaths() As String
            Return ConfigurationManager.AppSettings("CustomSpellCheckDictionaryPaths")
        End Function
#End Region

    End Class

End Namespace
