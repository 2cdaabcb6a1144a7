Imports System.Windows.Controls
Imports System.Windows

Partial Class GeographicArea

End Class
