Friend Class EBTFoodOverrideTool

End Class
