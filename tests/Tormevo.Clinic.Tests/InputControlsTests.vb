Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' Starts the server stand-in with the reference table lists of the input controls.
''' </summary>
Public Class ReferenceTableServerFixture
    Inherits StandInServerFixture

    ''' <summary>
    ''' The data lines follow the list|code|description layout of the base constructor: one line
    ''' maps the FoodSubcategory.FoodCategoryID column to the FoodCategory table, one names
    ''' Description as FoodType's display column, and the rest are rows of those two lists that the
    ''' lookups below resolve.
    ''' </summary>
    Public Sub New()
        MyBase.New({"ReferenceTableForeignKey|FoodSubcategory.FoodCategoryID|FoodCategory",
                                        "ReferenceTableDisplayColumn|FoodType|Description",
                                        "FoodCategory|1|02", "FoodType|1|Milk", "FoodType|2|Cereal"})
    End Sub
End Class

''' <summary>
''' The input controls' logic that runs without WPF: reference table lookups, the unique list rule
''' and the callback command.
''' </summary>
Public Class InputControlsTests
    Implements IClassFixture(Of ReferenceTableServerFixture)

    Private ReadOnly m_Fixture As ReferenceTableServerFixture

    Public Sub New(fixture As ReferenceTableServerFixture)
        m_Fixture = fixture
    End Sub

    <Fact>
    Public Sub ReferenceTableLookupsComeThroughTheFacade()
        ' The static lookups below take no facade argument, so the shared ReferenceTables.Facade
        ' is pointed at this fixture's server before any of them run.
        ReferenceTables.Facade = m_Fixture.Facade

        Assert.Equal("FoodCategory", ReferenceTableVM.GetActualForeignTableName("FoodSubcategory", "FoodCategoryID"))
        ' FoodTypeID has no ReferenceTableForeignKey line, so no foreign table name is expected
        ' for it.
        Assert.Null(ReferenceTableVM.GetActualForeignTableName("FoodSubcategory", "FoodTypeID"))
        Assert.Equal("Description", ReferenceTableVM.GetDisplayColumnNameForForeignTable("FoodType"))
        ' FoodType row 2 is listed as Cereal, so key 2 shows as that text.
        Assert.Equal("Cereal", New DataColumnWrapper("FoodSubcategory", "FoodTypeID", 2).GetDescriptiveValueForForeignKey())
        ' Key 7 has no FoodType row, so the key itself comes back as text.
        Assert.Equal("7", New DataColumnWrapper("FoodSubcategory", "FoodTypeID", 7).GetDescriptiveValueForForeignKey())
        Assert.Equal("02", FoodCategory.GetFoodCategory(1).CategoryCode)
        ' An unknown category ID gives Nothing rather than an empty object.
        Assert.Null(FoodCategory.GetFoodCategory(9))
    End Sub

    <Fact>
    Public Sub AddUniqueAddsAnItemOnce()
        Dim keys As New List(Of String)

        ' AddUnique reports True when it adds the item and False when the item is already present;
        ' the list keeps a single copy.
        Assert.True(keys.AddUnique("Control"))
        Assert.False(keys.AddUnique("Control"))
        Assert.Equal({"Control"}, keys)
    End Sub

    <Fact>
    Public Sub CallbackCommandRunsItsCallbacks()
        Dim executed As Object = Nothing
        Dim confirmed As Object = Nothing
        ' The first lambda is the execution callback and the second the confirmation callback;
        ' each records what it was passed so the asserts can check it.
        Dim command As ICallbackCommand = New Tormevo.Clinic.View.PassthroughCommand(Sub(p) executed = p, Sub(v) confirmed = v)

        command.Execute("row")
        ' The confirmation callback is invoked directly with True, which is why confirmed ends up
        ' True.
        command.ConfirmationCallback(True)
        ' Replacing ExecutionCallback after construction must take effect, so the second Execute
        ' writes "replaced" instead of the argument "row".
        command.ExecutionCallback = Sub(p) executed = "replaced"
        command.Execute("row")

        Assert.Equal("replaced", executed)
        Assert.Equal(True, confirmed)
    End Sub

End Class
