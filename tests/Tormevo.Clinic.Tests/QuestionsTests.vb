Imports System.IO
Imports Tormevo.Clinic.ViewModel
Imports Tormevo.Clinic.ViewModel.SimpleXMLQuestions
Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy
Imports Tormevo.ServerStandIn
Imports Xunit

''' <summary>
''' Starts the server stand-in with a data file holding a small question tree, plain questions
''' and a chart's list.
''' </summary>
Public Class QuestionServerFixture
    Inherits StandInServerFixture

    ''' <summary>
    ''' Questions 2 and 3 hang under 1 and 2 through the QuestionParent rows; question 1 is
    ''' required, lists Yes and No, and has Yes as its follow-up answer; question 2 adds a free-form
    ''' Other answer.
    ''' </summary>
    Public Sub New()
        MyBase.New({
            "Question|1|Eats breakfast?", "Question|2|What?", "Question|3|Which fruit?", "Question|4|Notes",
            "QuestionParent|2|1", "QuestionParent|3|2",
            "QuestionType|1|1", "QuestionType|2|5", "QuestionType|3|6", "QuestionType|4|6",
            "QuestionRequired|1|Y", "QuestionAnswer|1|Yes", "QuestionAnswer|1|No", "QuestionFollowUp|1|Yes",
            "QuestionAnswer|2|Cereal", "QuestionFreeFormAnswer|2|Other",
            "SimpleQuestion|BooleanQuestion|Takes vitamins", "SimpleQuestion|MultiSelectionQuestion|Meals",
            "SimpleQuestionAnswer|Meals|Lunch", "SimpleQuestionAnswer|Meals|Dinner",
            "CaseloadToStaffRatio|CPA|300", "CaseloadToStaffRatio|Clerk|400.5"})
    End Sub
End Class

''' <summary>
''' Questions and charts: the question tree built from its data, answers saved and shown again,
''' the follow-up rule, plain questions saved, a chart's data.
''' </summary>
Public Class QuestionsTests
    Implements IClassFixture(Of QuestionServerFixture)

    Private ReadOnly m_Facade As DataFacadeProxy

    Public Sub New(fixture As QuestionServerFixture)
        m_Facade = fixture.Facade
    End Sub

    <Fact>
    Public Sub QuestionTreeIsBuiltFromItsData()
        ' The reader loads the questions and their answers from the server when it is built.
        Dim questions = New QuestionFlowDocumentReader(m_Facade).Questions

        Dim top As QuestionVM = questions(0)
        Assert.Equal({1, 2, 3, 4}, questions.Select(Function(q) q.ID))
        ' Question 1 has no QuestionParent row, so its parent ID has no value.
        Assert.False(top.QuestionParentID.HasValue)
        Assert.True(top.IsRequired)
        ' Answers keep the order of their rows in the data.
        Assert.Equal({"Yes", "No"}, top.QuestionAnswers.Select(Function(a) a.AnswerText))
        ' Question 2's second answer comes from the QuestionFreeFormAnswer row, so it takes free
        ' text.
        Assert.True(questions(1).QuestionAnswers(1).IsFreeForm)
        ' A free-text question without listed answers gets one to hold its text.
        Assert.True(Assert.Single(questions(3).QuestionAnswers).IsFreeForm)
        ' The view's child lookup (Equals, not =): a top-level question (parent Nothing) compares
        ' False instead of throwing, and children are found by their parent's ID.
        Assert.Throws(Of InvalidOperationException)(Function() questions.Where(Function(q) q.QuestionParentID = top.ID).ToList())
        Assert.Equal(2, Assert.Single(questions.Where(Function(q) q.QuestionParentID.Equals(top.ID))).ID)
        ' No question names 4 as its parent.
        Assert.Empty(questions.Where(Function(q) q.QuestionParentID.Equals(4)))
    End Sub

    <Fact>
    Public Sub FollowUpAnswerShowsChildrenAndAnswersAreSavedAndShownAgain()
        Dim reader As New QuestionFlowDocumentReader(m_Facade)
        Dim top As QuestionVM = reader.Questions(0)
        Dim updates As New List(Of Boolean)
        ' The handler records the show flag each time the top question reports an answer change.
        AddHandler top.OnAnswerUpdate, Sub(q, show) updates.Add(show)

        ' Choosing No, then Yes, then clearing No raises one update, with True, from choosing the
        ' follow-up answer Yes.
        top.QuestionAnswers(1).IsSelected = True
        top.QuestionAnswers(0).IsSelected = True
        top.QuestionAnswers(1).IsSelected = False
        reader.Questions(1).QuestionAnswers(1).IsSelected = True
        ' Answers and free text are stored as they are set; the second reader below reads them
        ' back without a save call.
        reader.Questions(1).QuestionAnswers(1).FreeFormAnswerText = "Eggs"
        reader.Questions(3).QuestionAnswers(0).FreeFormAnswerText = "Picky eater"

        Assert.Equal({True}, updates)
        Dim again As New QuestionFlowDocumentReader(m_Facade)
        ' With Yes stored, the top question shows its children again on reload.
        Assert.True(again.Questions(0).ShowChildren)
        Assert.Equal({True, False}, again.Questions(0).QuestionAnswers.Select(Function(a) a.IsSelected))
        Assert.Equal("Eggs", again.Questions(1).QuestionAnswers(1).FreeFormAnswerText)
        Assert.Equal("Picky eater", again.Questions(3).QuestionAnswers(0).FreeFormAnswerText)
    End Sub

    <Fact>
    Public Sub PlainQuestionAnswersAreSavedAndShownAgain()
        ' Each SimpleQuestion row becomes a question of the type its second field names, so Takes
        ' vitamins is a BooleanQuestion and Meals a MultiSelectionQuestion.
        Dim page As New DietaryQuestionContentVM(m_Facade)
        Dim vitamins = Assert.IsType(Of BooleanQuestion)(page.Questions(0))
        Dim meals = Assert.IsType(Of MultiSelectionQuestion)(page.Questions(1))
        Assert.Equal({"Lunch", "Dinner"}, meals.QuestionAnswers.Select(Function(a) a.Text))

        vitamins.Answer = False
        meals.QuestionAnswers(1).IsSelected = True
        ' Unlike the question tree, these answers are stored only when SaveCommand runs.
        page.SaveCommand.Execute(Nothing)

        Dim again As New DietaryQuestionContentVM(m_Facade)
        Assert.Equal(False, DirectCast(again.Questions(0), BooleanQuestion).Answer)
        ' IsSelected is nullable, so GetValueOrDefault reads an unanswered choice as False.
        Assert.Equal({False, True}, DirectCast(again.Questions(1), MultiSelectionQuestion).QuestionAnswers.Select(Function(a) a.IsSelected.GetValueOrDefault()))
    End Sub

    <Fact>
    Public Sub CaseloadChartHoldsOnePointPerJobCategory()
        ' The chart holds one series with a point per CaseloadToStaffRatio row, in data order; the
        ' text "400.5" becomes the value 400.5.
        Dim series As ChartSeries = Assert.Single(New ClinicStatisticsCaseloadToStaffCharts(m_Facade).Series)
        Assert.Equal({"CPA", "Clerk"}, series.Points.Select(Function(p) p.Label))
        Assert.Equal({300.0, 400.5}, series.Points.Select(Function(p) p.Value))
    End Sub

End Class
