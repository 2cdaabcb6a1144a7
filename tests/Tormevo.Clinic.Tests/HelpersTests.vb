Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Xunit

''' <summary>
''' The paging grids' controllers against the server stand-in, and the rules of the helpers'
''' view models and framework pieces.
''' </summary>
Public Class HelpersTests
    Implements IClassFixture(Of StandInServerFixture)

    ''' <summary>
    ''' The facade of the shared fixture; every save and search in these tests goes through it.
    ''' </summary>
    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As StandInServerFixture)
        m_Facade = fixture.Facade
    End Sub

    ''' <summary>Saves count records of the entity, numbered 1 to count in the field Number.</summary>
    Private Sub SaveNumbered(entity As String, count As Integer)
        For i As Integer = 1 To count
            Dim record As New DataRecord()
            record("Number") = i.ToString()
            ' Even numbers go to North and odd ones to South, so 12 records give 6 North records:
            ' 2, 4, …, 12.
            record("Clinic") = If(i Mod 2 = 0, "North", "South")
            m_Facade.Save(entity, record)
        Next
    End Sub

    <Fact>
    Public Sub PagingControllerCountsPagesAndMovesBetweenThem()
        ' There are 45 records on pages of 20: 20 + 20 + 5 gives 3 pages.
        SaveNumbered("PagedInstrument", 45)
        Dim controller As New PagingDataGridController(m_Facade, "PagedInstrument", 20)
        Dim pageNumbers As New List(Of Integer)
        Dim pageCounts As New List(Of Integer)
        AddHandler controller.PageNumberChanged, Sub(n) pageNumbers.Add(n)
        AddHandler controller.PageCountChanged, Sub(n) pageCounts.Add(n)

        ' The search leaves the controller on page 1, and that raises no PageNumberChanged, as the
        ' recorded list shows.
        controller.Search(Nothing)
        Assert.Equal(3, controller.PageCount)
        Assert.Equal(20, controller.Items.Count)

        controller.PageNumber += 1
        controller.PageNumber += 1
        Assert.Equal(5, controller.Items.Count)
        controller.PageNumber -= 1
        ' A page past the end is clamped to the last page, 3, which still raises the event. The
        ' recorded numbers are 2, 3, 2, 3, and the page count is raised once, as 3.
        controller.PageNumber = 9

        Assert.Equal({2, 3, 2, 3}, pageNumbers)
        Assert.Equal({3}, pageCounts)
        Assert.Equal(3, controller.PageNumber)
    End Sub

    <Fact>
    Public Sub PagingControllerSortsNumbersAsNumbersAndPagesByCriteria()
        SaveNumbered("SortedInstrument", 12)
        Dim controller As New PagingDataGridController(m_Facade, "SortedInstrument", 5)

        controller.AddSort("Number", ListSortDirection.Descending)
        ' The criterion "north" matches "North", so the match ignores case.
        controller.Search(New Dictionary(Of String, String) From {{"Clinic", "north"}})

        ' The 6 North records on pages of 5 give 2 pages.
        Assert.Equal(2, controller.PageCount)
        ' Numbers are stored as text but sorted by value. As text, "8" would come before "12".
        Assert.Equal({"12", "10", "8", "6", "4"}, controller.Items.Select(Function(r) r("Number")))
        ' The tooltip of each page shows the Number of its first and last row: page 1 runs from 12
        ' to 4, and page 2 holds only 2.
        Assert.Equal("12 - 4", controller.AutoToolTipDictionary(1))
        Assert.Equal("2 - 2", controller.AutoToolTipDictionary(2))
    End Sub

    <Fact>
    Public Sub PagingControllerReadsEachPageAgainButTheCachedOneKeepsItsRecords()
        SaveNumbered("CachedInstrument", 4)
        Dim paging As New PagingDataGridController(m_Facade, "CachedInstrument", 2)
        Dim cached As New CachedPagingDataGridController(m_Facade, "CachedInstrument", 2)
        paging.Search(Nothing)
        cached.Search(Nothing)

        ' This is a fifth record. The plain controller counts pages again when it changes page,
        ' and 5 records on pages of 2 make 3 pages.
        SaveNumbered("CachedInstrument", 1)
        paging.PageNumber = 3
        ' The cached controller keeps the 2 pages of its search, so page 3 is clamped to 2 until
        ' the next Search.
        cached.PageNumber = 3

        Assert.Equal(3, paging.PageNumber)
        Assert.Equal(2, cached.PageNumber)
        cached.Search(Nothing)
        Assert.Equal(3, cached.PageCount)
    End Sub

    <Fact>
    Public Sub CachedControllerKeepsTheOrderOfASortAfterTheSortIsCleared()
        SaveNumbered("CachedSortInstrument", 3)
        Dim cached As New CachedPagingDataGridController(m_Facade, "CachedSortInstrument", 2)
        cached.Search(Nothing)

        ' As the grid does on a column header click.
        cached.IsSorting = True
        cached.ClearSort()
        cached.AddSort("Number", ListSortDirection.Descending)
        cached.PageNumber = 1
        cached.IsSorting = False
        ' Clearing the sort when no sort is in progress keeps the order of the last sort: 3, 2 on
        ' page 1 and 1 on page 2. Without the kept order, page 2 would hold 3.
        cached.ClearSort()
        cached.PageNumber = 2

        Assert.Equal({"1"}, cached.Items.Select(Function(r) r("Number")))
    End Sub

    <Fact>
    Public Sub InvestigateFoodInstrumentsOpensOnTheFirstPageOfTheInstruments()
        SaveNumbered("FoodInstrument", 25)
        ' The view model searches as it is built. With 25 instruments on pages of 20, that gives 2
        ' pages and a full first page.
        Dim vm As New InvestigateFoodInstrumentsVM(m_Facade)

        Assert.Equal(2, vm.Controller.PageCount)
        Assert.Equal(20, vm.Controller.Items.Count)
    End Sub

    <Fact>
    Public Sub ReferenceTableLooksUpItsKeyFieldsAndHidesTheRecordId()
        Dim foodType As New DataRecord()
        foodType("Name") = "Dairy"
        foodType = m_Facade.Save("FoodType", foodType)
        Dim food As New DataRecord()
        food("Description") = "Milk"
        ' FoodTypeID holds the Id of the stored food type, which makes it the key field the table
        ' looks up.
        food("FoodTypeID") = foodType.Id
        food("EffectiveDate") = "2024-01-01"
        m_Facade.Save("Food", food)

        Dim vm As New EditReferenceTableVM(m_Facade, "Food")

        Assert.Equal("Milk", vm.ItemList.Rows(0)("Description"))
        Assert.True(vm.IsForeignKeyColumn("FoodTypeID"))
        ' The record's own ID is not a key field; it is the one column hidden.
        Assert.False(vm.IsForeignKeyColumn("ID"))
        Assert.Equal({"ID"}, vm.GetColumnNamesToHide("Food"))
        ' The referenced table's rows are loaded too, so the key can be shown as the food type's
        ' name.
        Assert.Equal("Dairy", vm.ReferenceTableData.Tables("FoodType").Rows(0)("Name"))
        Assert.Equal("date", vm.TableColumnSchemaInformation.Select("Column_Name = 'EffectiveDate'")(0)("Data_Type"))
    End Sub

    <Fact>
    Public Sub ToolTipContentShowsTheTextThenTheMarkedValidationMessage()
        Dim content As New ToolTipContent With {.Text = "Date of birth", .ValidationText = "Is in the future", .MessageType = "Warning"}

        ' The text comes first, then on a new line the message type, a colon and the validation
        ' text.
        Assert.Equal("Date of birth" & Environment.NewLine & "Warning: Is in the future", content.ToString())
    End Sub

End Class
