' Stand-in for the phone itself: starts the app as the phone does, passes on touches and keys, and prints the page
' after each. The start program (stubs/Phone) and the tests share it.
Imports System.Reflection
Imports System.Runtime.Loader
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Namespace PhonePlatform

    Public Class Phone
        Public Property Closed As Boolean
        ' What the phone shows now.
        Public Property Screen As String
        Private ReadOnly App As Assembly
        ' The phone of the app's next process, once this one is tombstoned; it takes the commands from then on.
        Private Resumed As Object

        ' On the phone each start of the app is a process of its own. Here a load context of its own gives the app and
        ' this platform fresh shared state; the phone returned lives in that context, so its caller binds late.
        ' A tombstoned app resumes with the addresses of its pages and its service State.
        Public Shared Function Start(app As Assembly, Optional activated As Boolean = False, Optional pages As Uri() = Nothing,
                                     Optional state As Dictionary(Of String, Object) = Nothing) As Object
            Dim process As New AppProcess()
            Return process.Platform.CreateInstance(GetType(Phone).FullName, False, BindingFlags.Instance Or BindingFlags.NonPublic,
                Nothing, {process.LoadFromAssemblyPath(app.Location), activated, pages, state}, Nothing, Nothing)
        End Function

        ' Makes the App, raises Launching (Activated when resumed after tombstoning), then shows the manifest's start page,
        ' or the page the app was tombstoned on.
        Private Sub New(app As Assembly, activated As Boolean, pages As Uri(), state As Dictionary(Of String, Object))
            Me.App = app
            Screen = Run(Sub()
                             Activator.CreateInstance(app.GetTypes().First(Function(t) t.IsSubclassOf(GetType(Application))))
                             For Each pair In If(state, New Dictionary(Of String, Object))
                                 PhoneApplicationService.Current.State(pair.Key) = pair.Value
                             Next
                             If activated Then PhoneApplicationService.Current.RaiseActivated() Else PhoneApplicationService.Current.RaiseLaunching()
                             If pages IsNot Nothing Then
                                 PhoneApplicationFrame.Made.Restore(pages)
                                 Return
                             End If
                             Dim manifest = XDocument.Load(IO.Path.Combine(IO.Path.GetDirectoryName(app.Location), "Properties", "WMAppManifest.xml"))
                             Dim start = manifest.Descendants().First(Function(e) e.Name.LocalName = "DefaultTask").Attribute("NavigationPage").Value
                             PhoneApplicationFrame.Made.Navigate(New Uri("/" & start, UriKind.Relative))
                         End Sub)
        End Sub

        ' One command: "select LIST N", "type TEXTBOX TEXT", "tap TEXT" (an app bar button), "back", "home" or
        ' "tombstone" (Start, the phone ends the app's process, and return). Returns the screen after it; a command that
        ' touches nothing changes nothing.
        Public Function Send(command As String) As String
            If Resumed IsNot Nothing Then
                Screen = Resumed.Send(command)
                Closed = Resumed.Closed
                Return Screen
            End If
            If Closed Then Return ""
            Dim words = command.Split(" "c, 3), index As Integer
            Dim frame = PhoneApplicationFrame.Made, service = PhoneApplicationService.Current
            Dim found = If(words.Length = 3, frame.Content.FindName(words(1)), Nothing)
            Dim act As Action = Nothing
            Select Case words(0)
                Case "select"
                    If TypeOf found Is ListBox AndAlso Integer.TryParse(words(2), index) Then act = Sub() CType(found, ListBox).SelectedIndex = index
                Case "type"
                    If TypeOf found Is TextBox Then act = Sub() Array.ForEach(words(2).ToCharArray(), AddressOf CType(found, TextBox).Type)
                Case "tap"
                    Dim button = frame.Content.ApplicationBar?.Buttons.FirstOrDefault(Function(b) b.Text = command.Substring(3).Trim())
                    If button IsNot Nothing Then act = AddressOf button.Tap
                Case "back"
                    act = Sub()
                              If frame.CanGoBack Then
                                  frame.GoBack()
                              Else
                                  service.RaiseClosing()
                                  Closed = True
                              End If
                          End Sub
                Case "home"
                    act = Sub()
                              service.RaiseDeactivated()
                              service.RaiseActivated()
                          End Sub
                Case "tombstone"
                    act = Sub()
                              service.RaiseDeactivated()
                              Resumed = Start(App, True, frame.Sources.Reverse().ToArray(), service.State)
                          End Sub
            End Select
            If act Is Nothing Then Return "nothing to " & command & vbLf
            Screen = Run(act)
            If Resumed IsNot Nothing Then
                Screen = Resumed.Screen
                Closed = Resumed.Closed
            End If
            Return Screen
        End Function

        ' Runs the app's code: an exception that its UnhandledException handler leaves unhandled ends the app.
        Private Function Run(action As Action) As String
            Try
                action()
            Catch ex As Exception
                If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
                Dim e As New ApplicationUnhandledExceptionEventArgs()
                Application.Current?.RaiseUnhandledException(e)
                If Not e.Handled Then
                    Closed = True
                    Return "app closed: " & ex.GetType().Name & ": " & ex.Message & vbLf
                End If
            End Try
            Return If(Closed, "app closed" & vbLf, Print())
        End Function

        Private Function Print() As String
            Dim page = PhoneApplicationFrame.Made.Content
            Dim out As New StringBuilder()
            out.AppendLine(page.GetType().Name)
            Write(out, page, "  ")
            If page.ApplicationBar IsNot Nothing Then
                out.AppendLine("  app bar: " & String.Join(", ", page.ApplicationBar.Buttons.Select(Function(b) b.Text)))
            End If
            For Each shown In MessageBox.Shown
                out.AppendLine("  message box: " & shown)
            Next
            MessageBox.Shown.Clear()
            Return out.ToString()
        End Function

        ' An element's texts with their bindings read, each list's items through its template, then its children.
        Private Sub Write(out As StringBuilder, element As FrameworkElement, indent As String)
            If TypeOf element Is TextBlock Then out.AppendLine(indent & CType(element, TextBlock).Text)
            If TypeOf element Is TextBox Then out.AppendLine(indent & element.Name & ": [" & CType(element, TextBox).Text & "]")
            Dim list = TryCast(element, ListBox)
            If list IsNot Nothing Then
                out.AppendLine(indent & list.Name & ":")
                Dim index = 0
                For Each item In If(list.ItemsSource, {})
                    Dim shown = list.ItemTemplate.LoadContent()
                    shown.DataContext = item
                    Dim texts As New StringBuilder()
                    Write(texts, shown, "")
                    out.AppendLine(indent & "  " & index & ". " & texts.ToString().TrimEnd().Replace(Environment.NewLine, " | "))
                    index += 1
                Next
            End If
            For Each child In element.Children
                Write(out, child, indent)
            Next
        End Sub

        ' Loads this platform and the app anew; the app's reference to the platform resolves to the new copy.
        Private Class AppProcess
            Inherits AssemblyLoadContext
            Friend ReadOnly Platform As Assembly = LoadFromAssemblyPath(GetType(Phone).Assembly.Location)

            Protected Overrides Function Load(name As AssemblyName) As Assembly
                Return If(name.Name = Platform.GetName().Name, Platform, Nothing)
            End Function
        End Class
    End Class
End Namespace
