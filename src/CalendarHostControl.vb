Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Base of the calendar controls that show several groups (clinics): NodeList holds the groups,
''' each with ShowNode telling whether its days are shown.
''' </summary>
Public Class CalendarHostControl
    Inherits Control

    Public Shared ReadOnly NodeListProperty As DependencyProperty = DependencyProperty.Register("NodeList",
        GetType(List(Of Node)), GetType(CalendarHostControl), New PropertyMetadata(New List(Of Node)))

    Public Property NodeList As List(Of Node)
        Get
            Return GetValue(NodeListProperty)
        End Get
        Set(value As List(Of Node))
            SetValue(NodeListProperty, value)
        End Set
    End Property

End Class
