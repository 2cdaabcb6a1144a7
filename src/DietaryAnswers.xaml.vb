Imports System.Windows.Controls

''' <summary>
''' Dietary answers layout: a framed, empty two-row grid, no code behind.
''' </summary>
Public Class DietaryAnswers

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
