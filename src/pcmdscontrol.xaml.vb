Public Partial Class PcmdsControlView

End Class
