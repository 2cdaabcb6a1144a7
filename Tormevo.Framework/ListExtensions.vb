Imports System.Runtime.CompilerServices

Namespace Tormevo.Framework

    ''' <summary>
    ''' List helpers of the key bindings.
    ''' </summary>
    Public Module ListExtensions

        ''' <summary>
        ''' Adds the item when the list does not hold it yet; True when it was added.
        ''' </summary>
        <Extension()>
        Public Function AddUnique(Of T)(list As List(Of T), item As T) As Boolean
            If list.Contains(item) Then Return False
            list.Add(item)
            Return True
        End Function

    End Module

End Namespace
