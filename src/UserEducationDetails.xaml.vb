' Code-behind for a WPF view whose constructor loads the designer layout and then fills two public
' lists of Role objects with fixed values. Categories gets eighteen role titles, each with a whole
' or half FTE value. RoleDetaills gets two of those titles with smaller fractional FTE values.
Imports System.Windows.Controls
Imports System.Windows

Public Class UserEducationDetailsView

    Private m_GetsInitialFocus As Boolean

    ''' <summary>
    ''' Set in the constructor to a new list of eighteen Role entries, in the order of the Add
    ''' calls; the public setter lets callers replace it afterwards.
    ''' </summary>
    Public Property Categories As List(Of Role)
    ''' <summary>
    ''' Holds two entries whose titles match the first two Categories entries, with FTE 0.33 and
    ''' 0.25 instead of 1.
    ''' </summary>
    Public Property RoleDetaills As List(Of Role)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Categories = New List(Of Role)
        ' One variable is reused for every entry, but each block assigns a New Role first, so
        ' every list item is a distinct object; dropping a New would make the next assignments
        ' change the entry already added.
        Dim objrole As Role = New Role()
        objrole.RoleTitle = "Nutrition Education"
        objrole.FTE = 1
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Breastfeeding Peer Counselor"
        objrole.FTE = 1
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = " Client Services"
        objrole.FTE = 0.5
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "CPA"
        objrole.FTE = 2
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "System Administrator"
        objrole.FTE = 3
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Vendor Senior Manager"
        objrole.FTE = 3
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Vendor Clerk"
        objrole.FTE = 1
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Vendor Manager"
        objrole.FTE = 2
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Vendor Investigator"
        objrole.FTE = 2
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Vendor"
        objrole.FTE = 3
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Finance Manager"
        objrole.FTE = 3
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Finance Rebate Monitor"
        objrole.FTE = 2
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Farmer's Market Admin"
        objrole.FTE = 4
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "WIC Coordinator"
        objrole.FTE = 2
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Scheduler"
        objrole.FTE = 1
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Date Editor"
        objrole.FTE = 8
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "Lab Technician"
        objrole.FTE = 5
        Categories.Add(objrole)

        objrole = New Role()
        objrole.RoleTitle = "WIC Clerk"
        objrole.FTE = 4
        Categories.Add(objrole)

        ' Built only after Categories is complete, as a separate list with its own Role objects.
        RoleDetaills = New List(Of Role)

        ' The object-initializer form sets the same two properties as the blocks above in one
        ' statement.
        Dim newRowItem As New Role With {.RoleTitle = "Nutrition Education", .FTE = 0.33}
        RoleDetaills.Add(newRowItem)

        newRowItem = New Role With {.RoleTitle = "Breastfeeding Peer Counselor", .FTE = 0.25}
        RoleDetaills.Add(newRowItem)

    End Sub

End Class
