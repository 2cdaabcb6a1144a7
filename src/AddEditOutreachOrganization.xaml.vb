''' <summary>
''' Declares a class that adds no members or behavior of its own.
''' </summary>
Class AddEditOutreachOrganization

End Class
