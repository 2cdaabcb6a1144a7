Imports System.Windows.Controls

Partial Public Class ChartOfAccountsControl
	Inherits UserControl
End Class
