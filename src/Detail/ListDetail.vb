Imports Tormevo.Clinic.ViewModel

Namespace Detail

    ''' <summary>
    ''' A reference list declared as a view resource (ListType="{x:Static ...ListType.X}"): its
    ''' items are the server's list of that name, as ListItemID (code) and ListItem (description)
    ''' for the combo editors' ValueMemberPath and DisplayMemberPath.
    ''' </summary>
    Public Class ListDetail

        ''' <summary>The list to load: a value of Model.Common.ListType or Model.Vendor.ListType.</summary>
        Public Property ListType As [Enum]

        ''' <summary>The list's items, asked of the server once per list name.</summary>
        Public ReadOnly Property Items As List(Of ListDetailItem)
            Get
                If ListType Is Nothing Then Return New List(Of ListDetailItem)
                Return ReferenceTableVM.GetReferenceList(ListType.ToString()).Select(Function(r) New ListDetailItem With {.ListItemID = r.Code, .ListItem = r.Description}).ToList()
            End Get
        End Property

    End Class

    ''' <summary>One item of a ListDetail.</summary>
    Public Class ListDetailItem
        Public Property ListItemID As String
        Public Property ListItem As String
    End Class

End Namespace
