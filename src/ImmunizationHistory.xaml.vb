''' <summary>
''' Interaction logic for ImmunizationHistory.xaml
''' </summary>
Public Class ImmunizationHistory
End Class
