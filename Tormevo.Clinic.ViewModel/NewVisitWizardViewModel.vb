Namespace Global.Tormevo.Clinic.ViewModel
''' <summary>
''' View model that the new-visit wizard's pages create for themselves in XAML (the application
''' ineligibility determination). Those pages bind no member of it yet.
''' </summary>
Public Class NewVisitWizardViewModel
    Inherits ViewModelBase

End Class
End Namespace
