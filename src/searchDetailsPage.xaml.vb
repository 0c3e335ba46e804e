Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls

Partial Public Class searchDetailsPage
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The query value is the position the item had in the search list when tapped, not its
    ''' database id.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        Dim selectedIndex As String = ""

        If NavigationContext.QueryString.TryGetValue("selectedItem", selectedIndex) Then
            Dim index As Integer = Integer.Parse(selectedIndex)
            ' This lookup relies on AllDictionaryItems not having been reloaded since the tap. After
            ' tombstoning DicModel holds no collection, so the search SearchItemsPage stored runs again.
            If App.DicModel.AllDictionaryItems Is Nothing Then
                App.DicModel.LoadCollectionsFromDatabase(Microsoft.Phone.Shell.PhoneApplicationService.Current.State("cSearchText"))
            End If
            DataContext = App.DicModel.AllDictionaryItems(index)
        End If
    End Sub


    Private Sub back(ByVal sender As Object, ByVal e As EventArgs)
        NavigationService.GoBack()
    End Sub


End Class
