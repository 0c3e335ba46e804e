Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports GRE_Words.Dictionary.ViewModels

Partial Public Class DetailsPage
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()

    End Sub

    ' When page is navigated to set data context to selected item in list
    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        Dim selectedIndex As String = ""
        If NavigationContext.QueryString.TryGetValue("selectedItem", selectedIndex) Then
            ' The value is the ItemsListBox position passed by ItemsPage. Integer.Parse throws if
            ' the value is not numeric.
            Dim index As Integer = Integer.Parse(selectedIndex)
            ' The position only matches the letter collection currently loaded in DicModel.
            ' Loading another letter changes what each index refers to. After tombstoning DicModel is new
            ' and holds no collection, so the letter ItemsPage stored in State is loaded again.
            If App.DicModel.AllDictionaryItems Is Nothing Then
                App.DicModel.LoadCollectionsFromDatabase(ChrW(AscW("a"c) + CInt(PhoneApplicationService.Current.State("cItemIndex"))))
            End If
            DataContext = App.DicModel.AllDictionaryItems(index)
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
