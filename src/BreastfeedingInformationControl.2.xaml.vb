Public Class BreastfeedingInformationControl

End Class
