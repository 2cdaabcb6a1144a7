Imports Microsoft.Practices.Composite.Presentation.Events

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>A reading of the Health o meter scale, published by the scale's host control.</summary>
    Public Class HealthOMeterValuesChangedEvent
        Inherits CompositePresentationEvent(Of HealthOMeterV2Scales.ScaleReading)
    End Class

    ''' <summary>Asks the signature pad view to open its pad; the reply comes through the request's Callback.</summary>
    Public Class SignaturePadOpenConnectionEvent
        Inherits CompositePresentationEvent(Of SignaturePadRequestEventArgs)
    End Class

    ''' <summary>Asks the signature pad view to close its pad.</summary>
    Public Class SignaturePadCloseConnectionEvent
        Inherits CompositePresentationEvent(Of Object)
    End Class

    ''' <summary>Asks the signature pad view to save the signature as a JPEG at the request's ParamString (isolated storage).</summary>
    Public Class SignaturePadSaveToFileEvent
        Inherits CompositePresentationEvent(Of SignaturePadRequestEventArgs)
    End Class

    ''' <summary>Asks the signature pad view to clear the pad and its preview.</summary>
    Public Class SignaturePadClearEvent
        Inherits CompositePresentationEvent(Of Object)
    End Class

    ''' <summary>A request to the signature pad view: a file path where one is needed, and where to send the reply.</summary>
    Public Class SignaturePadRequestEventArgs
        Inherits EventArgs

        Public Property ParamString As String
        ''' <summary>A field, so that callers can invoke it as e.Callback(response).</summary>
        Public Callback As Action(Of SignaturePadResponseEventArgs)
    End Class

    ''' <summary>The signature pad view's reply: whether the pad opened or the file was saved, and the file path or the error.</summary>
    Public Class SignaturePadResponseEventArgs
        Inherits EventArgs

        Public Sub New(success As Boolean, message As String)
            Me.Success = success
            Me.Message = message
        End Sub

        Public ReadOnly Property Success As Boolean
        Public ReadOnly Property Message As String
    End Class

    ''' <summary>A barcode read by the scanner: the label text and its symbology.</summary>
    Public Class BarcodeScanEventArgs
        Inherits EventArgs

        Public Property Label As String
        Public Property Symbology As String
    End Class

    ''' <summary>A barcode scanned by the scanner that the BarcodeControl has activated.</summary>
    Public Class BarcodeScannedEvent
        Inherits CompositePresentationEvent(Of BarcodeScanEventArgs)
    End Class

End Namespace
