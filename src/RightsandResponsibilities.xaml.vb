' UserControl code-behind that declares no members beyond its base class.
Option Strict On
Public Class RightsAndResponsibilitiesControl
    Inherits System.Windows.Controls.UserControl

End Class
