''' <summary>
''' Upload and Cancel are bound commands on the DataContext, so no handlers are needed here.
''' </summary>
Public Class UploadFilePopupView

End Class
