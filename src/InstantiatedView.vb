''' <summary>
''' Declares ParticipantBannerControl with no members; every other class in this file is also empty.
''' </summary>
Public Class ParticipantBannerControl
End Class

Public Class NavagationItem
End Class

Public Class SocialContactHistory

End Class


Public Class [Error]
End Class

Public Class ReferralHistoryConfirm

End Class

Public Class ChildViewl1
End Class
