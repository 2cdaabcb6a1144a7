Imports System.Windows.Controls

Partial Public Class InviteTrainingPopup
    Inherits UserControl

End Class
