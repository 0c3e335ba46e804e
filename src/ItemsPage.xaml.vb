' Shows the words for one letter, picked by its position on MainPage. OnNavigatedTo reads that
' position from the query string and saves it in PhoneApplicationService State under "cItemIndex".
' It then loads that letter's collection into the shared App.DicModel, which is this page's
' DataContext. Picking a word sends its list position to DetailsPage. DetailsPage looks that
' position up in the collection loaded here, and after tombstoning it rebuilds the collection from
' "cItemIndex".
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports GRE_Words.Dictionary.ViewModels
Partial Public Class ItemsPage
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()
        ' Set the data context of the listbox control to the sample data
        DataContext = App.DicModel

    End Sub

    ' Handle selection changed on ListBox
    Private Sub ItemsListBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' If selected index is -1 (no selection) do nothing
        If ItemsListBox.SelectedIndex = -1 Then
            ' Setting SelectedIndex back to -1 below raises SelectionChanged again, and this
            ' return keeps that second call from navigating a second time.
            Return
        End If

        ' Navigate to the new page
        NavigationService.Navigate(New Uri("/DetailsPage.xaml?selectedItem=" & ItemsListBox.SelectedIndex, UriKind.Relative))

        ' Reset selected index to -1 (no selection)
        ItemsListBox.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Runs on each navigation to this page. Without a selectedItem key nothing is stored or
    ''' loaded, so App.DicModel keeps whatever collection it already holds.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        Dim selectedIndex As String = ""
        If NavigationContext.QueryString.TryGetValue("selectedItem", selectedIndex) Then
            Dim index As Integer = Integer.Parse(selectedIndex)
            ' Dictionary.Add throws if the key already exists, so an existing entry is overwritten
            ' through the indexer instead. DetailsPage turns this number into a letter as "a" plus
            ' the index, so the order here must match. For example, index 3 loads "d" here and
            ' ChrW(97 + 3) = "d" there.
            If PhoneApplicationService.Current.State.ContainsKey("cItemIndex") Then
                PhoneApplicationService.Current.State("cItemIndex") = index
            Else
                PhoneApplicationService.Current.State.Add("cItemIndex", index)
            End If
            ' Positions 0 to 25 map in alphabet order to "a" to "z", so 0 gives "a" and 25 gives
            ' "z".
            If index = 0 Then
                App.DicModel.LoadCollectionsFromDatabase("a")
            ElseIf index = 1 Then
                App.DicModel.LoadCollectionsFromDatabase("b")
            ElseIf index = 2 Then
                App.DicModel.LoadCollectionsFromDatabase("c")
            ElseIf index = 3 Then
                App.DicModel.LoadCollectionsFromDatabase("d")
            ElseIf index = 4 Then
                App.DicModel.LoadCollectionsFromDatabase("e")
            ElseIf index = 5 Then
                App.DicModel.LoadCollectionsFromDatabase("f")
            ElseIf index = 6 Then
                App.DicModel.LoadCollectionsFromDatabase("g")
            ElseIf index = 7 Then
                App.DicModel.LoadCollectionsFromDatabase("h")
            ElseIf index = 8 Then
                App.DicModel.LoadCollectionsFromDatabase("i")
            ElseIf index = 9 Then
                App.DicModel.LoadCollectionsFromDatabase("j")
            ElseIf index = 10 Then
                App.DicModel.LoadCollectionsFromDatabase("k")
            ElseIf index = 11 Then
                App.DicModel.LoadCollectionsFromDatabase("l")
            ElseIf index = 12 Then
                App.DicModel.LoadCollectionsFromDatabase("m")
            ElseIf index = 13 Then
                App.DicModel.LoadCollectionsFromDatabase("n")
            ElseIf index = 14 Then
                App.DicModel.LoadCollectionsFromDatabase("o")
            ElseIf index = 15 Then
                App.DicModel.LoadCollectionsFromDatabase("p")
            ElseIf index = 16 Then
                App.DicModel.LoadCollectionsFromDatabase("q")
            ElseIf index = 17 Then
                App.DicModel.LoadCollectionsFromDatabase("r")
            ElseIf index = 18 Then
                App.DicModel.LoadCollectionsFromDatabase("s")
            ElseIf index = 19 Then
                App.DicModel.LoadCollectionsFromDatabase("t")
            ElseIf index = 20 Then
                App.DicModel.LoadCollectionsFromDatabase("u")
            ElseIf index = 21 Then
                App.DicModel.LoadCollectionsFromDatabase("v")
            ElseIf index = 22 Then
                App.DicModel.LoadCollectionsFromDatabase("w")
            ElseIf index = 23 Then
                App.DicModel.LoadCollectionsFromDatabase("x")
            ElseIf index = 24 Then
                App.DicModel.LoadCollectionsFromDatabase("y")
            ElseIf index = 25 Then
                App.DicModel.LoadCollectionsFromDatabase("z")
            Else
                App.DicModel.LoadCollectionsFromDatabase("a")

            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the frame's back stack.
    ''' </summary>
    Private Sub back(ByVal sender As Object, ByVal e As System.EventArgs)
        NavigationService.GoBack()

    End Sub

    ''' <summary>
    ''' Opens the search page as a new entry in the back stack.
    ''' </summary>
    Private Sub Search(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Navigate to search page
        NavigationService.Navigate(New Uri("/SearchItemsPage.xaml", UriKind.Relative))

    End Sub
End Class
