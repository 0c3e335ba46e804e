Imports GRE_Words
Imports GRE_Words.Dictionary.ViewModels
Imports PhonePlatform
Imports Xunit

' Each job test starts the app on the phone stand-in, drives it as a user does and reads the page it then shows.
Public Class JobTests

    ''' <summary>
    ''' Returns Object, so every Screen and Send call on the result is late bound and resolved at
    ''' run time; activated chooses between a fresh launch (False, the default) and a resume.
    ''' </summary>
    Private Shared Function Launch(Optional activated As Boolean = False) As Object
        Return Phone.Start(GetType(App).Assembly, activated)
    End Function

    <Fact>
    Public Sub LaunchListsTheLettersWithTheirRanges()
        Dim screen As String = Launch().Screen
        Assert.StartsWith("MainPage", screen)
        Assert.Contains("0. A | From abase to azure" & vbLf, screen)
        Assert.Contains("23. X" & vbLf, screen)
        Assert.Contains("25. Z | From zealot to zodiac" & vbLf & "  app bar: search", screen)
    End Sub

    <Fact>
    Public Sub ResumeAfterTombstoningLoadsTheLettersOnceAndShowsTheWordAgain()
        ' Even a resumed launch must still end on the full letter list, with Z last before the
        ' search app bar.
        Dim screen As String = Launch(activated:=True).Screen
        Assert.Contains("25. Z | From zealot to zodiac" & vbLf & "  app bar: search", screen)
        Dim phone = Launch()
        phone.Send("select MainListBox 1")
        phone.Send("select ItemsListBox 1")
        ' Sending tombstone returns the screen shown afterwards, which must again be the details
        ' page for the same word.
        Assert.Contains("DetailsPage" & vbLf & "  word" & vbLf & "  buttress" & vbLf, phone.Send("tombstone"))
        phone.Send("tap search")
        phone.Send("type SearchText zo")
        phone.Send("select SearchItemsListBox 0")
        Assert.Contains("searchDetailsPage" & vbLf & "  word" & vbLf & "  zodiac" & vbLf, phone.Send("tombstone"))
    End Sub

    <Fact>
    Public Sub BrowseALetterListsItsWordsWhateverTheirCase()
        Dim phone = Launch()
        Dim screen As String = phone.Send("select MainListBox 1")
        Assert.StartsWith("ItemsPage", screen)
        ' The letter B holds both Baconian and buttress, so matching the letter ignores case, and
        ' the capitalised word comes first.
        Assert.Contains("ItemsListBox:" & vbLf & "    0. Baconian" & vbLf & "    1. buttress" & vbLf & "  app bar", screen)
        phone.Send("back")
        ' X has no words, so its list header runs straight into the app bar, just as the main page
        ' shows X with no range.
        Assert.Contains("ItemsListBox:" & vbLf & "  app bar", phone.Send("select MainListBox 23"))
    End Sub

    <Fact>
    Public Sub WordDetailsShowNameAndBothDescriptions()
        Dim phone = Launch()
        phone.Send("select MainListBox 1")
        Dim screen As String = phone.Send("select ItemsListBox 1")
        Assert.StartsWith("DetailsPage", screen)
        Assert.Contains("  buttress" & vbLf & "  a support built against a wall; to support or strengthen" & vbLf &
                        "  She buttressed her case with three new studies." & vbLf, screen)
    End Sub

    <Fact>
    Public Sub SearchNarrowsByPrefixAndSaysWhenNothingMatches()
        Dim phone = Launch()
        Dim screen As String = phone.Send("tap search")
        Assert.StartsWith("SearchItemsPage", screen)
        ' An empty search lists every word; the last index, 47, agrees with the count of 48 in the
        ' query test below.
        Assert.Contains("    47. zodiac" & vbLf, screen)
        screen = phone.Send("type SearchText bu")
        Assert.EndsWith("SearchItemsListBox:" & vbLf & "    0. buttress" & vbLf, screen)
        screen = phone.Send("type SearchText x")
        ' With no match, the list stays empty and a message box is reported in its place.
        Assert.EndsWith("SearchItemsListBox:" & vbLf & "  message box: Search Results: Your word in not listed" & vbLf, screen)
    End Sub

    <Fact>
    Public Sub SearchDetailsShowTheChosenResult()
        Dim phone = Launch()
        phone.Send("select MainListBox 1")
        ' Search is tapped from a details page here, so a search result can be opened from deep in
        ' the page stack.
        phone.Send("select ItemsListBox 0")
        phone.Send("tap search")
        phone.Send("type SearchText zo")
        Dim screen As String = phone.Send("select SearchItemsListBox 0")
        Assert.StartsWith("searchDetailsPage", screen)
        Assert.Contains("  zodiac" & vbLf & "  the band of sky divided into twelve signs" & vbLf, screen)
    End Sub

    <Fact>
    Public Sub BackShowsThePreviousPageAgainAndClosesTheAppOnTheFirst()
        Dim phone = Launch()
        phone.Send("select MainListBox 1")
        phone.Send("select ItemsListBox 0")
        ' The app bar's back on a details page returns to the word list, while the hardware back
        ' below leaves search.
        Assert.StartsWith("ItemsPage", phone.Send("tap back"))
        phone.Send("tap search")
        Dim screen As String = phone.Send("back")
        Assert.Contains("ItemsListBox:" & vbLf & "    0. Baconian" & vbLf & "    1. buttress" & vbLf & "  app bar", screen)
        Assert.StartsWith("MainPage", phone.Send("tap back"))
        ' Back on the first page ends the app instead of showing a page, so the reply is only the
        ' closing line.
        Assert.Equal("app closed" & vbLf, CStr(phone.Send("back")))
    End Sub

    <Fact>
    Public Sub SwitchingAwayAndBackKeepsPageAndList()
        Dim phone = Launch()
        Dim before As String = phone.Send("select MainListBox 1")
        ' Leaving with home and returning must reproduce the exact screen text, page and list
        ' alike.
        Assert.Equal(before, CStr(phone.Send("home")))
        Assert.Contains("25. Z | From zealot to zodiac" & vbLf & "  app bar: search", phone.Send("back"))
    End Sub

    <Fact>
    Public Sub PrefixQueryIgnoresCaseAndMatchesAllOrNothing()
        Dim model As New DictionaryViewModel("datasource='zargay.sdf'; mode='Read Only';")
        ' The prefix b must return both words in that order, so the query ignores case and keeps a
        ' fixed order.
        model.LoadCollectionsFromDatabase("b")
        Assert.Equal({"Baconian", "buttress"}, model.AllDictionaryItems.Select(Function(item) item.ItemName))
        ' An empty prefix matches every word.
        model.LoadCollectionsFromDatabase("")
        Assert.Equal(48, model.AllDictionaryItems.Count)
        model.LoadCollectionsFromDatabase("zzz")
        Assert.Empty(model.AllDictionaryItems)
    End Sub
End Class
