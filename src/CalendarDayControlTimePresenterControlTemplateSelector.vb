' Picks the data template for each time slot of a calendar day: slots whose IsTopOfTheHour is True
' get BigTimeIncrementDataTemplate, and all other slots get SmallTimeIncrementDataTemplate.
Imports System.Windows

Public Class CalendarDayControlTimePresenterControlTemplateSelector
    Inherits System.Windows.Controls.DataTemplateSelector

    ''' <summary>
    ''' Both templates are set from outside; if one is left unset, matching slots get Nothing just
    ''' as unknown items do.
    ''' </summary>
    Property BigTimeIncrementDataTemplate As System.Windows.DataTemplate

    Property SmallTimeIncrementDataTemplate As System.Windows.DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As System.Windows.DataTemplate

        Dim Element As System.Windows.FrameworkElement = TryCast(container, System.Windows.FrameworkElement)

        If Element IsNot Nothing AndAlso item IsNot Nothing AndAlso TypeOf item Is TimeSlotData Then
            Dim slot As TimeSlotData = CType(item, TimeSlotData)
            If slot IsNot Nothing Then

                If slot.IsTopOfTheHour Then
                    Return BigTimeIncrementDataTemplate
                Else
                    Return SmallTimeIncrementDataTemplate
                End If
            End If
        End If

        ' Reached when the container is not a FrameworkElement or the item is not a TimeSlotData,
        ' so no template is selected.
        Return Nothing

    End Function
End Class
