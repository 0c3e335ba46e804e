' Stand-in for the phone's LINQ to SQL (System.Data.Linq) over its local database: the database file is SQLite,
' and each query is handed on to linq2db, which runs it as SQL.
Imports System.Data.Common
Imports System.Linq.Expressions
Imports LinqToDB
Imports LinqToDB.Data
Imports LinqToDB.DataProvider.SQLite
Imports Microsoft.Data.Sqlite

Namespace System.Data.Linq

    Public Class DataContext
        ' connectionString is the phone's: "datasource='file'; mode='Read Only';". The file lies beside the app.
        Public Sub New(connectionString As String)
            Dim given As New DbConnectionStringBuilder() With {.ConnectionString = connectionString}
            Dim sqlite As New SqliteConnectionStringBuilder() With {
                .DataSource = IO.Path.Combine(AppContext.BaseDirectory, CStr(given("datasource"))),
                .Mode = If(CStr(given("mode")) = "Read Only", SqliteOpenMode.ReadOnly, SqliteOpenMode.ReadWrite)}
            Dim db As New DataConnection(New DataOptions().UseSQLite(sqlite.ToString(), SQLiteProvider.Microsoft))
            For Each field In Me.GetType().GetFields()
                If field.FieldType.IsGenericType AndAlso field.FieldType.GetGenericTypeDefinition() Is GetType(Table(Of )) Then
                    field.SetValue(Me, Activator.CreateInstance(field.FieldType, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {db}, Nothing))
                End If
            Next
        End Sub
    End Class

    ' The rows of the table that T maps to (by default the table named as the class).
    Public NotInheritable Class Table(Of T As Class)
        Implements IQueryable(Of T)
        Private ReadOnly rows As IQueryable(Of T)

        Friend Sub New(db As DataConnection)
            rows = db.GetTable(Of T)()
        End Sub

        Public ReadOnly Property Expression As Expression Implements IQueryable.Expression
            Get
                Return rows.Expression
            End Get
        End Property

        Public ReadOnly Property ElementType As Type Implements IQueryable.ElementType
            Get
                Return rows.ElementType
            End Get
        End Property

        Public ReadOnly Property Provider As IQueryProvider Implements IQueryable.Provider
            Get
                Return rows.Provider
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return rows.GetEnumerator()
        End Function

        Private Function GetRowEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return rows.GetEnumerator()
        End Function
    End Class
End Namespace

Namespace System.Data.Linq.Mapping

    Public NotInheritable Class TableAttribute
        Inherits Attribute
    End Class

    Public NotInheritable Class ColumnAttribute
        Inherits Attribute
        Public Property IsPrimaryKey As Boolean
        Public Property IsDbGenerated As Boolean
        Public Property DbType As String
        Public Property CanBeNull As Boolean
        Public Property AutoSync As AutoSync
    End Class

    Public Enum AutoSync
        OnInsert = 3
    End Enum
End Namespace
