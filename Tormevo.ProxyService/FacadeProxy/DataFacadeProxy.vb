Namespace Tormevo.ProxyService.FacadeProxy

    ''' <summary>
    ''' The general data facade of the view models: sign-in, reference lists, and loading,
    ''' searching and saving records of any entity on the data server.
    ''' </summary>
    Public Class DataFacadeProxy
        Inherits DataServiceBase

#Region "Constructors"
        ''' <summary>
        ''' A facade for the server named by the TormevoServerAddress setting.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A facade for the server at the given address.
        ''' </summary>
        Public Sub New(serverAddress As Uri)
            MyBase.New(serverAddress)
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Signs the user in. Returns the user's record (fields UserName, FullName, Roles, ClinicId), or
        ''' Nothing when the server refuses the name and password.
        ''' </summary>
        Public Function SignIn(userName As String, password As String) As DataRecord
            Dim user As DataRecord = Invoke("SignIn", New ServiceRequest With {.Name = userName, .Password = password}).Records.FirstOrDefault()
            If user IsNot Nothing Then RememberUser(userName, password)
            Return user
        End Function

        ''' <summary>
        ''' Gives the user a new password; False when the current password is not the user's.
        ''' </summary>
        Public Function ChangePassword(userName As String, currentPassword As String, newPassword As String) As Boolean
            Dim record As New DataRecord()
            record("NewPassword") = newPassword
            Return Invoke("ChangePassword", New ServiceRequest With {.Name = userName, .Password = currentPassword, .Record = record}).Records.Any()
        End Function

        ''' <summary>
        ''' The entries of a reference list (State, County, Clinic, Agency, AppointmentType, Language...).
        ''' </summary>
        Public Function GetReferenceList(listName As String) As List(Of ReferenceItem)
            Return Invoke("GetReferenceList", New ServiceRequest With {.Name = listName}).Items
        End Function

        ''' <summary>
        ''' The records of the entity whose fields match every criterion that has a value:
        ''' equal ignoring case, or starting with it when the criterion ends with *.
        ''' </summary>
        Public Function Search(entity As String, criteria As Dictionary(Of String, String)) As List(Of DataRecord)
            Return Invoke("Search", New ServiceRequest With {.Name = entity, .Criteria = criteria}).Records
        End Function

        ''' <summary>
        ''' Saves the record (replacing the one with its id) and returns it as saved, with its id.
        ''' </summary>
        Public Function Save(entity As String, record As DataRecord) As DataRecord
            Return Invoke("Save", New ServiceRequest With {.Name = entity, .Record = record}).Records.First()
        End Function

        ''' <summary>
        ''' The record of the entity with the id, or Nothing.
        ''' </summary>
        Public Function GetRecord(entity As String, id As String) As DataRecord
            Return Invoke("GetRecord", New ServiceRequest With {.Name = entity, .Id = id}).Records.FirstOrDefault()
        End Function
#End Region

    End Class

End Namespace
