Namespace Tormevo.Framework.Controls

    ''' <summary>
    ''' The framework's check box: a check box that framework styles can target apart from the plain one.
    ''' </summary>
    Public Class CheckBox
        Inherits System.Windows.Controls.CheckBox
    End Class

    ''' <summary>
    ''' The framework's text box: a text box that framework styles can target apart from the plain one.
    ''' </summary>
    Public Class TextBox
        Inherits System.Windows.Controls.TextBox
    End Class

    ''' <summary>
    ''' A button drawn as a link by its style; it runs its command like any button.
    ''' </summary>
    Public Class LinkButton
        Inherits System.Windows.Controls.Button
    End Class

End Namespace
