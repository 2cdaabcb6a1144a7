Imports Tormevo.ProxyService
Imports Tormevo.ProxyService.FacadeProxy

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Keeps the settings of each communication type: subject, profile name pattern, flags, start
    ''' date and months. Choosing a type shows its saved settings.
    ''' </summary>
    Public Class ManageCommunicationTypesVM
        Inherits CommunicationScreenBase

#Region "Fields"
        ''' <summary>
        ''' The records of this entity are keyed by the field Code, which FindSaved searches on.
        ''' </summary>
        Private Const Entity As String = "CommunicationType"
        ''' <summary>
        ''' The grid shows these six of the nine fields that Save writes; ByReceiver,
        ''' RequiresCustomControls and HasExpectedFormTemplate appear only in the form.
        ''' </summary>
        Private Shared ReadOnly Columns As String() = {"Code", "ShortSubject", "ProfileNameReplacementPattern", "IsMilestone", "StartDate", "Months"}
        ''' <summary>
        ''' This backing field exists so that the setter can load the saved settings each time a
        ''' type is chosen.
        ''' </summary>
        Private m_SelectedCommunicationTypeItem As Object
#End Region

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(facade As DataFacadeProxy)
            MyBase.New(facade)
            CommunicationTypes = ListOf("CommunicationType")
            ' The command always runs; Save checks the input itself.
            CommunicationTypesResults = New SearchResults(New RelayCommand(AddressOf Save), "Save")
            ' Filling the grid here makes every saved type show from the start.
            LoadResults(Entity, CommunicationTypesResults, Columns)
        End Sub

#Region "Properties"
        Public ReadOnly Property ShortSubjectText As String = "Short Subject"
        Public ReadOnly Property ProfileNameReplacementPatternText As String = "Profile Name Pattern"
        ''' <summary>
        ''' The braces here are literal text shown to the user, not format placeholders.
        ''' </summary>
        Public ReadOnly Property InfoText As String = "The pattern may name {FirstName} and {LastName}."
        Public ReadOnly Property ByReceiverText As String = "By Receiver"
        Public ReadOnly Property RequiresCustomControlsText As String = "Custom Controls"
        ''' <summary>
        ''' This is the label of the IsMilestoneText flag, which Save writes under the field
        ''' IsMilestone.
        ''' </summary>
        Public ReadOnly Property IsMILestoneTextText As String = "Milestone"
        Public ReadOnly Property HasExpectedFormTemplateText As String = "Expected Form"

        Public ReadOnly Property CommunicationTypes As List(Of CommunicationListItem)
        Public Property ShortSubject As String
        Public Property ProfileNameReplacementPattern As String
        Public Property ByReceiver As Boolean
        Public Property RequiresCustomControls As Boolean
        Public Property IsMilestoneText As Boolean
        Public Property HasExpectedFormTemplate As Boolean
        ''' <summary>
        ''' The start date and months are kept as text and are checked only in Save.
        ''' </summary>
        Public Property StartDate As String
        Public Property Months As String

        ''' <summary>The type being kept; choosing one shows its saved settings.</summary>
        Public Property SelectedCommunicationTypeItem As Object
            Get
                Return m_SelectedCommunicationTypeItem
            End Get
            Set(value As Object)
                ' Every form field is overwritten on each choice, so unsaved edits to the type
                ' chosen before are lost. A Nothing choice gives a Nothing code, which FindSaved
                ' turns into no record.
                m_SelectedCommunicationTypeItem = value
                ShowSaved(FindSaved(ChosenCode(value)))
            End Set
        End Property

        ''' <summary>The saved types and the save command.</summary>
        Public ReadOnly Property CommunicationTypesResults As SearchResults
#End Region

#Region "Methods"
        ''' <summary>
        ''' Saves the settings of the chosen type, when the start date is a date and the months a
        ''' whole number from 0 to 99 (both may be left empty).
        ''' </summary>
        Public Sub Save(parameter As Object)
            ' All of this method's problems are recorded under this one key, so a single clear
            ' removes the previous message.
            ClearValidationErrors("CommunicationType")
            Dim typeCode As String = ChosenCode(SelectedCommunicationTypeItem)
            Dim start As Date
            Dim monthCount As Integer
            Dim problem As String = Nothing
            ' The checks run in order and only the first problem is reported; for example, with no
            ' type chosen, a bad start date is not mentioned.
            If typeCode Is Nothing Then
                problem = "Choose a communication type."
            ElseIf Not String.IsNullOrWhiteSpace(StartDate) AndAlso Not Date.TryParse(StartDate, start) Then
                problem = "The start date is not a date."
            ElseIf Not String.IsNullOrWhiteSpace(Months) AndAlso Not (Integer.TryParse(Months, monthCount) AndAlso monthCount >= 0 AndAlso monthCount <= 99) Then
                problem = "Months must be a whole number from 0 to 99."
            End If
            If problem IsNot Nothing Then
                AddValidationError("CommunicationType", New ArgumentException(problem))
                Return
            End If
            ' Reusing the saved record of this code updates it instead of adding a duplicate type.
            Dim record As DataRecord = If(FindSaved(typeCode), New DataRecord())
            record("Code") = typeCode
            record("ShortSubject") = ShortSubject
            record("ProfileNameReplacementPattern") = ProfileNameReplacementPattern
            ' Each flag is stored as the text "True" or "False", which ShowSaved reads back by
            ' comparing with "True".
            record("ByReceiver") = ByReceiver.ToString()
            record("RequiresCustomControls") = RequiresCustomControls.ToString()
            record("IsMilestone") = IsMilestoneText.ToString()
            record("HasExpectedFormTemplate") = HasExpectedFormTemplate.ToString()
            ' The start date and months are saved as typed, not as the parsed values, so the
            ' stored text keeps the user's format.
            record("StartDate") = StartDate
            record("Months") = Months
            SaveAndShow(Entity, record, "The communication type is saved.", CommunicationTypesResults, Columns)
        End Sub

        Private Function FindSaved(typeCode As String) As DataRecord
            ' With no type chosen there is nothing to look up.
            If typeCode Is Nothing Then Return Nothing
            Return FindFirst(Entity, New Dictionary(Of String, String) From {{"Code", typeCode}})
        End Function

        Private Sub ShowSaved(record As DataRecord)
            ' A missing record is replaced by an empty one, so every field is still reassigned and
            ' none keeps the values of the type shown before.
            If record Is Nothing Then record = New DataRecord()
            ShortSubject = record("ShortSubject")
            ProfileNameReplacementPattern = record("ProfileNameReplacementPattern")
            ' A flag reads as True only for the exact text "True"; any other value, including
            ' none, reads as False.
            ByReceiver = record("ByReceiver") = "True"
            RequiresCustomControls = record("RequiresCustomControls") = "True"
            IsMilestoneText = record("IsMilestone") = "True"
            HasExpectedFormTemplate = record("HasExpectedFormTemplate") = "True"
            StartDate = record("StartDate")
            Months = record("Months")
            ' These properties are auto-properties that raise no notification of their own, so a
            ' single call with no name tells the bindings that every property changed.
            RaisePropertyChanged()
        End Sub
#End Region

    End Class

End Namespace
