Partial Public Class PersonIconFamily
    
    '''<summary>
    '''GenderIcon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents GenderIcon As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''StatusIcon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents StatusIcon As Global.System.Windows.Controls.Image
    
    '''<summary>
    '''NameLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents NameLabel As Global.System.Windows.Controls.Label
End Class
