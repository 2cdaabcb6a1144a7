Imports Tormevo.Clinic.ViewModel

''' <summary>
''' Friend class, visible only within its own assembly, declaring no members.
''' </summary>
Friend Class GenerateFNS798

End Class
