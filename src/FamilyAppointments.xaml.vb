' Code-behind for the family appointments view, deriving from ViewBase; the constructor only loads
' its markup.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class FamilyAppointmentsView
    Inherits ViewBase
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
