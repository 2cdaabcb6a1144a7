Imports System.Windows.Controls

Partial Public Class HoursOfOperationControl
	Inherits UserControl
End Class
