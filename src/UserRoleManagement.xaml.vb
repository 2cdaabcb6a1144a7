' Declares a class with no members; the file imports System.Windows.
Imports System.Windows

Public Class UserRoleManagementControl
End Class
