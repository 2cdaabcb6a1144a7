' Code-behind for a user control whose constructor only loads its XAML layout, beside a class with
' no members.
Imports System.Windows.Controls

Public Class CommunicationPopupControl
    Inherits UserControl
    Public Sub New()
        InitializeComponent()
    End Sub
End Class

Public Class CommunicationPopup

End Class
