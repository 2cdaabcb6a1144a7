Imports System.Windows.Controls

Partial Public Class FoodCommunicationControl
    Inherits UserControl

End Class
