' Declares UploadFilePopupView and UploadFilePopup, two classes that define no members here.
Imports Tormevo.Framework.Base
Imports Tormevo.Framework

Public Class UploadFilePopupView

End Class

Public Class UploadFilePopup

End Class
