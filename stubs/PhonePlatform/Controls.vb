' Stand-in for the Windows Phone 7.1 platform (Silverlight's controls, input and navigation types): the members the
' app and its XAML use. Containers only hold their elements; nothing is laid out or drawn.
Namespace System.Windows.Controls

    Public Class Grid
        Inherits FrameworkElement
    End Class

    Public Class StackPanel
        Inherits FrameworkElement
    End Class

    Public Class ScrollViewer
        Inherits FrameworkElement
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Private _text As String

        Public Property Text As String
            Get
                ' A XAML {Binding} always wins here, so Text set in code never shows on a bound
                ' block; in Silverlight a set value replaces the binding.
                Return CStr(Bound("Text", _text))
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property
    End Class

    Public Class TextBox
        Inherits FrameworkElement
        Private _text As String = ""
        Public Event TextChanged As EventHandler(Of TextChangedEventArgs)
        Public Event TextInput As EventHandler(Of Input.TextCompositionEventArgs)

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                RaiseEvent TextChanged(Me, New TextChangedEventArgs())
            End Set
        End Property

        ' A key typed: the text takes it, then TextInput is raised.
        Friend Sub Type(key As Char)
            Text &= key
            RaiseEvent TextInput(Me, New Input.TextCompositionEventArgs())
        End Sub
    End Class

    Public Class ListBox
        Inherits FrameworkElement
        Private _selectedIndex As Integer = -1
        Public Property ItemTemplate As DataTemplate
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

        ''' <summary>
        ''' Read-only here and filled only through a {Binding}; Silverlight's ItemsSource can also
        ''' be set in code.
        ''' </summary>
        Public ReadOnly Property ItemsSource As IEnumerable
            Get
                Return CType(Bound("ItemsSource", Nothing), IEnumerable)
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value = _selectedIndex Then Return
                _selectedIndex = value
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
            End Set
        End Property
    End Class

    Public Class SelectionChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class TextChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace System.Windows.Input
    Public Class TextCompositionEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace System.Windows.Navigation
    Public Class NavigationContext
        Public ReadOnly Property QueryString As New Dictionary(Of String, String)
    End Class

    Public Class NavigationEventArgs
        Inherits EventArgs
    End Class

    Public Class NavigationFailedEventArgs
        Inherits EventArgs
    End Class
End Namespace
