Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A tool window that the Shell opens for a view model: the view by name, its data context and size.
    ''' Changing the view or data context of an open one tells the Shell to update its window.
    ''' </summary>
    Public Class FloatingWindowWrapper

#Region "Fields"
        Private m_ViewName As String
        Private m_DataContext As Object
#End Region

        Public Event FloatingWindowViewAndDataContextChangedEvent(wrapper As FloatingWindowWrapper)

#Region "Properties"
        ''' <summary>Identifies the window; one window per key.</summary>
        Public Property Key As String

        ''' <summary>-1 keeps the window's default size.</summary>
        Public Property Width As Double = -1
        Public Property Height As Double = -1

        Public Property ViewName As String
            Get
                Return m_ViewName
            End Get
            Set(value As String)
                m_ViewName = value
                RaiseEvent FloatingWindowViewAndDataContextChangedEvent(Me)
            End Set
        End Property

        Public Property DataContext As Object
            Get
                Return m_DataContext
            End Get
            Set(value As Object)
                m_DataContext = value
                RaiseEvent FloatingWindowViewAndDataContextChangedEvent(Me)
            End Set
        End Property
#End Region

    End Class

End Namespace
