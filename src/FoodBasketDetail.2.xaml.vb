Partial Class FoodBasketDetail
End Class
