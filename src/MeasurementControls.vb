''' <summary>
''' The entry controls of heights and weights. Required-field navigation in the Shell stops on them
''' when a field inside them is required or in error.
''' </summary>
Public Class HeightControl
    Inherits UserControl
End Class

Public Class SmallValueHeightControl
    Inherits HeightControl
End Class

''' <summary>The weight entry (WeightControl.xaml): the scale's host beside a box bound to the view model's Weight.</summary>
Partial Public Class WeightControl
    Inherits UserControl
End Class
