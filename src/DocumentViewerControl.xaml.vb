Option Explicit On 
Option Strict On 
Option Infer On 

Imports System.Windows.Controls
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows
Imports System.IO
imports System.IO.IsolatedStorage
Imports Tormevo.Framework

''' <summary>
''' Interaction logic for DocumentViewerControl.xaml
''' </summary>
Partial Public Class DocumentViewerControl
	Inherits UserControl



	Public Event CancelButtonPressed()

        Private m_BlankUri As String = "about:blank"

        Public Shared StreamSourceProperty As DependencyProperty = DependencyProperty.Register("StreamSource", GetType(Byte()), GetType(DocumentViewerControl), New PropertyMetadata(AddressOf OnStreamSourceChanged))

        Private Shared Sub OnImageSourceChanged(sender As DependencyObject, arg As DependencyPropertyChangedEventArgs)

            ' Loads a non-empty value that differs from the previous one, ignoring case. Otherwise
            ' the property becomes about:blank, which matches no file, so the browser shows a
            ' blank page.
            If arg.NewValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(arg.NewValue.ToString) AndAlso (arg.OldValue Is Nothing OrElse String.Compare(arg.NewValue.ToString, arg.OldValue.ToString, True) <> 0) Then
                CType(sender, DocumentViewerControl).ImageSource = arg.NewValue.ToString
            Else
                CType(sender, DocumentViewerControl).ImageSource = "about:blank"
            End If

        End Sub

        Public Shared ImageSourceProperty As DependencyProperty = DependencyProperty.Register("ImageSource", GetType(String), GetType(DocumentViewerControl), New PropertyMetadata(AddressOf OnImageSourceChanged))

        Public Property ImageSource() As String

            Get
                Return CStr(GetValue(ImageSourceProperty))
            End Get

            Set(ByVal value As String)
                SetValue(ImageSourceProperty, value)
                ' Any failure while resolving or navigating to the file falls back to a blank
                ' page.
                Try
                    PDFWebBrowser(value)
                Catch ex As Exception
                    WebFileBrowser.Navigate(New Uri(m_BlankUri))
                End Try

            End Set

        End Property


        ''' <summary>
        ''' Looks in isolated storage first, then treats fileName as a full path. The isolated
        ''' storage folder is read from its non-public m_RootDir field to build a path the browser
        ''' can open.
        ''' </summary>
        Private Sub PDFWebBrowser(ByVal fileName As String)

            'first check if the isolated storage file exists
            Dim isolatedStore As IsolatedStorageFile = FileStorage.GetIsolatedStorageFile

            'initialize file path to empty string
            Dim filePath As String = String.Empty

            'does the isolated storage file exists?  First check if the fileName was passed with just the file name
            If isolatedStore.FileExists(fileName) Then
                'get the isolated storage folder
                Dim rootDir As String = isolatedStore.[GetType]().GetField("m_RootDir", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).GetValue(isolatedStore).ToString
                'set the file path to the isolated storage folder and file name
                filePath = Path.Combine(rootDir, fileName)
            Else
                'second check if the fileName was passed with a fully qualified path
                If File.Exists(fileName) Then
                    'set the file path to the passed in fileName
                    filePath = fileName
                Else
                    'if the fileName passed in could not be found in local storage or with the fully qualified path could not be found, then exit
                    WebFileBrowser.Navigate(New Uri(m_BlankUri))
                    ' When neither lookup finds the file, the page is blank and nothing is
                    ' navigated.
                    Exit Sub
                End If

            End If

            'now check if the file is a .pdf to add the toolbar property at the end
            If Path.GetExtension(filePath).ToLower = ".pdf" Then
                ' PDF open parameters: hide the toolbar and navigation panes, open at 65% zoom on
                ' page 1. The extension check ignores case, so ".PDF" matches too.
                filePath = filePath & "#toolbar=0&navpanes=0&zoom=65&page=1"
            End If

            'now navigate to the file name
            WebFileBrowser.Navigate(New Uri(filePath))

        End Sub


		''' <summary>
		''' Bound values reach the viewer only through the StreamSource setter, which navigates.
		''' </summary>
		Private Shared Sub OnStreamSourceChanged(sender As DependencyObject, arg As DependencyPropertyChangedEventArgs)

			If arg.NewValue IsNot Nothing Then
				CType(sender, DocumentViewerControl).StreamSource = CType(arg.NewValue, Byte())
			Else
                CType(sender, DocumentViewerControl).StreamSource = Nothing
			End If
        End Sub


		Public Property StreamSource() As Byte()

			Get
				Return CType(GetValue(StreamSourceProperty), Byte())
			End Get
            Set(ByVal value As Byte())

				SetValue(StreamSourceProperty, value)
				' Clearing the property blanks the browser.
				If value Is Nothing Then
					WebFileBrowser.Navigate(New Uri(m_BlankUri))
					Return
				End If
				Dim stream As Stream = New MemoryStream(CType(GetValue(StreamSourceProperty), Byte()))
                NavigateToStream(stream)
            End Set

        End Property

        ''' <summary>
        ''' The browser renders the stream's bytes directly, with no file path involved.
        ''' </summary>
        Sub NavigateToStream(ByVal stream As Stream)

            WebFileBrowser.NavigateToStream(stream)
        End Sub

End Class
