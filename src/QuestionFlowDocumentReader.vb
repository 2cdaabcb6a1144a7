' Renders a list of question view models as an interactive questionnaire inside a flow document
' reader, and rebuilds it whenever the data context changes. ConstructLayout numbers the top-level
' questions and hands each to SetupQuestion. SetupQuestion recursively builds one named Paragraph
' per question, with controls chosen by question type. It then either adds that paragraph to the
' document or parks it in a side list when its parent hides its children. Each question's
' answer-update event drives OnUpdateChildren, which moves paragraphs between the document and
' that parked list. After the build, the page height is sized to the tallest block and swapped per
' viewing mode.
Imports System.Windows.Controls
Imports Tormevo.Clinic.ViewModel
Imports System.Windows.Documents
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Public Class QuestionFlowDocumentReader
    Inherits FlowDocumentReader


#Region "Private Properties"

    ' Private member to store a reference to the list of questions
    ' used to generate the document.
    Private m_Questions As IList(Of QuestionVM)
    ''' <summary>
    ''' Numbering prefix of the top-level question currently being built, such as "2.". It is read
    ''' by that question's direct children.
    ''' </summary>
    Private m_parentQuestionNumber As String


    ''' <summary>
    ''' The document being built. It is also searched and edited later by OnUpdateChildren.
    ''' </summary>
    Private m_FlowDocument As FlowDocument
    ''' <summary>
    ''' Paragraphs of hidden child questions, kept out of the document until their parent shows its
    ''' children again. Order within the list follows the original document order.
    ''' </summary>
    Private m_DocumentElements As List(Of Paragraph)


    ''' <summary>
    ''' Scratch list refilled by GetAllChildQuestions each time a question hides its descendants.
    ''' </summary>
    Private m_ChildQuestions As List(Of Integer)

    ''' <summary>
    ''' PageHeight of the freshly created document, read before any measuring. TwoPage mode restores
    ''' it.
    ''' </summary>
    Private m_InitialPageHeight As Double
    ''' <summary>
    ''' PageHeight after stretching to the tallest block. Page mode restores it.
    ''' </summary>
    Private m_CalculatedPageHeight As Double

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Starts in scroll mode. The computed page heights only matter once the user switches to a
    ''' paged mode.
    ''' </summary>
    Public Sub New()
        Me.ViewingMode = FlowDocumentReaderViewingMode.Scroll
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Every new data context discards the previous document and builds a fresh one.
    ''' </summary>
    Private Sub OnDataContextChanged(ByVal Sender As Object, ByVal EventArgs As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ConstructLayout()
    End Sub

    Private Sub ConstructLayout()
        ' Returns Nothing if the template has not been applied yet. The height fallback below
        ' covers that case.
        Dim decor As Decorator = TryCast(GetTemplateChild("PART_ContentHost"), Decorator)
        Dim questionNumber As Integer = 1

        Dim readerViewModel As Clinic.ViewModel.QuestionFlowDocumentReader = CType(Me.DataContext, Clinic.ViewModel.QuestionFlowDocumentReader)
        If readerViewModel IsNot Nothing Then
            m_Questions = readerViewModel.Questions
            ' Top-level questions are those with no parent ID. Children are reached recursively
            ' through SetupQuestion.
            Dim uiParentQuestions As List(Of Clinic.ViewModel.QuestionVM) = m_Questions.Where(Function(_Question) Not _Question.QuestionParentID.HasValue).ToList

            m_FlowDocument = New FlowDocument
            m_DocumentElements = New List(Of Paragraph)
            ' The fields are reset so that no blocks or prefixes from a previous data context
            ' carry over.
            m_parentQuestionNumber = Nothing

            For Each parentQuestion As Clinic.ViewModel.QuestionVM In uiParentQuestions
                parentQuestion.QuestionNumber = questionNumber.ToString
                m_parentQuestionNumber = questionNumber.ToString + "."
                SetupQuestion(parentQuestion)
                questionNumber = questionNumber + 1
            Next

            Me.Document = m_FlowDocument

            ' Recorded before the measuring loop changes PageHeight.
            m_InitialPageHeight = Me.Document.PageHeight

            'Auto layout elements to equal out the pages
            Dim verticalOffset As Double = If(decor IsNot Nothing,
                                  TryCast(decor.Parent, ScrollViewer).ActualHeight,
                                  Me.Height - 29)

            ' Parked paragraphs are not in Blocks, so only visible questions affect the page
            ' height.
            For Each paragraph As Paragraph In Document.Blocks
                Dim inlineContainer As InlineUIContainer = TryCast(paragraph.Inlines.FirstInline, InlineUIContainer)
                If inlineContainer IsNot Nothing Then
                    ' Measuring at a fixed width with unbounded height makes DesiredSize report
                    ' the block's full natural height.
                    inlineContainer.Child.Measure(New Size(290, Double.PositiveInfinity))

                    ' Ensure PageHeight will be at least as high as tallest Block.
                    ' This could still be smaller than the total DockPanel height.
                    Document.PageHeight = Math.Max(inlineContainer.Child.DesiredSize.Height, verticalOffset)
                End If

                ' PageHeight only ever grows, so it ends as the largest of the viewport height and
                ' every block height. For example, a viewport of 400 and blocks of 250, 520 and
                ' 300 give 400, then 520, then 520.
                verticalOffset = Document.PageHeight
            Next

            'Save the calculated PageHeight
            m_CalculatedPageHeight = Document.PageHeight

            Me.Document.PagePadding = New Thickness(5, 5, 2, 0)
            Me.Document.ColumnWidth = 330
            Me.Document.BringIntoView()
        End If

    End Sub

    ''' <summary>
    ''' Swaps in the matching stored height before the base class switches modes. Other modes leave
    ''' PageHeight as it is.
    ''' </summary>
    Protected Overrides Sub SwitchViewingModeCore(ByVal viewingMode As FlowDocumentReaderViewingMode)
        Select Case viewingMode
            Case FlowDocumentReaderViewingMode.TwoPage
                Me.Document.PageHeight = Me.m_InitialPageHeight
            Case FlowDocumentReaderViewingMode.Page
                Me.Document.PageHeight = Me.m_CalculatedPageHeight
        End Select

        MyBase.SwitchViewingModeCore(viewingMode)
    End Sub

    ''' <summary>
    ''' Recurses depth-first. A question's paragraph is placed before its children are built, so a
    ''' child can check whether its parent was parked. TopLevelQuestion_Number is the question's own
    ''' index among its siblings, not the index of its top-level ancestor.
    ''' </summary>
    Private Sub SetupQuestion(ByVal Question As QuestionVM, Optional ByVal TopLevelQuestion_Number As Integer = 0, Optional ByVal ParentQuestion As QuestionVM = Nothing)
        ' Question type IDs outside 1 to 7 keep this empty paragraph.
        Dim block As New Paragraph
        Dim childQuestionNumber As Integer = 1
        Select Case Question.QuestionTypeID
            Case 1, 2, 3, 4
                block = SetupMultipleChoiceQuestion(Question)

            Case 5
                block = SetupMultipleSelectQuestion(Question)

            Case 6
                block = SetupFreeFormTextQuestion(Question)

            Case 7
                block = SetupDropDownChoiceQuestion(Question)
        End Select

        ' Every question is subscribed, so any answer change can show or hide that question's
        ' children.
        AddHandler Question.OnAnswerUpdate, AddressOf OnUpdateChildren

        ' Paragraph names must be valid identifiers, so the minus sign of a negative ID becomes an
        ' underscore. OnUpdateChildren reverses this by dropping the 8-character "Question"
        ' prefix.
        block.Name = "Question" & Question.ID.ToString.Replace("-", "_")
        block.Margin = New Thickness(0)
        block.Padding = New Thickness(0)
        ' A block is shown only if it is top-level, or if its parent shows children and is not
        ' itself parked. Otherwise it is parked, so children of a hidden parent stay hidden
        ' whatever their own flags say.
        If ParentQuestion Is Nothing Or (ParentQuestion IsNot Nothing AndAlso ParentQuestion.ShowChildren AndAlso Not m_DocumentElements.Any(Function(_Block) _Block.Name = "Question" & ParentQuestion.ID.ToString.Replace("-", "_"))) Then
            m_FlowDocument.Blocks.Add(block)
        Else
            m_DocumentElements.Add(block)
        End If

        ' QuestionParentID is nullable. A value with no ID never equals an ID, so top-level
        ' questions never match here.
        Dim ChildQuestions As IList(Of QuestionVM) = m_Questions.Where(Function(_Question) _Question.QuestionParentID.Equals(Question.ID)).ToList

        If ChildQuestions IsNot Nothing AndAlso ChildQuestions.Count > 0 Then
            Dim parentQuestionNumber As String
            If ParentQuestion IsNot Nothing Then
                ' The prefix grows with each level. For example, child 2 of question 1 has
                ' ParentQuestionNumber "1.", so its own children get the prefix "1.2.".
                parentQuestionNumber = Question.ParentQuestionNumber & TopLevelQuestion_Number.ToString & "."
            Else
                parentQuestionNumber = m_parentQuestionNumber
            End If
            For Each child As QuestionVM In ChildQuestions
                child.ParentQuestionNumber = parentQuestionNumber
                child.QuestionNumber = childQuestionNumber.ToString
                SetupQuestion(child, childQuestionNumber, Question)
                childQuestionNumber = childQuestionNumber + 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Lays out a grid with a 14-pixel icon column and a content column. Rows hold the question
    ''' text, the answers, and a 5-pixel spacer.
    ''' </summary>
    Private Function SetupMultipleChoiceQuestion(ByVal Question As QuestionVM) As Paragraph
        Dim Paragraph As New Paragraph
        Dim grid As New Controls.Grid With {.HorizontalAlignment = HorizontalAlignment.Stretch}

        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = New GridLength(5)})

        grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(14)})
        grid.ColumnDefinitions.Add(New ColumnDefinition)

        If Question.IsRequired Then
            Dim img As Image = GetRequiredFieldImage()
            Grid.SetRow(img, 0)
            Grid.SetColumn(img, 0)
            grid.Children.Add(img)
        End If

        Dim textBlock As TextBlock = SetQuestion(Question)
        Grid.SetRow(textBlock, 0)
        Grid.SetColumn(textBlock, 1)
        grid.Children.Add(textBlock)

        ' All radio buttons share one panel. WPF groups radio buttons that have no GroupName by
        ' parent, so each question's answers are exclusive only among themselves.
        Dim answers As New Controls.DockPanel
        For Each answer As QuestionAnswerVM In Question.QuestionAnswers
            Dim radButton As New Controls.RadioButton
            Dim answerText As New Controls.AccessText With {.Text = answer.AnswerText, .TextWrapping = TextWrapping.Wrap}
            radButton.Content = answerText

            Dim heightBinding As New Binding
            Dim relativeSource As New RelativeSource(RelativeSourceMode.Self)
            heightBinding.RelativeSource = relativeSource
            heightBinding.Path = New PropertyPath(Controls.RadioButton.HeightProperty)
            BindingOperations.SetBinding(radButton, Controls.RadioButton.HeightProperty, heightBinding)

            ' Two-way, so checking a button writes IsSelected back to the answer view model.
            Dim newBinding As New Binding With {.Source = answer, .Path = New PropertyPath("IsSelected"), .Mode = BindingMode.TwoWay}
            radButton.SetBinding(Controls.RadioButton.IsCheckedProperty, newBinding)
            ' Docking each button to the top stacks the answers vertically in their original
            ' order.
            radButton.SetValue(Controls.DockPanel.DockProperty, Dock.Top)

            answers.Children.Add(radButton)

            'See if we need a field for free form answer
            If answer.IsFreeForm Then
                Dim freeFormAnswer As TextBox = AddFreeFormQuestionAnswer(answer)
                freeFormAnswer.SetValue(Controls.DockPanel.DockProperty, Dock.Top)
                answers.Children.Add(freeFormAnswer)
            End If
        Next

        Grid.SetRow(answers, 1)
        Grid.SetColumn(answers, 1)
        grid.Children.Add(answers)

        Dim questionControl As New Documents.InlineUIContainer With {.Child = grid}
        Paragraph.Inlines.Add(questionControl)

        Return Paragraph
    End Function

    ''' <summary>
    ''' Unlike multiple choice, each answer gets its own grid row. A free-form answer adds one extra
    ''' row.
    ''' </summary>
    Private Function SetupMultipleSelectQuestion(ByVal Question As QuestionVM) As Paragraph
        Dim Paragraph As New Paragraph
        Dim grid As New Controls.Grid With {.HorizontalAlignment = HorizontalAlignment.Stretch}

        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})

        grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(14)})
        grid.ColumnDefinitions.Add(New ColumnDefinition)

        If Question.IsRequired Then
            Dim img As Image = GetRequiredFieldImage()
            Grid.SetRow(img, 0)
            Grid.SetColumn(img, 0)
            grid.Children.Add(img)
        End If

        Dim textBlock As TextBlock = SetQuestion(Question)
        Grid.SetRow(textBlock, 0)
        Grid.SetColumn(textBlock, 1)
        grid.Children.Add(textBlock)

        ' Tracks the last used row, starting from row 0, which holds the question text. For
        ' example, two answers where the second is free-form use rows 1, 2 and 3, with the spacer
        ' added after the loop as row 4.
        Dim increment As Integer = 0

        For Each answer As QuestionAnswerVM In Question.QuestionAnswers
            grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
            increment = increment + 1
            Dim checkButton As New Controls.CheckBox
            Dim answerText As New Controls.AccessText With {.Text = answer.AnswerText, .TextWrapping = TextWrapping.Wrap}
            checkButton.Content = answerText
            checkButton.HorizontalAlignment = HorizontalAlignment.Stretch
            checkButton.HorizontalContentAlignment = HorizontalAlignment.Stretch

            ' CheckBox.IsChecked binds two-way by default, so selections reach IsSelected without
            ' an explicit mode.
            Dim binding As New Binding With {.Source = answer, .Path = New PropertyPath("IsSelected")}
            checkButton.SetBinding(Controls.CheckBox.IsCheckedProperty, binding)
            Grid.SetRow(checkButton, increment)
            Grid.SetColumn(checkButton, 1)
            grid.Children.Add(checkButton)

            'See if we need a field for free form answer
            If answer.IsFreeForm Then
                Dim freeFormAnswer As TextBox = AddFreeFormQuestionAnswer(answer)
                grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
                increment = increment + 1
                Grid.SetRow(freeFormAnswer, increment)
                Grid.SetColumn(freeFormAnswer, 1)
                grid.Children.Add(freeFormAnswer)
            End If
        Next

        ' The spacer row is added last so it always follows however many answer rows were created.
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = New GridLength(5)})

        Dim questionControl As New Documents.InlineUIContainer With {.Child = grid}
        Paragraph.Inlines.Add(questionControl)

        Return Paragraph
    End Function

    ''' <summary>
    ''' The text is stored on the question's first answer record, so such a question must have at
    ''' least one answer.
    ''' </summary>
    Private Function SetupFreeFormTextQuestion(ByVal Question As QuestionVM) As Paragraph
        Dim Paragraph As New Paragraph
        Dim grid As New Controls.Grid With {.HorizontalAlignment = HorizontalAlignment.Stretch}
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = New GridLength(5)})

        grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(14)})
        grid.ColumnDefinitions.Add(New ColumnDefinition)

        If Question.IsRequired Then
            Dim img As Image = GetRequiredFieldImage()
            Grid.SetRow(img, 0)
            Grid.SetColumn(img, 0)
            grid.Children.Add(img)
        End If

        Dim textBlock As TextBlock = SetQuestion(Question)
        Grid.SetRow(textBlock, 0)
        Grid.SetColumn(textBlock, 1)
        grid.Children.Add(textBlock)

        Dim freeFormAnswer As New TextBox
        Dim binding As New Binding With {.Source = Question.QuestionAnswers(0), .Path = New PropertyPath("FreeFormAnswerText")}
        freeFormAnswer.SetBinding(TextBox.TextProperty, binding)
        freeFormAnswer.TextWrapping = TextWrapping.Wrap
        freeFormAnswer.HorizontalAlignment = HorizontalAlignment.Left
        freeFormAnswer.HorizontalContentAlignment = HorizontalAlignment.Left
        freeFormAnswer.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        freeFormAnswer.MinWidth = 300
        Grid.SetRow(freeFormAnswer, 1)
        Grid.SetColumn(freeFormAnswer, 1)

        grid.Children.Add(freeFormAnswer)

        Dim questionControl As New Documents.InlineUIContainer With {.Child = grid}
        Paragraph.Inlines.Add(questionControl)

        Return Paragraph
    End Function

    ''' <summary>
    ''' The selected item is bound to the question rather than to an answer, so the question holds
    ''' the single chosen answer object.
    ''' </summary>
    Private Function SetupDropDownChoiceQuestion(ByVal Question As QuestionVM) As Paragraph
        Dim Paragraph As New Paragraph
        Dim grid As New Controls.Grid
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = GridLength.Auto})
        grid.RowDefinitions.Add(New RowDefinition() With {.Height = New GridLength(5)})

        grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(14)})
        grid.ColumnDefinitions.Add(New ColumnDefinition)

        If Question.IsRequired Then
            Dim img As Image = GetRequiredFieldImage()
            Grid.SetRow(img, 0)
            Grid.SetColumn(img, 0)
            grid.Children.Add(img)
        End If

        Dim textBlock As TextBlock = SetQuestion(Question)
        Grid.SetRow(textBlock, 0)
        Grid.SetColumn(textBlock, 1)
        grid.Children.Add(textBlock)

        Dim dropDownBox As New TypeAheadComboBox
        dropDownBox.ItemsSource = Question.QuestionAnswers
        dropDownBox.HorizontalAlignment = HorizontalAlignment.Left
        dropDownBox.HorizontalContentAlignment = HorizontalAlignment.Left
        dropDownBox.MinWidth = 130
        ' Items are answer view models, shown by their AnswerText.
        dropDownBox.DisplayMemberPath = "AnswerText"
        Dim binding As New Binding With {.Source = Question, .Path = New PropertyPath("SelectedDropDownAnswer")}
        dropDownBox.SetBinding(Primitives.Selector.SelectedItemProperty, binding)
        Grid.SetRow(dropDownBox, 1)
        Grid.SetColumn(dropDownBox, 1)

        grid.Children.Add(dropDownBox)

        Dim questionControl As New Documents.InlineUIContainer With {.Child = grid}
        Paragraph.Inlines.Add(questionControl)

        Return Paragraph
    End Function

#End Region

#Region "Private functions"

    ''' <summary>
    ''' Width 0 is overridden by MinWidth in WPF layout, so the box renders 300 pixels wide.
    ''' </summary>
    Private Function AddFreeFormQuestionAnswer(ByVal QuestionAnswer As QuestionAnswerVM) As TextBox
        Dim freeFormAnswer As New TextBox
        Dim binding As New Binding With {.Source = QuestionAnswer, .Path = New PropertyPath("FreeFormAnswerText")}
        freeFormAnswer.SetBinding(TextBox.TextProperty, binding)
        freeFormAnswer.TextWrapping = TextWrapping.Wrap
        freeFormAnswer.VerticalAlignment = VerticalAlignment.Top
        freeFormAnswer.HorizontalAlignment = HorizontalAlignment.Left
        freeFormAnswer.HorizontalContentAlignment = HorizontalAlignment.Left
        freeFormAnswer.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        freeFormAnswer.Width = 0
        freeFormAnswer.MinWidth = 300

        Return freeFormAnswer
    End Function

    Private Function SetQuestion(ByVal Question As QuestionVM) As TextBlock
        Dim txt As New TextBlock
        txt.TextWrapping = TextWrapping.Wrap
        txt.TextAlignment = TextAlignment.Justify
        txt.Text = Question.QuestionText

        Return txt
    End Function

    ''' <summary>
    ''' Brings a newly restored child paragraph into view once it has loaded. It then unsubscribes,
    ''' so this runs only the first time.
    ''' </summary>
    Public Sub OnParagraphLoaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim para = TryCast(sender, Paragraph)
        If para IsNot Nothing Then
            para.BringIntoView()
            RemoveHandler para.Loaded, AddressOf OnParagraphLoaded
        End If
    End Sub

    ''' <summary>
    ''' When showing, only direct children are restored from the parked list, and deeper descendants
    ''' stay parked. When hiding, every descendant is parked, however deep.
    ''' </summary>
    Private Sub OnUpdateChildren(ByVal Question As QuestionVM, ByVal ShowChildren As Boolean)
        If ShowChildren Then
            If m_DocumentElements.Count > 0 Then
                ' The parent is found by decoding each block's name back to an ID, using the same
                ' scheme as SetupQuestion.
                Dim Parent As Block = m_FlowDocument.Blocks.Where(Function(_Block) CType(_Block.Name.Substring(8).Replace("_", "-"), Integer) = Question.ID).SingleOrDefault
                Dim ChildQuestions As List(Of Integer) = m_Questions.Where(Function(_Question) _Question.QuestionParentID.Equals(Question.ID)).Select(Function(_Question) _Question.ID).ToList
                'Add in any blocks found in Document Elements
                Dim toRemove As Integer = m_DocumentElements.Count
                ' Walks the parked list from the end, which keeps indices valid while removing.
                ' Inserting each match directly after the parent restores the original order: with
                ' A, B and C parked, C goes in first, then B, then A, giving Parent, A, B, C.
                For i As Integer = 0 To toRemove - 1
                    Dim paragraph As Paragraph = m_DocumentElements.Item(toRemove - 1 - i)
                    If ChildQuestions.Contains(CType(paragraph.Name.Substring(8).Replace("_", "-"), Integer)) Then
                        m_FlowDocument.Blocks.InsertAfter(Parent, paragraph)
                        m_DocumentElements.Remove(paragraph)
                        ' Scrolls the restored question into view once WPF has loaded it.
                        AddHandler paragraph.Loaded, AddressOf OnParagraphLoaded
                    End If
                Next
            End If
        Else
            If m_FlowDocument.Blocks.Count > 0 Then
                m_ChildQuestions = New List(Of Integer)
                ' Fills m_ChildQuestions with every descendant ID, not just the direct children.
                GetAllChildQuestions(Question.ID)
                Dim toRemove As Integer = m_FlowDocument.Blocks.Count

                If m_ChildQuestions.Count > 0 Then
                    ' Fixed insertion point captured before the loop. Walking the blocks from the
                    ' end and inserting each at this same index keeps the parked paragraphs in
                    ' document order.
                    Dim parkAt As Integer = m_DocumentElements.Count
                    For i As Integer = 0 To toRemove - 1
                        Dim paragraph As Paragraph = m_FlowDocument.Blocks(toRemove - 1 - i)
                        If m_ChildQuestions.Contains(CType(paragraph.Name.Substring(8).Replace("_", "-"), Integer)) Then
                            m_FlowDocument.Blocks.Remove(paragraph)
                            m_DocumentElements.Insert(parkAt, paragraph)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new Image is created on each call because an element can have only one parent. Its
    ''' 14-pixel height matches the icon column width.
    ''' </summary>
    Private Function GetRequiredFieldImage() As Image
        Dim requiredField As New Image
        ' A pack URI to an image compiled into the referenced assembly as a resource.
        Dim myResourceLocation As String = "pack://application:,,,/Tormevo.Clinic.View;component/Resources/Images/required.png"
        requiredField.Source = New BitmapImage(New Uri(myResourceLocation, UriKind.RelativeOrAbsolute))
        requiredField.ToolTip = "This is a required field"
        requiredField.VerticalAlignment = VerticalAlignment.Top
        requiredField.HorizontalAlignment = HorizontalAlignment.Right
        requiredField.Height = 14
        Return requiredField
    End Function

    ''' <summary>
    ''' Visits descendants before adding the current level, so grandchildren enter m_ChildQuestions
    ''' ahead of their parents. OnUpdateChildren only tests membership, so this order does not
    ''' matter there.
    ''' </summary>
    Private Sub GetAllChildQuestions(ByVal QuestionID As Integer)
        Dim children As List(Of Integer) = m_Questions.Where(Function(_Question) _Question.QuestionParentID.Equals(QuestionID)).Select(Function(_Question) _Question.ID).ToList
        For Each childID As Integer In children
            GetAllChildQuestions(childID)
        Next
        m_ChildQuestions.AddRange(children)
    End Sub

#End Region

End Class
