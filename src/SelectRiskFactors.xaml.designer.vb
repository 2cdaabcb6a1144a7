Partial Public Class SelectRiskFactorsView
    
    '''<summary>
    '''SelectRiskFactors control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents SelectRiskFactors As Global.Tormevo.Clinic.View.SelectRiskFactorsView
    
    '''<summary>
    '''RiskFactorsDataGrid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RiskFactorsDataGrid As Global.System.Windows.Controls.DataGrid
End Class
