' Attached property that, when switched on for a RichTextBox, loads custom spell-check
' dictionaries whose locations come from configuration as newline-separated URIs. The change
' callback either clears the editor's custom dictionaries or calls AddDictionaryPaths, which
' parses the list into a shared Uri cache that every editor uses afterwards. For each cached Uri,
' DownloadFileIfNew copies the file into a folder under the user's application data, downloading
' again only when the server's Last-Modified time is newer than the local copy, and the local path
' is then added to the editor. Download or add errors are logged and that dictionary is skipped.
Imports System.ComponentModel
Imports System.Net

Imports System.Windows
Imports System.Windows.Controls
Imports System.IO

Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Logging

Public Class CustomSpellCheckDictionaryBehaviour

#Region "Variables"
    ''' <summary>
    ''' Shared by all editors; it is filled on the first enable that finds it null or empty and is
    ''' not rebuilt afterwards while it holds entries.
    ''' </summary>
    Private Shared _CustomDictionaryPaths As List(Of Uri)
#End Region

#Region "Dependency Properties"
    Public Shared ReadOnly AllowCustomSpellCheckDictionariesProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("AllowCustomSpellCheckDictionaries",
        GetType(Boolean), GetType(CustomSpellCheckDictionaryBehaviour),
        New UIPropertyMetadata(False, AddressOf OnAllowCustomSpellCheckDictionariesChanged))
#End Region

#Region "Property Changed Callback Handlers"
    Public Shared Sub OnAllowCustomSpellCheckDictionariesChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim editor As RichTextBox = DirectCast(sender, RichTextBox)
        If editor IsNot Nothing Then

            Dim allowCustomSpellCheckDictionaries As Boolean = CBool(e.NewValue)
            If allowCustomSpellCheckDictionaries Then
                ' When the configured list is empty or missing, nothing is loaded and dictionaries
                ' already on the editor stay as they are.
                If Not String.IsNullOrEmpty(Global.Tormevo.Clinic.ViewModel.ConfigurationSettings.GetCustomSpellCheckDictionaryPaths) Then
                    AddDictionaryPaths(editor)
                End If
            Else
                ' Turning the property off removes every custom dictionary from this editor's
                ' SpellCheck.
                editor.SpellCheck.CustomDictionaries.Clear()
            End If

        End If
    End Sub
#End Region

#Region "Get/Set Via Dependency Property"
    Public Shared Function GetAllowCustomSpellCheckDictionaries(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(AllowCustomSpellCheckDictionariesProperty))
    End Function

    Public Shared Sub SetAllowCustomSpellCheckDictionaries(element As DependencyObject, value As Boolean)
        element.SetValue(AllowCustomSpellCheckDictionariesProperty, value)
    End Sub

#End Region

#Region "Helper Functions"

    Private Shared Sub AddDictionaryPaths(rt As RichTextBox)
        If _CustomDictionaryPaths Is Nothing OrElse _CustomDictionaryPaths.Count = 0 Then

            ' The text is split on line feeds only; an entry that is not a valid absolute URI
            ' makes the Uri constructor throw and is dropped silently below.
            Dim dictionaryPaths = Global.Tormevo.Clinic.ViewModel.ConfigurationSettings.GetCustomSpellCheckDictionaryPaths.Split(New Char() {ControlChars.Lf})

            If dictionaryPaths IsNot Nothing AndAlso dictionaryPaths.Length > 0 Then
                _CustomDictionaryPaths = New List(Of Uri)
                For Each dp As String In dictionaryPaths
                    Try
                        Dim newWordsUri = New Uri(dp)
                        _CustomDictionaryPaths.Add(newWordsUri)
                    Catch ex As Exception
                    End Try
                Next

            End If

        End If

        If _CustomDictionaryPaths IsNot Nothing AndAlso _CustomDictionaryPaths.Count > 0 Then

            For Each fileUri In _CustomDictionaryPaths
                Dim savedFilePath As String = String.Empty
                ' If the download step failed, savedFilePath is still empty, so the Uri below
                ' throws and the failure is logged in this loop's Catch.
                DownloadFileIfNew(fileUri, savedFilePath)

                Try
                    rt.SpellCheck.CustomDictionaries.Add(New Uri(savedFilePath))
                Catch ex As Exception
                    Dim log As New ExceptionLog("Error while adding custom Spell Check Dictionaries", ex)
                    log.Save()
                End Try
            Next

        End If
    End Sub

    Private Shared Sub DownloadFileIfNew(u As Uri, ByRef savedFilePath As String)
        Try

            Dim req = WebRequest.Create(u)
            Dim resp = req.GetResponse()
            ' Convert.ToDateTime returns DateTime.MinValue for a missing header, and in that case
            ' an existing local file is never replaced.
            Dim lastMod = Convert.ToDateTime(resp.Headers("Last-Modified"))
            resp.Close()

            Dim dirPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TormeVo\CustomDictionaries")
            ' The local name is the last segment of the URI, so two URIs ending in the same file
            ' name share one local file.
            Dim savePath = System.IO.Path.Combine(dirPath, IO.Path.GetFileName(u.ToString))

            Dim webClient As New WebClient

            If System.IO.File.Exists(savePath) Then
                ' An existing file is downloaded again only when its last write time is earlier
                ' than the server's Last-Modified time; the folder is created only on the branch
                ' below, where no file exists yet.
                If System.IO.File.GetLastWriteTime(savePath) < lastMod Then
                    webClient.DownloadFile(u, savePath)
                End If
            Else

                If Not IO.Directory.Exists(dirPath) Then
                    IO.Directory.CreateDirectory(dirPath)
                End If

                webClient.DownloadFile(u, savePath)
            End If

            savedFilePath = savePath

        Catch ex As Exception
            Dim log As New ExceptionLog("Error while downloading custom Spell Check Dictionaries", ex)
            log.Save()
        End Try
    End Sub
#End Region

End Class
