' Defines a clinic lookup view that exposes lists for contacts, staff, roles, categories and
' clinic search results, and a plain ClinicInfo record for one clinic's identifiers, phone
' numbers, address and contact person.
Imports System.Collections.Generic

Partial Public Class ClinicLookup
    Inherits ViewBase

    ''' <summary>
    ''' The constructor creates none of these lists, so each stays Nothing until a caller assigns
    ''' it.
    ''' </summary>
    Public Property Contacts As List(Of IdentityDocument2)
    Public Property StaffDetails As List(Of Staff)
    Public Property RolesDetails As List(Of Role)
    Public Property Categories As List(Of Role)


    Public Property SearchResults As List(Of ClinicInfo)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
Public Class ClinicInfo
    Public Property ID As Integer
    Public Property AlternateId As String
    Public Property ClinicName As String
    Public Property TelephoneNumber As String
    Public Property PhysicalAddress As String
    Public Property ContactPersonName As String
    Public Property PrimaryTelephone As String

End Class
