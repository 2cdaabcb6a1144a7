Partial Public Class IneligibilityNoticeView
    
    '''<summary>
    '''IneligibilityNoticeControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents IneligibilityNoticeControl As Global.Tormevo.Clinic.View.IneligibilityNoticeView
End Class
