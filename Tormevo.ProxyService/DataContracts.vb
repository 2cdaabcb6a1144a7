Imports System.Runtime.Serialization

Namespace Tormevo.ProxyService

    ''' <summary>
    ''' A saved record of any entity: its id and its fields by name.
    ''' </summary>
    <DataContract>
    Public Class DataRecord

#Region "Properties"
        ''' <summary>The record's id; the server gives one to a record saved without it.</summary>
        <DataMember>
        Public Property Id As String

        ''' <summary>The record's values by field name.</summary>
        <DataMember>
        Public Property Fields As New Dictionary(Of String, String)

        ''' <summary>
        ''' A field's value, Nothing when the record has no such field.
        ''' </summary>
        Default Public Property Item(fieldName As String) As String
            Get
                Dim value As String = Nothing
                Fields.TryGetValue(fieldName, value)
                Return value
            End Get
            Set(value As String)
                Fields(fieldName) = value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' An entry of a reference list (states, counties, clinics and the like).
    ''' </summary>
    <DataContract>
    Public Class ReferenceItem

#Region "Properties"
        <DataMember>
        Public Property Code As String

        <DataMember>
        Public Property Description As String
#End Region

    End Class

    ''' <summary>
    ''' What a proxy sends to the server; the operation is the last segment of the address.
    ''' </summary>
    <DataContract>
    Public Class ServiceRequest

#Region "Properties"
        ''' <summary>The entity, list or user name the operation is about.</summary>
        <DataMember>
        Public Property Name As String

        <DataMember>
        Public Property Id As String

        <DataMember>
        Public Property Password As String

        <DataMember>
        Public Property Criteria As Dictionary(Of String, String)

        <DataMember>
        Public Property Record As DataRecord
#End Region

    End Class

    ''' <summary>
    ''' What the server answers; Fault holds the message of an operation that failed.
    ''' </summary>
    <DataContract>
    Public Class ServiceResponse

#Region "Properties"
        <DataMember>
        Public Property Records As New List(Of DataRecord)

        <DataMember>
        Public Property Items As New List(Of ReferenceItem)

        <DataMember>
        Public Property Text As String

        <DataMember>
        Public Property Versions As New Dictionary(Of Integer, String)

        <DataMember>
        Public Property Fault As String
#End Region

    End Class

End Namespace
