Imports System.Windows.Controls

''' <summary>
''' Frame around a data grid of a form: shows the grid (or any content) it is given, stretched
''' to the width of the form.
''' </summary>
Public Class DataGridWrapper
    Inherits ContentControl

    Public Sub New()
        HorizontalContentAlignment = Windows.HorizontalAlignment.Stretch
    End Sub

End Class
