' Stand-in for the Windows Phone 7.1 platform (Microsoft.Phone: pages, the frame, the application service and the
' app bar): the members the app and its XAML use.
Imports System.Windows
Imports System.Windows.Navigation

Namespace Microsoft.Phone.Controls

    Public Class PhoneApplicationPage
        Inherits FrameworkElement
        Public ReadOnly Property NavigationContext As New NavigationContext()
        ' The frame that shows the page navigates for it.
        Public Property NavigationService As PhoneApplicationFrame
        Public Property ApplicationBar As Shell.ApplicationBar

        Protected Friend Overridable Sub OnNavigatedTo(e As NavigationEventArgs)
        End Sub

        Protected Friend Overridable Sub OnNavigatedFrom(e As NavigationEventArgs)
        End Sub
    End Class

    ' Navigates to "/X.xaml?key=value": makes the page whose XAML is X.xaml and keeps the pages before it for GoBack.
    Public Class PhoneApplicationFrame
        Inherits FrameworkElement
        ' The frame the app made, which the phone navigates to the start page.
        Friend Shared Made As PhoneApplicationFrame
        Private ReadOnly pages As New Stack(Of PhoneApplicationPage)
        ' The address of each page on the stack, which the phone keeps when it tombstones the app.
        Friend ReadOnly Sources As New Stack(Of Uri)
        Public Event Navigated As EventHandler(Of NavigationEventArgs)
        Public Event NavigationFailed As EventHandler(Of NavigationFailedEventArgs)

        Public Sub New()
            Made = Me
        End Sub

        Public ReadOnly Property Content As PhoneApplicationPage
            Get
                ' With no page yet Peek throws, where the phone's frame gives null for Content.
                Return pages.Peek()
            End Get
        End Property

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return pages.Count > 1
            End Get
        End Property

        ''' <summary>
        ''' Navigates at once: Navigated, OnNavigatedTo and Loaded have run before this returns,
        ''' where the phone's frame navigates asynchronously.
        ''' </summary>
        Public Function Navigate(source As Uri) As Boolean
            Dim page = Make(source)
            If page Is Nothing Then Return False
            If pages.Count > 0 Then pages.Peek()?.OnNavigatedFrom(New NavigationEventArgs())
            pages.Push(page)
            Sources.Push(source)
            Show()
            Return True
        End Function

        Public Sub GoBack()
            pages.Pop().OnNavigatedFrom(New NavigationEventArgs())
            Sources.Pop()
            If pages.Peek() Is Nothing Then
                pages.Pop()
                pages.Push(Make(Sources.Peek()))
            End If
            Show()
        End Sub

        ' Resumed after tombstoning: shows the last of the pages the app had, and makes each of the others when Back
        ' reaches it.
        Friend Sub Restore(addresses As Uri())
            For Each address In addresses.SkipLast(1)
                pages.Push(Nothing)
                Sources.Push(address)
            Next
            Navigate(addresses.Last())
        End Sub

        Private Function Make(source As Uri) As PhoneApplicationPage
            Dim parts = source.OriginalString.Split("?"c)
            Dim type = XamlLoader.ClassOf(Application.Current.GetType().Assembly, parts(0).TrimStart("/"c))
            If type Is Nothing Then
                RaiseEvent NavigationFailed(Me, New NavigationFailedEventArgs())
                Return Nothing
            End If
            Dim page = CType(Activator.CreateInstance(type), PhoneApplicationPage)
            page.NavigationService = Me
            For Each pair In parts.Skip(1).SelectMany(Function(query) query.Split("&"c)).Select(Function(p) p.Split("="c, 2))
                page.NavigationContext.QueryString(pair(0)) = pair(1)
            Next
            Return page
        End Function

        Private Sub Show()
            Dim e As New NavigationEventArgs()
            RaiseEvent Navigated(Me, e)
            Content.OnNavigatedTo(e)
            Content.RaiseLoaded()
        End Sub
    End Class
End Namespace

Namespace Microsoft.Phone.Shell

    Public Enum IdleDetectionMode
        Enabled
        Disabled
    End Enum

    Public Class PhoneApplicationService
        Public Shared Property Current As PhoneApplicationService
        Public ReadOnly Property State As New Dictionary(Of String, Object)
        Public Property UserIdleDetectionMode As IdleDetectionMode
        Public Event Launching As EventHandler(Of LaunchingEventArgs)
        Public Event Activated As EventHandler(Of ActivatedEventArgs)
        Public Event Deactivated As EventHandler(Of DeactivatedEventArgs)
        Public Event Closing As EventHandler(Of ClosingEventArgs)

        Public Sub New()
            Current = Me
        End Sub

        Friend Sub RaiseLaunching()
            RaiseEvent Launching(Me, New LaunchingEventArgs())
        End Sub

        Friend Sub RaiseActivated()
            RaiseEvent Activated(Me, New ActivatedEventArgs())
        End Sub

        Friend Sub RaiseDeactivated()
            RaiseEvent Deactivated(Me, New DeactivatedEventArgs())
        End Sub

        Friend Sub RaiseClosing()
            RaiseEvent Closing(Me, New ClosingEventArgs())
        End Sub
    End Class

    Public Class LaunchingEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Carries no IsApplicationInstancePreserved, which the phone's args have to tell a resume from
    ''' memory from one after tombstoning.
    ''' </summary>
    Public Class ActivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class DeactivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class ClosingEventArgs
        Inherits EventArgs
    End Class

    Public Class ApplicationBar
        Public ReadOnly Property Buttons As New List(Of ApplicationBarIconButton)
    End Class

    Public Class ApplicationBarIconButton
        Public Property IconUri As Uri
        Public Property Text As String
        Public Event Click As EventHandler

        Friend Sub Tap()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
