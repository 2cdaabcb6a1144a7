Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A food category of the reference list FoodCategory (code: the category's id,
    ''' description: its category code).
    ''' </summary>
    Public Class FoodCategory

        Public Property CategoryCode As String

        ''' <summary>
        ''' The category of the id; Nothing when the list lacks it.
        ''' </summary>
        Public Shared Function GetFoodCategory(id As Integer) As FoodCategory
            Dim code As String = ReferenceTableVM.Describe("FoodCategory", id.ToString())
            Return If(code Is Nothing, Nothing, New FoodCategory With {.CategoryCode = code})
        End Function

    End Class

End Namespace
