' Flow document reader that displays whatever FlowDocument is set as its DataContext, restyling it
' with fixed padding, column width and a white background. It starts in scroll mode with the page
' views disabled. It also records the document's page height so that a later switch to Page or
' TwoPage view restores that height first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Public Class StandardFlowDocumentReader
    Inherits FlowDocumentReader

#Region "[ Data Members ]"
    Private m_FlowDocument As FlowDocument
    Private m_InitialPageHeight As Double
    Private m_CalculatedPageHeight As Double
#End Region

#Region "[ Constructor ]"
    ''' <summary>
    ''' Page and two-page views are turned off, so users stay in scroll mode unless code changes
    ''' these settings.
    ''' </summary>
    Public Sub New()
        MyBase.ViewingMode = Controls.FlowDocumentReaderViewingMode.Scroll
        MyBase.IsPageViewEnabled = False
        MyBase.IsTwoPageViewEnabled = False
    End Sub
#End Region

#Region "[ Event Handlers ]"
    Private Sub OnDataContextChanged(ByVal Sender As Object, ByVal EventArgs As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        Me.ConstructLayout()
    End Sub
#End Region

#Region "[ Methods ]"
    ''' <summary>
    ''' Construct The Document
    ''' </summary>
    Private Sub ConstructLayout()
        Dim oContainer As Decorator = TryCast(Me.GetTemplateChild("PART_ContentHost"), Decorator)

        ' A null DataContext yields Nothing and skips the setup; a value that is not a
        ' FlowDocument makes CType throw.
        Dim oFlowDocument As FlowDocument = CType(Me.DataContext, FlowDocument)

        If (oFlowDocument IsNot Nothing) Then
            m_FlowDocument = New FlowDocument

            m_FlowDocument = oFlowDocument
            MyBase.Document = m_FlowDocument
            ' Both heights take the same value here, so either view mode later restores the height
            ' the document had when loaded.
            m_InitialPageHeight = MyBase.Document.PageHeight
            m_CalculatedPageHeight = MyBase.Document.PageHeight

            MyBase.Document.PagePadding = New Thickness(5, 5, 2, 0)
            MyBase.Document.ColumnWidth = 330
            MyBase.Document.Background = Brushes.White
            MyBase.Document.BringIntoView()
        End If
    End Sub
#End Region

#Region "[ Frame Work Overrides ]"
    Protected Overrides Sub SwitchViewingModeCore(ByVal ViewingMode As System.Windows.Controls.FlowDocumentReaderViewingMode)
        Select Case ViewingMode
            Case FlowDocumentReaderViewingMode.TwoPage

                MyBase.Document.PageHeight = m_InitialPageHeight

                Exit Select
            Case FlowDocumentReaderViewingMode.Page

                MyBase.Document.PageHeight = m_CalculatedPageHeight

                Exit Select
        End Select

        MyBase.SwitchViewingModeCore(ViewingMode)
    End Sub
#End Region
End Class
