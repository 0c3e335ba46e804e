Imports System.Windows
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports GRE_Words.Dictionary.ViewModels

Partial Public Class MainPage
    Inherits PhoneApplicationPage


    ' Constructor
    Public Sub New()
        InitializeComponent()

        ' Set the data context of the listbox control to the sample data
        DataContext = App.ViewModel
    End Sub

    ' Handle selection changed on ListBox
    Private Sub MainListBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' If selected index is -1 (no selection) do nothing
        If MainListBox.SelectedIndex = -1 Then
            ' Resetting SelectedIndex to -1 below raises SelectionChanged again. This return
            ' handles that second call.
            Return
        End If

        ' Navigate to the new page
        NavigationService.Navigate(New Uri("/ItemsPage.xaml?selectedItem=" & MainListBox.SelectedIndex, UriKind.Relative))

        ' Reset selected index to -1 (no selection)
        MainListBox.SelectedIndex = -1
    End Sub

    ' Load data for the ViewModel Items
    Private Sub MainPage_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' The data is loaded once per app instance. The same check runs in Application_Activated.
        If Not App.ViewModel.IsDataLoaded Then
            App.ViewModel.LoadDataMain()
        End If
    End Sub

    Private Sub back(ByVal sender As Object, ByVal e As System.EventArgs)
        NavigationService.GoBack()
    End Sub

    Private Sub Search(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Navigate to search page
        NavigationService.Navigate(New Uri("/SearchItemsPage.xaml", UriKind.Relative))

    End Sub
End Class
