Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' The shells that host their own views.
    ''' </summary>
    Public Enum Shells
        ParticipantFolder
        Vendor
    End Enum

    ''' <summary>
    ''' A view to show, by its type name in the view assembly, and the data context to give it.
    ''' </summary>
    Public Class NavigationPayload
        Public Property Destination As String
        Public Property DataContext As Object
        Public Property IsDataContextNewObject As Boolean
    End Class

    ''' <summary>
    ''' A navigation of the main Shell; with Shell set, the view is shown inside that shell.
    ''' </summary>
    Public Class ShellNavigationPayload
        Inherits NavigationPayload

        Public Property Shell As Shells?

        ''' <summary>The name of the view shown.</summary>
        Public ReadOnly Property View As String
            Get
                Return Destination
            End Get
        End Property
    End Class

End Namespace
