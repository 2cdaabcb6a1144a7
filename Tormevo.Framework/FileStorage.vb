Imports System.IO.IsolatedStorage

Namespace Tormevo.Framework

    ''' <summary>
    ''' Files the program caches in the user's isolated store.
    ''' </summary>
    Public NotInheritable Class FileStorage

        ''' <summary>
        ''' Deletes the files of the user store for this assembly whose names start with the prefix.
        ''' </summary>
        Public Shared Sub DeleteFilesInUserStoreForAssemblyFiles(fileNamePrefix As String)
            Using store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly()
                For Each fileName As String In store.GetFileNames(fileNamePrefix & "*")
                    store.DeleteFile(fileName)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The user store for this assembly: the store the views write signatures to and open documents from.
        ''' </summary>
        Public Shared Function GetIsolatedStorageFile() As IsolatedStorageFile
            Return IsolatedStorageFile.GetUserStoreForAssembly()
        End Function

    End Class

End Namespace
