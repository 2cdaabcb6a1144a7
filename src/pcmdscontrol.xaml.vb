Public Partial Class PcmdsControlView

End Class

''' <summary>
''' Friend type, distinct in name and scope from the public PcmdsControlView partial class.
''' </summary>
Friend Class PCMDSControl

End Class
