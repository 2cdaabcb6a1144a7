Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Model

Public Class ForeignKeyToValueFromDataSetConverter
	Implements IMultiValueConverter

	Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
		' Values[0] = DataSet object which contains a table specific for the ReferenceTable item (tblUserName or tblTemplateName)
		' Values[1] = Integer value for the specific row's "ForeignKeyValue".  This is the value we need to replace by looking up the primary table (FoodType, Protein, etc.)
		' parameter = data field name

		If values.Count <= 1 OrElse values(1) Is Nothing OrElse values(0) Is Nothing OrElse values(0).Equals(DependencyProperty.UnsetValue) OrElse values(1).Equals(DependencyProperty.UnsetValue) Then
			' An unset or Nothing key, or a data set not there yet, hands the key back unchanged
			' instead of looking it up.
			Return values(1)
		End If
		' A database null key has nothing to look up and shows as empty.
		If IsDBNull(values(1)) Then Return String.Empty
		Dim foreignKeyValue = System.Convert.ToInt32(values(1))
		Dim parameterAsString = parameter.ToString
		' Only fields ending in "ID" are looked up; other fields, a missing table or an unmatched
		' key all show the key as text.
		If parameterAsString.EndsWith("ID") Then
			Dim ds = DirectCast(values(0), DataSet)
			Dim foreignTable As DataTable = Nothing
			Dim foreignTableName = ReferenceTableVM.GetActualForeignTableName(ds.Tables(0).TableName, parameterAsString)
			' Without a mapped name, the table is the field name minus its trailing "ID", e.g.
			' "FoodTypeID" searches table "FoodType".
			If String.IsNullOrEmpty(foreignTableName) Then foreignTableName = parameterAsString.Remove(parameterAsString.Length - 2, 2)
			For Each dt As DataTable In ds.Tables
				If dt.TableName = foreignTableName Then
					foreignTable = dt
					Exit For
				End If
			Next
			If foreignTable IsNot Nothing Then
				For Each r As DataRow In foreignTable.Rows
					' Every row's ID must convert to Int32; the first row with a matching ID
					' decides the result.
					If System.Convert.ToInt32(r("ID")) = foreignKeyValue Then
						Dim columnToMatch = ReferenceTableVM.GetDisplayColumnNameForForeignTable(foreignTableName)
						' Without a display column the key is shown, even for RiskCode and
						' FoodSubcategory.
						If String.IsNullOrEmpty(columnToMatch) Then Return foreignKeyValue.ToString()
						Dim descriptiveValue As String
						'If we are in Risk Codes we need to build Risk code . internalsubcode - description as the descriptive value
						If foreignTableName = "RiskCode" Then
							Dim riskCodeDescription As String = r("Code").ToString & r("InternalSubCode").ToString & r("Description").ToString
							' Empty only when all three parts are empty; otherwise Code "A",
							' subcode "2", Description "Low" gives "A.2 - Low".
							If (String.IsNullOrEmpty(riskCodeDescription)) Then
								Return String.Empty
							Else
								Return r("Code").ToString & "." & r("InternalSubCode").ToString & " - " & r("Description").ToString
							End If

						ElseIf foreignTableName = "FoodSubcategory" Then
							Dim category As String = String.Empty
							' A blank FoodCategoryID or unknown category leaves the category
							' empty, giving e.g. " - 03 - Fruit".
							If Not String.IsNullOrEmpty(r("FoodCategoryID").ToString) Then
								Dim foundCategory As FoodCategory = FoodCategory.GetFoodCategory(CInt(r("FoodCategoryID")))
								If foundCategory IsNot Nothing Then
									category = foundCategory.CategoryCode
								End If
							End If
							Dim foodSubCategoryCodeDescription = category + r("SubcategoryCode").ToString + r("Description").ToString
							If (String.IsNullOrEmpty(foodSubCategoryCodeDescription)) Then
								Return String.Empty
							Else
								Return category + " - " + r("SubcategoryCode").ToString + " - " + r("Description").ToString
							End If
						Else
							descriptiveValue = r(columnToMatch).ToString
							Return descriptiveValue
						End If

					End If
				Next
			Else
				Return foreignKeyValue.ToString()
			End If
		End If
		Return foreignKeyValue.ToString()
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
		Throw New NotImplementedException
	End Function

End Class
