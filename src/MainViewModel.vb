' Holds an alphabetical list of item view models and a sample string for a view to bind to, and
' raises PropertyChanged when that string changes. LoadDataMain fills the collection with 26
' entries, A to Z, and then sets IsDataLoaded, which callers can check before loading. Each call
' to LoadDataMain appends another full set, because it never clears the collection. Only
' SampleProperty raises PropertyChanged. A bound list follows the collection through the
' collection's own change events instead.
Imports System.ComponentModel
Imports System.Collections.ObjectModel


Public Class MainViewModel
	Implements INotifyPropertyChanged

	Public Sub New()
	End Sub

	''' <summary>
	''' A collection for ItemViewModel objects.
	''' </summary>
	Private _mainItems As ObservableCollection(Of ItemViewModel) = New ObservableCollection(Of ItemViewModel)()
	''' <summary>
	''' The setter is private, so only this class can swap the collection. Outside code can still
	''' add or remove items through the getter, and bound views see those changes.
	''' </summary>
	Public Property mainItems() As ObservableCollection(Of ItemViewModel)
		Get
			Return _mainItems
		End Get
		Private Set(ByVal value As ObservableCollection(Of ItemViewModel))
			_mainItems = value
		End Set
	End Property

	Private _sampleProperty As String = "Sample Runtime Property Value"
	''' <summary>
	''' Sample ViewModel property; this property is used in the view to display its value using a Binding
	''' </summary>
	Public Property SampleProperty() As String
		Get
			Return _sampleProperty
		End Get
		Set(ByVal value As String)
			' Compares before assigning, so setting the same text again (for example the initial
			' value) raises no event and bound views are not refreshed for nothing.
			If Not value.Equals(_sampleProperty) Then
				_sampleProperty = value
				NotifyPropertyChanged("SampleProperty")
			End If
		End Set
	End Property

	Private _isDataLoaded As Boolean
	''' <summary>
	''' Stays False until LoadDataMain has added every item. Its setter raises no PropertyChanged,
	''' so a binding on this flag will not refresh on its own.
	''' </summary>
	Public Property IsDataLoaded() As Boolean
		Get
			Return _isDataLoaded
		End Get
		Private Set(ByVal value As Boolean)
			_isDataLoaded = value
		End Set
	End Property

	''' <summary>
	''' Creates and adds a few ItemViewModel objects into the Items collection.
	''' </summary>
	Public Sub LoadDataMain()
		' Each Add raises the collection's CollectionChanged event, so a bound list grows one row
		' at a time. The order of these calls is the display order.
		mainItems.Add(New ItemViewModel() With {.Name = "A", .Description1 = "From abase to azure"})
		mainItems.Add(New ItemViewModel() With {.Name = "B", .Description1 = "From Baconian to buttress"})
		mainItems.Add(New ItemViewModel() With {.Name = "C", .Description1 = "From cabal to cynosure"})
		mainItems.Add(New ItemViewModel() With {.Name = "D", .Description1 = "From daring to dyne"})
		mainItems.Add(New ItemViewModel() With {.Name = "E", .Description1 = "From earnest to exuberant"})
		mainItems.Add(New ItemViewModel() With {.Name = "F", .Description1 = "From fabricate to furtive"})
		mainItems.Add(New ItemViewModel() With {.Name = "G", .Description1 = "From gauge to gyroscope"})
		mainItems.Add(New ItemViewModel() With {.Name = "H", .Description1 = "From habitable to hysteria"})
		mainItems.Add(New ItemViewModel() With {.Name = "I", .Description1 = "From ichthyic to itinerate"})
		mainItems.Add(New ItemViewModel() With {.Name = "J", .Description1 = "From jargon to juxtaposition"})
		mainItems.Add(New ItemViewModel() With {.Name = "K", .Description1 = "From keepsake to knighthood"})
		mainItems.Add(New ItemViewModel() With {.Name = "L", .Description1 = "From laborious to lyric"})
		mainItems.Add(New ItemViewModel() With {.Name = "M", .Description1 = "From macadamize to mythology"})
		mainItems.Add(New ItemViewModel() With {.Name = "N", .Description1 = "From nameless to nurture"})
		mainItems.Add(New ItemViewModel() With {.Name = "O", .Description1 = "From oaken to overture"})
		mainItems.Add(New ItemViewModel() With {.Name = "P", .Description1 = "From paciﬁc to pyx"})
		mainItems.Add(New ItemViewModel() With {.Name = "Q", .Description1 = "From quackery to Quixotic"})
		mainItems.Add(New ItemViewModel() With {.Name = "R", .Description1 = "From rabid to ruth"})
		mainItems.Add(New ItemViewModel() With {.Name = "S", .Description1 = "From sacrifice to systematic"})
		mainItems.Add(New ItemViewModel() With {.Name = "T", .Description1 = "From tableau to tyro"})
		mainItems.Add(New ItemViewModel() With {.Name = "U", .Description1 = "From ubiquitous to utmost"})
		mainItems.Add(New ItemViewModel() With {.Name = "V", .Description1 = "From vacate to vulnerable"})
		mainItems.Add(New ItemViewModel() With {.Name = "W", .Description1 = "From waif to wry"})
		' X and Y get an empty description rather than Nothing, so bindings show blank text.
		mainItems.Add(New ItemViewModel() With {.Name = "X", .Description1 = ""})
		mainItems.Add(New ItemViewModel() With {.Name = "Y", .Description1 = ""})
		mainItems.Add(New ItemViewModel() With {.Name = "Z", .Description1 = "From zealot to zodiac"})

		' Set only after all 26 adds. A second call to LoadDataMain would make 52 items, A to Z
		' twice.
		Me.IsDataLoaded = True

	End Sub

#Region "INotifyPropertyChanged Members"

	Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' The name must match the property's name exactly, or listeners will not link the event to
	''' that property. RaiseEvent does nothing when no handler is attached.
	''' </summary>
	Private Sub NotifyPropertyChanged(ByVal propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub

#End Region
End Class
