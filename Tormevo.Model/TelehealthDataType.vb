Namespace Tormevo.Model

    ''' <summary>
    ''' The kinds of item the telehealth portal exchanges with a participant (messages, documents,
    ''' video links). Views show the parts for one kind by its name.
    ''' </summary>
    Public Enum TelehealthDataType As Integer
        Message = 1
        Document = 2
        VideoLink = 3
    End Enum

End Namespace
