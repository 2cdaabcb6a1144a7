Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework

''' <summary>
''' TypeAheadComboBox combines the type ahead functionality of a TextBox with the arrow keys and cursor to select functionality of a  Windows ComboBox control.  
''' </summary>
''' <remarks></remarks>
Partial Public Class TypeAheadComboBox
    Inherits ComboBox

#Region " Local variables "

    Private m_TextBox As TextBox
    Private m_Popup As Popup
    Private m_ContentHost As ScrollViewer
    ''' <summary>
    ''' True while the inactive-item filter is applied to Items.
    ''' </summary>
    Private m_LegacySelected As Boolean
    ''' <summary>
    ''' Cached handle for ComboBox.SelectedItemUpdated; Nothing until first needed.
    ''' </summary>
    Private _SelectedItemUpdated As MethodInfo

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes the control and sets the global variables.
    ''' </summary>
    ''' <remarks> 
    '''   - Sets the m_LegacySelected varaible flag to False
    '''   - Sets the IsEditable value to TRUE
    ''' </remarks>
    Public Sub New()
        MyBase.New()
        m_LegacySelected = False
        Me._SelectedItemUpdated = Nothing
        ' The type-ahead handlers work on the editable text box, which the ComboBox template
        ' supplies only when IsEditable is True.
        Me.IsEditable = True
    End Sub

#End Region

#Region " Dependency Properties "

    ''' <summary>
    ''' Identifies the <see cref="DefaultIndex" /> dependency property
    ''' </summary>
    Public Shared ReadOnly DefaultIndexProperty As DependencyProperty = DependencyProperty.Register("DefaultIndex",
                                                                                                    GetType(Integer?),
                                                                                                    GetType(TypeAheadComboBox),
                                                                                                    New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf DefaultIndex_PropertyChanged)))

    ''' <summary>
    ''' Gets or sets the DefaultIndex value. This property determines whether there is a place holder or not. When a number is assigned, the control assumes that it comes with a place holder (an item which value is either an empty string or null)
    ''' </summary>
    ''' <value>The <see cref="Integer?" /> value.</value>
    Public Property DefaultIndex As Integer?
        Get
            Return DirectCast(GetValue(DefaultIndexProperty), Integer?)
        End Get
        Set(ByVal value As Integer?)
            SetValue(DefaultIndexProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A combo box with nothing chosen starts on the item at the new DefaultIndex.
    ''' </summary>
    Private Shared Sub DefaultIndex_PropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim comboBox = TryCast(d, TypeAheadComboBox)
        Dim index = DirectCast(e.NewValue, Integer?)
        If comboBox Is Nothing OrElse Not index.HasValue OrElse comboBox.SelectedIndex >= 0 OrElse index.Value >= comboBox.Items.Count Then Return
        comboBox.SelectedIndex = index.Value
    End Sub

    ''' <summary>
    ''' Identifies the <see cref="LegacyItem" /> dependency property
    ''' </summary>
    Public Shared ReadOnly LegacyItemProperty As DependencyProperty = DependencyProperty.Register("LegacyItem",
                                                                                                  GetType(Object),
                                                                                                  GetType(TypeAheadComboBox),
                                                                                                  New PropertyMetadata(Nothing))
    ''' <summary>
    ''' The item that IsItemActive keeps visible; LegacySelected sets and clears it.
    ''' </summary>
    Public Property LegacyItem As Object
        Get
            Return GetValue(LegacyItemProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(LegacyItemProperty, value)
        End Set
    End Property

    Public Property LegacySelected As Boolean
        Get
            Return m_LegacySelected
        End Get
        Set(ByVal value As Boolean)
            If value = m_LegacySelected Then
                Exit Property
            End If

            'Indicating that we are turning "Selected" parameter from False to TRUE
            If value = True AndAlso IsLoaded = True Then
                ' The flag is set before filtering, so any True assignment made again during the
                ' refresh exits at the equality check above.
                m_LegacySelected = value
                ' The current selection is captured so that IsItemActive keeps it in the list even
                ' when it is inactive.
                LegacyItem = SelectedItem

                ' Refresh applies the predicate to all items now rather than on the next
                ' collection change.
                Items.Filter = AddressOf IsItemActive
                Items.Refresh()
            ElseIf value = True AndAlso Not IsLoaded Then
                ' Before the control is loaded the flag stays False, so the True assignment from
                ' the Loaded handler still applies the filter later.
                LegacyItem = Nothing
            Else
                ' The filter is removed before the flag is cleared, so every item, inactive ones
                ' included, is shown again.
                ClearFilter()
                m_LegacySelected = value
                LegacyItem = Nothing
            End If
        End Set
    End Property

#End Region

#Region " Dependency property event handlers "

    ''' <summary>
    ''' Handles the Loaded event of the control.
    ''' </summary>
    Private Sub TypeAheadComboBox_Loaded(sender As Object, e As EventArgs) Handles Me.Loaded
        LegacySelected = True
    End Sub

    Private Sub TypeAheadComboBox_Unloaded(sender As Object, e As EventArgs) Handles Me.Unloaded
        ' Unloading clears the filter and the kept item; the next Loaded reapplies both.
        LegacySelected = False
    End Sub

    Protected Overrides Sub OnItemsSourceChanged(oldValue As IEnumerable, newValue As IEnumerable)
        MyBase.OnItemsSourceChanged(oldValue, newValue)

        ' Only a selection that survived the new source reapplies the filter; with no selection
        ' the filter state is left as it was.
        If SelectedItem IsNot Nothing Then
            UpdateLegacyItem()

            ' Refreshes the displayed text for the surviving selection.
            OnSelectedItemUpdated()
        End If

    End Sub

    ''' <summary>
    ''' Handles changes to the text selection of the editable text box.
    ''' </summary>
    Private Sub OnItemSelectionChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim CursorLocation As Rect

        CursorLocation = m_TextBox.GetRectFromCharacterIndex(0)

        ' An empty rectangle means the text box has no layout yet, so there is nothing to scroll
        ' to.
        If CursorLocation.IsEmpty = True Then
            Exit Sub
        End If

        If CursorLocation.Left.IsRealNumber Then
            m_TextBox.ScrollToHorizontalOffset(CursorLocation.Left)
        End If
    End Sub

    Private Sub TypeAheadComboBox_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' A new data context drops the filter and the kept item of the previous one; the next
        ' focus or selection captures a new item.
        LegacySelected = False
    End Sub

    Private Sub TypeAheadComboBox_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Try
            ' Only plain Shift+Tab is let through untouched, so reverse focus navigation is not
            ' disturbed.
            If Keyboard.Modifiers = ModifierKeys.Shift AndAlso Keyboard.IsKeyDown(Key.Tab) Then
                Exit Sub
            End If

            Dim c As KeyConverter
            Dim Entry As String
            Dim TextBoxSearchString As String

            c = New KeyConverter
            Entry = c.ConvertToString(e.Key)

            'The keyboard returns some type of key code from the ConvertToString function, the most obvious ones (OemXxx) are handled first.  The DOTNET classes are always
            'pretty good about converting the OS key codes into some sort of friendly translated text that we can use/display.  In this case a "OemTilde" returns "Console Keyboard Virtual
            'Keycode: 192."  Which isn't what I want.

            'Fix the default values here.  The pattern is that the friendly expression is the rightmost character of the KeyCode.  In this case the ConvertToString
            'method adds some generic text that I want to get rid of.
            If e.Key >= Key.NumPad0 And e.Key <= Key.NumPad9 Then
                ' Number pad keys convert to names such as "NumPad7"; the last character is the
                ' digit.
                Entry = Right(Entry, 1)
            ElseIf Entry.Length <> 1 Then
                ' Multi-character names such as "OemComma" or "Space" are mapped to their printed
                ' character. Unmapped keys give an empty string and open no drop-down.
                Entry = ConvertSpecialCharacter(e)
            End If

            If Entry.Length = 1 AndAlso m_TextBox IsNot Nothing Then
                'Any other character triggers the dropdown, but only one character at a time.  This will prevent the user from being able to paste into the control.
                If m_Popup Is Nothing = False Then
                    m_Popup.IsOpen = True
                End If
                'I need to filter out known "Special Keyboard Functions" that will see the wrong string value.
                TextBoxSearchString = Left(m_TextBox.Text, m_TextBox.SelectionStart) & Entry
            End If

            If Keyboard.Modifiers = ModifierKeys.Control AndAlso (e.Key = Key.A Or e.Key = Key.C) Then
                Dim Editbox As TextBox

                ' Copying goes through the template part PART_ReadOnlyTextBox. A template without
                ' it makes Ctrl+A and Ctrl+C do nothing here.
                Editbox = CType(Me.Template.FindName("PART_ReadOnlyTextBox", Me), TextBox)

                If Editbox Is Nothing = False Then
                    If e.Key = Key.A Then
                        Editbox.SelectAll()
                        Clipboard.SetText(Editbox.Text)
                    Else
                        Clipboard.SetText(Editbox.SelectedText)
                    End If
                End If
            End If


        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Handles the event of SelectedItem getting focus using the <see cref="GotFocus"/> event.
    ''' </summary>
    ''' <remarks> 
    '''   - Sets the LegacySelected varaible flag to True
    ''' </remarks>
    Private Sub TypeAheadComboBox_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        ' Focus reapplies the filter, capturing the current selection first.
        LegacySelected = True
    End Sub

    ''' <summary>
    ''' Handles the SelectionChanged event of the control.
    ''' </summary>
    Private Sub TypeAheadComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Me.SelectionChanged
        ' A cleared selection leaves the filter as it is.
        If SelectedItem Is Nothing Then
            Exit Sub
        End If

        LegacySelected = True
    End Sub

    Private Sub TypeAheadComboBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
        Try
            'Watch for and clear out bad selections.
            If SelectedItem Is Nothing And m_TextBox Is Nothing = False Then
                ' Typed text that matched no item is cleared, so no text stays without a
                ' selection.
                m_TextBox.Text = Nothing
            End If

            'This solves the issue with GPM pages in which all fields are empty and the user clicks on Next without selecting anything from the dropdown list.
            If DefaultIndex IsNot Nothing Then
                ' The first item is used only when the text is empty and the list has items, and
                ' only if it passes IsItemActive.
                If Text = String.Empty AndAlso Items IsNot Nothing AndAlso Items.Count > 0 Then
                    Dim Item As Object, itemText As String
                    Item = Me.Items(0)
                    If IsItemActive(Item) = True Then

                        Dim displayProperty As PropertyInfo
                        ' GetProperty takes a single property name, so an empty or dotted
                        ' DisplayMemberPath falls back to ToString.
                        displayProperty = Item.GetType.GetProperty(DisplayMemberPath)

                        If displayProperty Is Nothing = False Then
                            ' A null property value throws here, and the Catch leaves the text
                            ' unchanged.
                            itemText = (displayProperty.GetValue(Item, Nothing)).ToString
                        Else
                            'I had an issue with my dropdown list not binding properly to the DisplayMemberPath (although the IntelliSense allowed me to use it).  In this case
                            'I was getting it wrong.  I ended up just using the ToString display value...
                            itemText = Item.ToString
                        End If

                        'Overrides the text in the control and sets the selected item to Item1 once focus is lost on the control if in the lookup is empty.
                        Me.Text = itemText
                        SelectedItem = Items(SelectedIndex)

                    End If
                End If

            End If

        Catch

        End Try

    End Sub

#End Region

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' Either part may be missing from a custom template, so each use checks for Nothing.
        m_TextBox = CType(Me.Template.FindName("PART_EditableTextBox", Me), TextBox)
        m_Popup = CType(Me.Template.FindName("PART_Popup", Me), Popup)

        If m_TextBox Is Nothing = False Then
            m_TextBox.ScrollToHorizontalOffset(m_TextBox.GetRectFromCharacterIndex(0).Left)
            AddHandler m_TextBox.SelectionChanged, AddressOf Me.OnItemSelectionChanged
        End If
    End Sub

    Private Function ValidatePropertyThroughReflection(ByVal obj As Object, ParamArray PropertyNames() As String) As Boolean?
        'Parameterized array to handle the presence or, the absence, of a property name. This function tries to find any of the properties specified in the parameters list. 
        'As soon as the first instance of one of those properties is found, its value is returned to the calling function
        Dim Results As Boolean? = True

        ' Names are tried in order and the first property found wins, so IsActive takes precedence
        ' over IsEnabled. With no match the result stays True, not Nothing.
        For Each PropertyName In PropertyNames
            Dim PropertyInfo As PropertyInfo

            PropertyInfo = obj.GetType().GetProperty(PropertyName)

            If PropertyInfo IsNot Nothing Then
                ' A found property holding Nothing returns Nothing; a property of any type other
                ' than Boolean throws InvalidCastException.
                Results = DirectCast(PropertyInfo.GetValue(obj, Nothing), Boolean?)
                Exit For
            End If
        Next

        Return Results
    End Function

    Private Sub UpdateLegacyItem()
        'Handles a potential issue with the OnItemSource Changed event not properly binding SelectedItem to the object referenced on the holding property.
        If m_LegacySelected = False AndAlso SelectedItem Is Nothing = False Then
            Me.LegacyItem = Me.SelectedItem
            ' With a SelectedValuePath the value is the item's path value, which the selection already gives.
            If String.IsNullOrEmpty(SelectedValuePath) Then Me.SelectedValue = Me.SelectedItem
            LegacySelected = True
        End If
    End Sub

    ''' <summary>
    ''' The character pairs follow the US keyboard layout; other layouts print different characters
    ''' for the same Oem keys. Keys not listed return an empty string.
    ''' </summary>
    Private Function ConvertSpecialCharacter(e As KeyEventArgs) As String
        'This little routine is to help find and return any other characters from the key that was pressed.
        Dim EntryText As String = String.Empty

        ' Exact comparison: Shift combined with Control or Alt takes the unshifted branch.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            Select Case e.Key
                Case Key.Oem3 '`
                    EntryText = "~"
                Case Key.D1
                    EntryText = "!"
                Case Key.D2
                    EntryText = "@"
                Case Key.D3
                    EntryText = "#"
                Case Key.D4
                    EntryText = "$"
                Case Key.D5
                    EntryText = "%"
                Case Key.D6
                    EntryText = "^"
                Case Key.D7
                    EntryText = "&"
                Case Key.D8
                    EntryText = "*"
                Case Key.D9
                    EntryText = "("
                Case Key.D0
                    EntryText = ")"
                Case Key.OemMinus '-
                    EntryText = "_"
                Case Key.OemPlus '=
                    EntryText = "+"
                Case Key.Oem4 'bracket open [
                    EntryText = "{"
                Case Key.Oem6 'bracket close ]
                    EntryText = "}"
                Case Key.Oem5 ' pipe \
                    EntryText = "|"
                Case Key.Oem1
                    EntryText = ":"
                Case Key.Oem7
                    EntryText = """"
                Case Key.OemComma
                    EntryText = "<"
                Case Key.OemPeriod
                    EntryText = ">"
                Case Key.Oem2
                    EntryText = "?"
                Case Key.AbntC1
                Case Key.AbntC2
            End Select
        Else
            Select Case e.Key
                Case Key.Oem3 '`
                    EntryText = "`"
                Case Key.OemMinus '-
                    EntryText = "-"
                Case Key.OemPlus '  +=
                    EntryText = "="
                Case Key.Oem4 'bracket open [
                    EntryText = "["
                Case Key.Oem6 'bracket close ]
                    EntryText = "]"
                Case Key.Oem5 ' pipe |
                    EntryText = "\"
                Case Key.Oem1 ';
                    EntryText = ";"
                Case Key.Oem7
                    EntryText = "'"
                Case Key.OemComma ',
                    EntryText = ","
                Case Key.OemPeriod
                    EntryText = "."
                Case Key.Oem2 '/
                    EntryText = "/"
                Case Key.Space
                    EntryText = " "
                Case Key.Divide '/
                    EntryText = "/"
                Case Key.Multiply '*
                    EntryText = "*"
                Case Key.Subtract '-
                    EntryText = "-"
                Case Key.Add '+
                    EntryText = "+"
                Case Key.Decimal '.
                    EntryText = "."
                Case Key.Separator
                Case Key.AbntC1
                Case Key.AbntC2
            End Select

        End If

        Return EntryText
    End Function

    ''' <summary>
    ''' Filter predicate for Items; Nothing is never shown.
    ''' </summary>
    Private Function IsItemActive(obj As Object) As Boolean

        If obj Is Nothing Then
            Return False
        End If

        ' The kept item and the current selection always pass, so an inactive choice that is
        ' already chosen stays visible.
        If obj.Equals(Me.LegacyItem) Then
            Return True
        End If

        If obj.Equals(Me.SelectedItem) Then
            Return True
        End If

        If TypeOf obj Is ViewModel.Lookup.LookupBase Then

            Dim passedItem = CType(obj, LookupBase)

            'If the currently selected item is not IS inherited from "LookUpBase" then check only for a positive "IsActive" value.
            If TypeOf SelectedItem IsNot LookupBase Then
                Return passedItem.IsActive
            End If

            Return (passedItem.IsActive)
        Else

            'Performs the call to the internal ValidatePropertyThroughReflection function in order see if there are any properties in the list below. It returns the value in the first 
            'Property that exists in the object being passed to this function.
            Dim result = ValidatePropertyThroughReflection(obj, "IsActive", "IsEnabled")

            If result IsNot Nothing Then
                Return result
            Else
                'Return True if any other properties or properties objects don't have the properties listed above. The ViewModels and Model ModelObjects always have at least either
                'one of those properties.  They always have the IsActive property object and some of them have the IsEnabled property object as well.
                Return True
            End If
        End If

    End Function
    Private Sub ClearFilter()
        Items.Filter = Nothing
        ' The refresh makes the view re-evaluate every item now that no filter is set.
        Items.Refresh()
    End Sub

    Protected Sub OnSelectedItemUpdated()

        ' Runs only in edit mode with a DisplayMemberPath set.
        If (Me.IsEditable = True AndAlso Not String.IsNullOrWhiteSpace(Me.DisplayMemberPath) = True) Then
            'Used to show users the results of updating the text property while the combobox is in edit mode
            'The best use of this facility is when performing a case sensitive search
            'In other words, setting the Text property while in Edit mode changes the contents of the SelectedItem property in edit mode 

            If Me._SelectedItemUpdated Is Nothing Then
                ' SelectedItemUpdated is a non-public ComboBox method. The lookup is cached, and
                ' if it is not found or throws, the text is simply not refreshed.
                Me._SelectedItemUpdated = GetType(ComboBox).GetMethod("SelectedItemUpdated", BindingFlags.Instance Or BindingFlags.NonPublic)
            End If

            If Me._SelectedItemUpdated IsNot Nothing Then
                Try
                    Me._SelectedItemUpdated.Invoke(Me, Nothing)
                Catch
                End Try
            End If

        End If

    End Sub

End Class
