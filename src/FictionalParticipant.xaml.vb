' View code-behind that does nothing beyond loading its markup layout when constructed.
Imports Tormevo.Clinic.Model
Imports Tormevo.Clinic.ViewModel

Partial Public Class FictionalParticipantView
  Inherits ViewBase

#Region " Constructor "

  Public Sub New()

    Me.InitializeComponent()

  End Sub

#End Region

End Class
