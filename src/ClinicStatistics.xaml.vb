' Builds a statistics view whose constructor fills Categories with a fixed set of job categories,
' each with a caseload-to-staff ratio, using the plain StaffCategory record. The list is created
' only after InitializeComponent returns, so Categories is still Nothing while that call runs.
Imports System.Collections.Generic

Partial Public Class ClinicStatisticsView
    Inherits ViewBase
    Public Property Categories As List(Of StaffCategory)


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Entries keep the order in which they are added.
        Me.Categories = New List(Of StaffCategory)()
        Dim c1 = New StaffCategory()
        c1.JobCategory = "System Administrator"
        c1.CaseloadToStaffRatio = 200.0
        Me.Categories.Add(c1)

        ' c1 is pointed at a new StaffCategory before each Add, so every list element is a
        ' separate object rather than one instance added again.
        c1 = New StaffCategory()
        c1.JobCategory = "CPA"
        c1.CaseloadToStaffRatio = 300.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Clinic Services"
        c1.CaseloadToStaffRatio = 500.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Support Staff"
        c1.CaseloadToStaffRatio = 200.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Nutritionist"
        c1.CaseloadToStaffRatio = 300.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Scheduler"
        c1.CaseloadToStaffRatio = 300.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Local WIC Provider Administrator"
        c1.CaseloadToStaffRatio = 100.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Nurse"
        c1.CaseloadToStaffRatio = 200.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "WIC Coordinator"
        c1.CaseloadToStaffRatio = 200.0
        Me.Categories.Add(c1)

        ' This adds a second Scheduler entry, with ratio 100 where the earlier one has 300. The
        ' list does not remove duplicates, so a lookup by JobCategory can match either entry.
        c1 = New StaffCategory()
        c1.JobCategory = "Scheduler"
        c1.CaseloadToStaffRatio = 100.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Date Editor"
        c1.CaseloadToStaffRatio = 200.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Lab Technician"
        c1.CaseloadToStaffRatio = 500.0
        Me.Categories.Add(c1)

        c1 = New StaffCategory()
        c1.JobCategory = "Clerk"
        c1.CaseloadToStaffRatio = 400.0
        Me.Categories.Add(c1)
    End Sub

End Class

Public Class StaffCategory
    ''' <summary>
    ''' Values set above range from 100.0 to 500.0. The class itself checks no range.
    ''' </summary>
    Public Property CaseloadToStaffRatio As Double
    Public Property JobCategory As String
End Class
