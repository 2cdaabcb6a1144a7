<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HealthOMeterWinFormUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Public components As System.ComponentModel.IContainer

    Friend WithEvents HealthOMeter As HealthOMeterV2Scales.HealthOMeterScale


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HealthOMeterWinFormUserControl))
        Me.HealthOMeter = New HealthOMeterV2Scales.HealthOMeterScale
        '
        'HealthOMeter
        '
        Me.HealthOMeter.KeepLatestReadingForSeconds = 30
        Me.HealthOMeter.MaximumReadingsToKeep = 3
        Me.HealthOMeter.MaximumSecondsToKeepReadings = 30
        Me.HealthOMeter.UnitsRequired = HealthOMeterV2Scales.ScaleUnits.Kilograms

    End Sub

End Class
