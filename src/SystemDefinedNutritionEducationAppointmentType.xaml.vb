Partial Public Class SystemDefinedNutritionEducationAppointmentType
    Inherits Windows.Controls.UserControl

End Class
