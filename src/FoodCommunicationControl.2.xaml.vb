Friend Class FoodCommunicationControl

End Class
