''' <summary>
''' Class whose parameterless constructor has an empty body and sets up nothing.
''' </summary>
Public Class CorporateBankInformation

    Public Sub New()

    End Sub

End Class
