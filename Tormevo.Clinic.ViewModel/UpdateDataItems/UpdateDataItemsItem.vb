Namespace Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses

    ''' <summary>
    ''' A data item the Update Data Items view offers; its permission code picks the input the view shows.
    ''' </summary>
    Public Class UpdateDataItemsItem

        Public Property AppPermissionCode2 As Integer
        Public Property Description As String

        Public Overrides Function ToString() As String
            Return Description
        End Function

    End Class

End Namespace
