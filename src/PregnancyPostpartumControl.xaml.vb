''' <summary>
''' Declares the PregnancyPostpartumControl class, which defines no fields, properties or methods.
''' </summary>
Public Class PregnancyPostpartumControl


#Region " Variable and Properties "


#End Region

#Region " Event Handlers "


#End Region
#Region " Private Methods "

#End Region

End Class
