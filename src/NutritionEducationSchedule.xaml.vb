Imports System.Windows.Controls

Partial Public Class NutritionEducationScheduleView
    Inherits UserControl
End Class
