' Search screen over the shared App.DicModel. Each arrival and each edit of the search box reloads
' AllDictionaryItems with entries whose names start with the typed text. Tapping a result saves
' the text and opens the details page for that row's index.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls
Imports GRE_Words.Dictionary.ViewModels

Partial Public Class SearchItemsPage
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()
        ' Binding to the shared model lets the list follow each replacement of AllDictionaryItems
        ' through its PropertyChanged event.
        DataContext = App.DicModel
    End Sub

    Private Sub SearchItemsListBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Setting SelectedIndex back to -1 below fires this handler again, and this check ends
        ' that second call.
        If SearchItemsListBox.SelectedIndex = -1 Then
            Return
        End If

        ' The index is sent as text, and searchDetailsPage reads it from the same shared
        ' collection. The search text is kept in State, so that the search can run again after tombstoning.
        Microsoft.Phone.Shell.PhoneApplicationService.Current.State("cSearchText") = SearchText.Text
        NavigationService.Navigate(New Uri("/searchDetailsPage.xaml?selectedItem=" & SearchItemsListBox.SelectedIndex, UriKind.Relative))

        ' Reset selected index to -1 (no selection) 
        SearchItemsListBox.SelectedIndex = -1
    End Sub

    Protected Overrides Sub OnNavigatedTo(ByVal e As NavigationEventArgs)
        ' Runs on each arrival, including the return from the details page, so the list matches
        ' the box's current text.
        App.DicModel.LoadCollectionsFromDatabase(SearchText.Text)
    End Sub

    Private Sub back(ByVal sender As Object, ByVal e As EventArgs)
        NavigationService.GoBack()
    End Sub


    Private Sub SearchText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles SearchText.TextChanged
        App.DicModel.AllDictionaryItems.Clear()
        App.DicModel.LoadCollectionsFromDatabase(SearchText.Text)
    End Sub

    Private Sub SearchText_TextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles SearchText.TextInput
        ' Shows the message when the current prefix matched no entries.
        If App.DicModel.AllDictionaryItems.Count = 0 Then
            MessageBox.Show("Your word in not listed", "Search Results", MessageBoxButton.OK)
        End If
    End Sub

    Protected Overrides Sub OnNavigatedFrom(ByVal e As System.Windows.Navigation.NavigationEventArgs)
    End Sub

End Class
