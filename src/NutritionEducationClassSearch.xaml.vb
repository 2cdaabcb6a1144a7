' Declares an empty class that adds no members or behavior of its own.
Imports System.Windows.Controls
Public Class NutritionClassSearchView

End Class
