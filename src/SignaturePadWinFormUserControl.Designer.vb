Partial Class SignaturePadWinFormUserControl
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
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SignaturePadWinFormUserControl))
    Me.SuspendLayout()
    '
    'picSignature
    '
    Me.picSignature = New System.Windows.Forms.PictureBox
    CType(Me.picSignature, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.picSignature.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.picSignature.Location = New System.Drawing.Point(0, 0)
    Me.picSignature.Name = "picSignature"
    Me.picSignature.Size = New System.Drawing.Size(500, 300)
    Me.picSignature.TabIndex = 2
    Me.picSignature.TabStop = False
    '
    'SignaturePadWinFormUserControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.picSignature)
    Me.Name = "SignaturePadWinFormUserControl"
    Me.Size = New System.Drawing.Size(500, 300)
    CType(Me.picSignature, System.ComponentModel.ISupportInitialize).EndInit()

    If Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("Topaz Systems") Then
      Me.AxSigPlus = New Topaz.SigPlusNET
      Me.AxSigPlus.SetTabletXStart(400)
      Me.AxSigPlus.SetTabletXStop(2400)
      Me.AxSigPlus.SetTabletYStart(350)
      Me.AxSigPlus.SetTabletYStop(950)
      Me.AxSigPlus.SetTabletLogicalXSize(2000)
      Me.AxSigPlus.SetTabletLogicalYSize(600)
      Me.AxSigPlus.SetTabletFilterPoints(4)
      Me.AxSigPlus.SetTabletTimingAdvance(4)
      Me.AxSigPlus.SetTabletBaudRate(19200)
      Me.AxSigPlus.SetTabletResolution(410)
      Me.AxSigPlus.SetEncryptionMode(0)
      Me.AxSigPlus.SetSigCompressionMode(0)
      Me.AxSigPlus.SetTabletComPort(1)
      Me.AxSigPlus.SetTabletType(6)
      Me.AxSigPlus.SetTabletState(1)
      Me.AxSigPlus.TabletConnectQuery()
      Me.Controls.Add(Me.AxSigPlus)

    ElseIf Not m_SigPadType Is Nothing AndAlso m_SigPadType.Equals("ePad-ink") Then

      Me.AxEpadInk1 = New AxEpadInkLib.AxEpadInk()
      CType(Me.AxEpadInk1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.AxEpadInk1.Enabled = True
      Me.AxEpadInk1.Location = New System.Drawing.Point(0, 0)
      Me.AxEpadInk1.Name = "AxEpadInk1"
      Me.AxEpadInk1.OcxState = CType(resources.GetObject("AxEpadInk1.OcxState"), System.Windows.Forms.AxHost.State)
      Me.AxEpadInk1.Size = New System.Drawing.Size(20, 19)
      Me.AxEpadInk1.TabIndex = 0
      Me.AxEpadInk1.Visible = False
      Me.Controls.Add(Me.AxEpadInk1)
      CType(Me.AxEpadInk1, System.ComponentModel.ISupportInitialize).EndInit()

    End If

    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents picSignature As System.Windows.Forms.PictureBox
  Friend WithEvents AxSigPlus As Topaz.SigPlusNET
  Friend WithEvents AxEpadInk1 As AxEpadInkLib.AxEpadInk
End Class
