Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Documents

''' <summary>
''' One instance is kept per element in the StartSpin attached property. Creating it adds the
''' spinner adorner, and clearing StartSpin removes it.
''' </summary>
Public NotInheritable Class WaitSpinner

#Region " Constructor "

    ''' <summary>
    ''' The element needs an adorner layer above it; otherwise nothing is shown.
    ''' </summary>
    Public Sub New(ByVal passedControl As FrameworkElement)
        'The control is automatically instantiated when the Dependency Properties in the class are expanded.
        m_Control = passedControl

        'Always initialize the spinner.
        StartSpinner(m_Control, True)
    End Sub

#End Region

#Region " Local variables "

    Private m_Control As FrameworkElement

#End Region

#Region " AttachedDependency Properties "

    Public Shared ReadOnly SpinnerImageUrlProperty As DependencyProperty = DependencyProperty.RegisterAttached("SpinnerImageUrl",
                                                                                        GetType(Uri),
                                                                                        GetType(WaitSpinner),
                                                                                        New FrameworkPropertyMetadata(Nothing))

    Public Shared Function GetSpinnerImageUrl(ByVal element As DependencyObject) As Uri
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CType(element.GetValue(SpinnerImageUrlProperty), Uri)
    End Function

    Public Shared Sub SetSpinnerImageUrl(element As DependencyObject, value As Uri)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(SpinnerImageUrlProperty, value)
    End Sub

    ''' <summary>
    ''' Pack URI into this assembly's resources; the image must be built as a Resource or the
    ''' decoder fails to open it.
    ''' </summary>
    Private Shared ReadOnly DefaultUrl As String = "pack://application:,,,/Tormevo.Clinic.View;component/Resources/Images/animated-spinner.gif"

    ''' <summary>
    ''' Shown under the image when the element sets no SpinnerText.
    ''' </summary>
    Public Shared ReadOnly SpinnerTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("SpinnerText",
                                                                                           GetType(String),
                                                                                           GetType(WaitSpinner),
                                                                                           New FrameworkPropertyMetadata("LOADING..."))

    Public Shared Function GetSpinnerText(ByVal element As DependencyObject) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CType(element.GetValue(SpinnerTextProperty), String)
    End Function

    Public Shared Sub SetSpinnerText(element As DependencyObject, value As String)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(SpinnerTextProperty, value)
    End Sub

    Public Shared ReadOnly StartSpinProperty As DependencyProperty = DependencyProperty.RegisterAttached("StartSpin",
                                                                                      GetType(WaitSpinner),
                                                                                      GetType(WaitSpinner),
                                                                                      New UIPropertyMetadata(Nothing, AddressOf OnStartSpinChanged))

    Public Shared Function GetStartSpin(element As DependencyObject) As WaitSpinner
        Return TryCast(element.GetValue(StartSpinProperty), WaitSpinner)
    End Function

    Public Shared Sub SetStartSpin(element As DependencyObject, value As WaitSpinner)
        element.SetValue(StartSpinProperty, value)
    End Sub

    Public Shared Sub OnStartSpinChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim passedElement = CType(sender, FrameworkElement)

        If passedElement Is Nothing Then
            Exit Sub
        End If

        ' Only clearing the value removes the adorner; a new instance has already added its own in
        ' its constructor.
        If e.NewValue Is Nothing Then
            StartSpinner(passedElement, False)
        End If
    End Sub

    Public Shared ReadOnly IsSpinningProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsSpinning",
                                                                                     GetType(Boolean),
                                                                                     GetType(WaitSpinner),
                                                                                     New UIPropertyMetadata(False, AddressOf OnIsSpinningStateChanged))

    Public Shared Function GetIsSpinning(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(IsSpinningProperty), Boolean)
    End Function

    Public Shared Sub SetIsSpinning(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(IsSpinningProperty, value)
    End Sub

    Private Shared Sub OnIsSpinningStateChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim passedElement = CType(sender, FrameworkElement)

        If passedElement Is Nothing Then
            Exit Sub
        End If

        If passedElement.IsLoaded = False Then
            'In some cases the the caller fires the PropertyChangedCallback even before the control has initialized or loaded.
            'When this happens, the current call stack will fail when it trying to get the control ActualHeight property. When the
            'control is not loaded yet, the call ActualHeight throws a NullExceptio. In this case, the WaitSpinner attempts to 
            'wait for the control to finish initialization before setting this property into motion.

            If CType(e.NewValue, Boolean) Then
                ' The handler stays attached after it runs, so each later Loaded rebuilds the
                ' spinner from the current IsSpinning value.
                AddHandler passedElement.Loaded, AddressOf ControlLoaded
            Else
                ' Removal works because delegates to the same Shared method compare equal.
                RemoveHandler passedElement.Loaded, AddressOf ControlLoaded
            End If
        Else
            If CType(e.NewValue, Boolean) Then
                passedElement.SetValue(StartSpinProperty, New WaitSpinner(passedElement))
            Else
                ' Setting Nothing runs OnStartSpinChanged, which removes the adorner.
                passedElement.SetValue(StartSpinProperty, Nothing)
            End If
        End If

    End Sub

    Private Shared Sub ControlLoaded(sender As Object, e As RoutedEventArgs)
        Dim passedElement = CType(sender, FrameworkElement)

        If passedElement Is Nothing Then
            Exit Sub
        End If

        'Instantiate a new WaitSpinner object
        passedElement.SetValue(StartSpinProperty, New WaitSpinner(passedElement))

        ' The constructor above has already added an adorner. This call removes it and adds one
        ' back only if IsSpinning is still True.
        Dim spinningState = CType(passedElement.GetValue(IsSpinningProperty), Boolean)

        StartSpinner(passedElement, spinningState)

    End Sub

    Private Shared Sub StartSpinner(passedControl As FrameworkElement, showSpinner As Boolean)
        If passedControl Is Nothing Then
            Exit Sub
        End If

        'Obtain the instance of the AdornerLayer from which we can find custom Adorners
        Dim adornerLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(passedControl)

        'if the adornerLayer is null just exit
        If adornerLayer Is Nothing Then
            Exit Sub
        End If

        'Usually only 1 adorner is added to the adornerlayer by the library. 
        Dim passedAdornerList = adornerLayer.GetAdorners(passedControl)

        If passedAdornerList IsNot Nothing Then
            'Find all Adorners in the AdornerLayer and remove any custom WaitAdorner
            For i = 0 To passedAdornerList.Length - 1
                'We will be removing ALL custom adorners added to this layer
                'Futurue versions of this attached property may want to add additional flags so that
                'not all adorners in the adornerlayer are removed
                Dim existingGraphic As WaitSpinnerGraphic = DataGridHelper.GetVisualChild(Of WaitSpinnerGraphic)(adornerLayer)
                If existingGraphic IsNot Nothing Then
                    adornerLayer.Remove(passedAdornerList(i))
                End If
            Next
        End If

        Dim visibleArea = passedControl.GetVisibleArea()

        If showSpinner Then
            ' Add the Wait Spinner Adorner
            Dim spinnerGraphic = New WaitSpinnerGraphic()
            Dim widthBinding As System.Windows.Data.Binding
            Dim heightBinding As System.Windows.Data.Binding

            Dim myspinnerImageUri As Uri

            'Bind it's width and height properties to the control's actualwidth min 16 and actual height min 16
            widthBinding = New System.Windows.Data.Binding
            With widthBinding
                'Bind this property on the adorner to the width of the visible area of the CONTROL
                .Mode = BindingMode.OneWay
                .Source = visibleArea
                .Path = New PropertyPath("Width")
            End With

            spinnerGraphic.SetBinding(FrameworkElement.WidthProperty, widthBinding)

            'Bind it's width and height properties to the control's actualwidth min 16 and actual height min 16
            heightBinding = New System.Windows.Data.Binding
            With heightBinding
                'Bind this property on the adorner to the height of the visible area of the CONTROL
                .Mode = BindingMode.OneWay
                .Source = visibleArea
                .Path = New PropertyPath("Height")
            End With

            spinnerGraphic.SetBinding(FrameworkElement.HeightProperty, heightBinding)

            'Although the WaitSpinnerGraphic control may already be configured to display a certain style and set of contents, we
            'give the developer the option to urither configure what the control displays in terms of style. This is done by
            'reading the custom attachedProperties placedon the control. If they exist the images and text gets retrieved and set on the  WaitSpinnerGraphic control. 
            'If they don't exist then the default setting defined in the WaitSpinnerGraphic is left as is...
            myspinnerImageUri = TryCast(passedControl.GetValue(SpinnerImageUrlProperty), Uri)

            If myspinnerImageUri Is Nothing Then
                ' An element without SpinnerImageUrl uses the built-in image.
                myspinnerImageUri = New Uri(DefaultUrl)
            End If

            Dim spText As String = CType(passedControl.GetValue(SpinnerTextProperty), String)

            'Create the image the image and textblock sources on the WaitSpinnerGraphic control
            SetSpinnerImage(spinnerGraphic, myspinnerImageUri)
            SetSpinnerLabelText(spinnerGraphic, spText)

            'Create a new instance of the FrameworkElementAdorner
            'Pass by reference the passedcontrol( of type FrameworkElemnt) and the adorner (also heraiting from FrameworkElement) to the custom adorner class.
            Dim fwAdorner = New FrameworkElementAdorner(spinnerGraphic, passedControl)
            ' Clipping keeps the overlay inside the control's bounds.
            fwAdorner.ClipToBounds = True
            'Add the adorner; repeat process for each child
            adornerLayer.Add(fwAdorner)

        End If

    End Sub

    Public Shared Sub SetSpinnerImage(spinnerControl As WaitSpinnerGraphic, spinnerGraphicUri As Uri)
        ' Update the image host below in order to both properly display each frame of the animated spinner image and to display the animated spinner throughout the lifetime of the Window.
        ' Note: The Spinner Image URI defaults to DefaultUrl if a valid spinner Graphic URI does not exist...
        If spinnerControl Is Nothing Then
            Exit Sub
        End If

        'Get a reference to the user control
        Dim imageControl As GifImage = TryCast(spinnerControl.FindName("GifImageHost"), GifImage)

        If spinnerGraphicUri IsNot Nothing Then
            ' Opening the decoder reads the image immediately, so a bad URI throws from here to
            ' the caller.
            imageControl.GifDecoder = New GifBitmapDecoder(spinnerGraphicUri, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)

            'The number of frames is acquired from the GIFDecoder.
            Dim frameCount = imageControl.GifDecoder.Frames.Count

            ' Each frame lasts a tenth of a second. For example, 25 frames give 2 seconds plus 500
            ' ms, so one cycle takes 2.5 s.
            imageControl.Animation = New Int32Animation(0, frameCount - 1, New Duration(New TimeSpan(0,
                                                                                                    0,
                                                                                                    0,
                                                                                                    (frameCount \ 10),
                                                                                                    CInt(((frameCount / 10) - (frameCount \ 10)) * 1000))))
            imageControl.Animation.RepeatBehavior = RepeatBehavior.Forever
            ' The first frame is shown at once, before the animation moves the index.
            imageControl.Source = imageControl.GifDecoder.Frames(0)
        End If

    End Sub

    Public Shared Sub SetSpinnerLabelText(spinnerControl As WaitSpinnerGraphic, ByVal spText As String)
        If spinnerControl Is Nothing Then
            Exit Sub
        End If

        ' A graphic without SpinnerLabel keeps its default text.
        Dim label As Label = TryCast(spinnerControl.FindName("SpinnerLabel"), Label)

        If label IsNot Nothing Then
            label.Content = spText
        End If
    End Sub

#End Region

End Class
