Imports System.Windows.Controls

Partial Public Class NutritionEducationOnlineProviderMaintenanceControl
	Inherits UserControl
End Class
