Imports System.Windows
Imports System.Windows.Controls

Partial Class VendorInventorySurveyComplete
End Class
