' Stand-in for the Windows Phone 7.1 platform (Silverlight's System.Windows): the members the app and its XAML use,
' with no rendering, layout or theme.
Namespace System.Windows

    Public Class Application
        Public Shared Property Current As Application
        Public Property RootVisual As FrameworkElement
        Public ReadOnly Property Host As New SilverlightHost()
        Public ReadOnly Property ApplicationLifetimeObjects As New List(Of Object)
        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)

        Public Sub New()
            Current = Me
        End Sub

        ' Builds the component from its XAML, embedded in the component's assembly.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            XamlLoader.Load(component, resourceLocator)
        End Sub

        Friend Sub RaiseUnhandledException(e As ApplicationUnhandledExceptionEventArgs)
            RaiseEvent UnhandledException(Me, e)
        End Sub
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
    End Class

    Public Class SilverlightHost
        Public ReadOnly Property Settings As New Settings()
    End Class

    Public Class Settings
        Public Property EnableFrameRateCounter As Boolean
    End Class

    ' An element of a page: its name scope, its DataContext (inherited from its parent), its {Binding} values and
    ' the elements it holds.
    Public Class FrameworkElement
        Private _dataContext As Object
        Friend ReadOnly Names As New Dictionary(Of String, Object)
        Friend ReadOnly Bindings As New Dictionary(Of String, String)
        Friend ReadOnly Children As New List(Of FrameworkElement)
        Friend Parent As FrameworkElement
        Public Property Name As String
        Public Event Loaded As EventHandler(Of RoutedEventArgs)

        Public Property DataContext As Object
            Get
                Return If(_dataContext, Parent?.DataContext)
            End Get
            Set(value As Object)
                _dataContext = value
            End Set
        End Property

        Public Function FindName(name As String) As Object
            Dim found As Object = Nothing
            Names.TryGetValue(name, found)
            Return found
        End Function

        ' The value of a property that the XAML gives as {Binding Path}, read from the DataContext as it is now.
        Protected Function Bound(name As String, value As Object) As Object
            Dim path As String = Nothing
            If Not Bindings.TryGetValue(name, path) Then Return value
            Return If(DataContext Is Nothing, Nothing, CallByName(DataContext, path, CallType.Get))
        End Function

        Friend Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    ' Keeps the XAML of an ItemTemplate and builds it anew for each item shown.
    Public Class DataTemplate
        Friend Markup As Xml.Linq.XElement
        Friend Component As Object

        Public Function LoadContent() As FrameworkElement
            Return CType(XamlLoader.Create(Markup, Component), FrameworkElement)
        End Function
    End Class

    Public Enum MessageBoxButton
        OK
    End Enum

    Public Enum MessageBoxResult
        OK = 1
    End Enum

    Public NotInheritable Class MessageBox
        ' What was shown since the phone last printed the screen.
        Friend Shared ReadOnly Shown As New List(Of String)

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Shown.Add(caption & ": " & messageBoxText)
            Return MessageBoxResult.OK
        End Function
    End Class
End Namespace
