Namespace Tormevo.Framework

    ''' <summary>
    ''' Guards blocks of code, by key, against being entered again before they are left.
    ''' </summary>
    Public Class ReentrancyManager(Of T)

        Private ReadOnly m_Entered As New HashSet(Of T)

        ''' <summary>
        ''' Enters the block of the key and returns True; returns False when the block is already entered.
        ''' </summary>
        Public Function CheckReentrancy(key As T) As Boolean
            SyncLock m_Entered
                Return m_Entered.Add(key)
            End SyncLock
        End Function

        ''' <summary>Leaves the block of the key.</summary>
        Public Sub ExitBlock(key As T)
            SyncLock m_Entered
                m_Entered.Remove(key)
            End SyncLock
        End Sub

    End Class

End Namespace
