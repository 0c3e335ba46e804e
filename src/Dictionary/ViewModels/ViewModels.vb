' Maps dictionary entries to a local database table with LINQ to SQL and exposes them for data
' binding. DictionaryViewModel owns a DictionaryDataContext built from a connection string. Each
' call to LoadCollectionsFromDatabase queries that context's Items table for names starting with a
' key. It then replaces AllDictionaryItems with the results and raises PropertyChanged so bound
' lists refresh. AllDictionaryItems stays Nothing until the first load. DictionaryItem raises
' changing and changed events around every real value change, which lets the data context track
' edits, while ItemViewModel is a separate bindable holder for a name and two descriptions.
Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports System.Security.Cryptography
Imports System.Data.Linq
Imports System.Collections.ObjectModel

Namespace Dictionary.ViewModels

    ' Data context for the local database
    Public Class DictionaryDataContext
        Inherits DataContext

        ' Pass the connection string to the base class.
        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        ' Specify a single table for the Dictionary list.
        Public Items As Table(Of DictionaryItem)

    End Class

    <Table()>
    Public Class DictionaryItem
        Implements INotifyPropertyChanged, INotifyPropertyChanging

        ''' <summary>
        ''' The database assigns the key on insert, and AutoSync.OnInsert copies it back into this
        ''' property after SubmitChanges; the SMALLINT column holds at most 32767 although the
        ''' property is Integer.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="SMALLINT NOT NULL Identity", CanBeNull:=False, AutoSync:=AutoSync.OnInsert)>
        Public Property DictionaryItemId() As Integer
            Get
                Return _DictionaryItemId
            End Get
            Set(ByVal value As Integer)
                ' Assigning an equal value raises nothing. PropertyChanging goes out before the
                ' field changes, so the data context can record the entity's original state before
                ' the edit.
                If _DictionaryItemId <> value Then
                    NotifyPropertyChanging("DictionaryItemId")
                    _DictionaryItemId = value
                    NotifyPropertyChanged("DictionaryItemId")
                End If
            End Set
        End Property
        Private _DictionaryItemId As Integer

        <Column()>
        Public Property ItemName() As String
            Get
                Return _ItemName
            End Get
            Set(ByVal value As String)
                ' VB's <> on strings treats Nothing and an empty string as equal, so setting "" on
                ' a name that is Nothing raises no events and leaves the field Nothing.
                If _ItemName <> value Then
                    NotifyPropertyChanging("ItemName")
                    _ItemName = value
                    NotifyPropertyChanged("ItemName")
                End If
            End Set
        End Property
        Private _ItemName As String

        <Column()>
        Public Property ItemDescription1() As String
            Get
                Return _ItemDescription1
            End Get
            Set(ByVal value As String)
                If _ItemDescription1 <> value Then
                    NotifyPropertyChanging("ItemDescription1")
                    _ItemDescription1 = value
                    NotifyPropertyChanged("ItemDescription1")
                End If
            End Set
        End Property
        Private _ItemDescription1 As String

        <Column()>
        Public Property ItemDescription2() As String
            Get
                Return _ItemDescription2
            End Get
            Set(ByVal value As String)
                If _ItemDescription2 <> value Then
                    NotifyPropertyChanging("ItemDescription2")
                    _ItemDescription2 = value
                    NotifyPropertyChanged("ItemDescription2")
                End If
            End Set
        End Property
        Private _ItemDescription2 As String

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raised after the field is updated, so handlers reading the property see the new value.
        ''' </summary>
        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

        ''' <summary>
        ''' Raised before the field is updated, so handlers still read the old value.
        ''' </summary>
        Private Sub NotifyPropertyChanging(ByVal propertyName As String)
            RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(propertyName))
        End Sub

    End Class

    Public Class DictionaryViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' One context per view model is reused by every load, so a row returned by two searches
        ''' comes back as the same DictionaryItem instance.
        ''' </summary>
        Private DictionaryDB As DictionaryDataContext

        ' Constructor
        Public Sub New(ByVal DictionaryDBConnectionString As String)
            'Connect to database
            DictionaryDB = New DictionaryDataContext(DictionaryDBConnectionString)
        End Sub

        ' All collection
        Private _allDictionaryItems As ObservableCollection(Of DictionaryItem)

        Public Property AllDictionaryItems() As ObservableCollection(Of DictionaryItem)
            Get
                Return _allDictionaryItems
            End Get
            Set(ByVal value As ObservableCollection(Of DictionaryItem))
                _allDictionaryItems = value
                ' Raised on every assignment, because each load swaps in a new collection rather
                ' than editing the old one. The query in LoadCollectionsFromDatabase is deferred
                ' and runs when the ObservableCollection constructor enumerates it. With key "ab",
                ' the new list holds entries such as "abate" and "abhor", and an empty key matches
                ' every named entry.
                NotifyPropertyChanged("AllDictionaryItems")
            End Set
        End Property


        ' Collection query to populate collection
        Public Sub LoadCollectionsFromDatabase(ByVal key As String)

            ' Query database for the items whose name starts with the key
            Dim DictionaryItemsInDB = From DictionaryItem In DictionaryDB.Items Where DictionaryItem.ItemName.StartsWith(key) Select DictionaryItem

            ' Convert items to ObservableCollection objects
            AllDictionaryItems = New ObservableCollection(Of DictionaryItem)(DictionaryItemsInDB)

        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace

''' <summary>
''' Class to model displayed objects
''' </summary>
Public Class ItemViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Backing field for Name; the setters in this class notify only when the new value differs
    ''' from the stored one.
    ''' </summary>
    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            If value.Equals(_Name) = False Then
                _Name = value
                NotifyPropertyChanged("Name")
            End If
        End Set
    End Property

    Private _Description1 As String
    Public Property Description1() As String
        Get
            Return _Description1
        End Get
        Set(ByVal value As String)
            If value.Equals(_Description1) = False Then
                _Description1 = value
                NotifyPropertyChanged("Description1")
            End If
        End Set
    End Property

    Private _Description2 As String
    Public Property Description2() As String
        Get
            Return _Description2
        End Get
        Set(ByVal value As String)
            If value.Equals(_Description2) = False Then
                _Description2 = value
                NotifyPropertyChanged("Description2")
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' Used to notify the page that a data context property changed
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
