Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Data.Linq
Imports GRE_Words.Dictionary.ViewModels

Partial Public Class App
    Inherits Application

    ''' <summary>
    ''' Nothing until the ViewModel getter first reads it. The getter then creates it once and
    ''' reuses it for the app's lifetime.
    ''' </summary>
    Private Shared _viewModel As MainViewModel = Nothing
    ''' <summary>
    ''' Set only in the App constructor. ItemsPage and DetailsPage share this one instance, so a
    ''' list position chosen on ItemsPage points into the same collection DetailsPage reads.
    ''' </summary>
    Private Shared _dicModel As DictionaryViewModel

    ''' <summary>
    ''' A static ViewModel used by the views to bind against.
    ''' </summary>
    ''' <returns>The MainViewModel object.</returns>
    Public Shared ReadOnly Property ViewModel() As MainViewModel
        Get
            ' Delay creation of the view model until necessary
            If _viewModel Is Nothing Then
                _viewModel = New MainViewModel()
            End If

            Return _viewModel
        End Get
    End Property
    ''' <summary>
    ''' Returns the instance built in the constructor. Pages are created only after the App
    ''' constructor has run, so they never see Nothing.
    ''' </summary>
    Public Shared ReadOnly Property DicModel() As DictionaryViewModel
        Get
            Return _dicModel
        End Get
    End Property

    ''' <summary>
    ''' Provides easy access to the root frame of the Phone Application.
    ''' </summary>
    ''' <returns>The root frame of the Phone Application.</returns>
    Public Property RootFrame() As PhoneApplicationFrame

    ' Avoid double-initialization
    Private phoneApplicationInitialized As Boolean = False

    ''' <summary>
    ''' Constructor for the Application object.
    ''' </summary>
    Public Sub New()
        ' Standard Silverlight initialization
        InitializeComponent()

        ' Phone-specific initialization
        InitializePhoneApplication()

        ' Show graphics profiling information while debugging.
        If System.Diagnostics.Debugger.IsAttached Then
            ' Display the current frame rate counters
            Application.Current.Host.Settings.EnableFrameRateCounter = True

            ' Disable the application idle detection by setting the UserIdleDetectionMode property of the
            ' application's PhoneApplicationService object to Disabled.
            ' Caution:- Use this under debug mode only. Application that disables user idle detection will continue to run
            ' and consume battery power when the user is not using the phone.
            PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Disabled
        End If
        'Initialize the local DB
        Dim dbstring As String = "datasource='zargay.sdf'; mode='Read Only';"
        ' Created after InitializePhoneApplication and before any page is navigated to. The
        ' connection string opens the local database in read-only mode, so nothing here writes to
        ' it.
        _dicModel = New DictionaryViewModel(dbstring)

    End Sub

    ' Code to execute when the application is launching (e.g., from Start)
    ' This code will not execute when the application is reactivated
    Private Sub Application_Launching(ByVal sender As Object, ByVal e As LaunchingEventArgs)
    End Sub

    ' Code to execute when the application is activated (brought to foreground)
    ' This code will not execute when the application is first launched
    Private Sub Application_Activated(ByVal sender As Object, ByVal e As ActivatedEventArgs)
        ' Ensure that application state is restored appropriately
        If Not ViewModel.IsDataLoaded Then
            ' On reactivation the shared view model may hold no data. IsDataLoaded is also checked
            ' in MainPage_Loaded, so whichever runs first loads the data and the other skips it.
            ViewModel.LoadDataMain()

        End If
    End Sub

    ' Code to execute when the application is deactivated (sent to background)
    ' This code will not execute when the application is closing
    Private Sub Application_Deactivated(ByVal sender As Object, ByVal e As DeactivatedEventArgs)
    End Sub

    ' Code to execute when the application is closing (e.g., user hit Back)
    ' This code will not execute when the application is deactivated
    Private Sub Application_Closing(ByVal sender As Object, ByVal e As ClosingEventArgs)
    End Sub

    ' Code to execute if a navigation fails
    Private Sub RootFrame_NavigationFailed(ByVal sender As Object, ByVal e As NavigationFailedEventArgs)
        ' Outside the debugger a failed navigation is ignored here.
        If System.Diagnostics.Debugger.IsAttached Then
            ' A navigation has failed; break into the debugger
            System.Diagnostics.Debugger.Break()
        End If
    End Sub

    ' Code to execute on Unhandled Exceptions
    Public Sub Application_UnhandledException(ByVal sender As Object, ByVal e As ApplicationUnhandledExceptionEventArgs) Handles Me.UnhandledException
        ' e.Handled is never set, so outside the debugger the exception still ends the app.
        If System.Diagnostics.Debugger.IsAttached Then
            ' An unhandled exception has occurred; break into the debugger
            System.Diagnostics.Debugger.Break()
        End If
    End Sub

#Region "Phone application initialization"

    ' Do not add any additional code to this method
    Private Sub InitializePhoneApplication()
        ' The flag is set only at the end of this method, so a second call returns before the
        ' frame or its handlers are created again.
        If phoneApplicationInitialized Then
            Return
        End If

        ' Create the frame but don't set it as RootVisual yet; this allows the splash
        ' screen to remain active until the application is ready to render.
        RootFrame = New PhoneApplicationFrame()
        ' This handler fires on the first navigation only and then removes itself. Until it runs,
        ' the splash screen stays visible.
        AddHandler RootFrame.Navigated, AddressOf CompleteInitializePhoneApplication

        ' Handle navigation failures
        AddHandler RootFrame.NavigationFailed, AddressOf RootFrame_NavigationFailed

        phoneApplicationInitialized = True
    End Sub

    ' Do not add any additional code to this method
    Private Sub CompleteInitializePhoneApplication(ByVal sender As Object, ByVal e As NavigationEventArgs)
        ' Set the root visual to allow the application to render
        If RootVisual IsNot RootFrame Then
            ' The splash screen remains until this point.
            RootVisual = RootFrame
        End If

        ' Remove this handler since it is no longer needed
        RemoveHandler RootFrame.Navigated, AddressOf CompleteInitializePhoneApplication
    End Sub

#End Region
End Class
