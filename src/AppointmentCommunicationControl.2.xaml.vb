Friend Class AppointmentCommunicationControl

End Class
