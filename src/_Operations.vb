''' <summary>
''' Plain data classes describing staff members and roles, each holding only auto-implemented
''' properties.
''' </summary>
Public Class Staff

	Public Property StaffID As Integer
	Public Property StaffName As String
	Public Property StaffRole As String

End Class

Public Class Role

	Public Property RoleTitle As String
	Public Property FTE As Double
	Public Property Status As String

End Class
