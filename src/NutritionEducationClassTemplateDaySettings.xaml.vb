Imports System.Windows.Controls

Partial Public Class NutritionEducationDaySettings
    Inherits UserControl

    ''' <summary>
    ''' Both day settings panels in the class template view are instances of this control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
