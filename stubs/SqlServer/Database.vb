' Part of the SQL Server 2000 stand-in (see Server.vb): one SQL Server database, kept in a named
' in-memory SQLite database, with the catalog that SQL Server 2000 keeps (sysobjects, syscolumns,
' systypes) computed from the objects created in it, and the catalog functions the program calls.
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class Database
    ' SQL Server 2000's built-in types: name, xtype and length in bytes (0: set by the declaration).
    Private Shared ReadOnly BuiltInTypes As String() = {
        "image 34 16", "text 35 16", "uniqueidentifier 36 16", "tinyint 48 1", "smallint 52 2",
        "int 56 4", "smalldatetime 58 4", "real 59 4", "money 60 8", "datetime 61 8", "float 62 8",
        "sql_variant 98 8016", "ntext 99 16", "bit 104 1", "decimal 106 0", "numeric 108 0",
        "smallmoney 122 4", "bigint 127 8", "varbinary 165 0", "varchar 167 0", "binary 173 0",
        "char 175 0", "timestamp 189 8", "nvarchar 231 0", "nchar 239 0", "sysname 231 256"}
    Private Shared ReadOnly SystemTables As String() = {"sysobjects", "syscolumns", "systypes", "sysdatabases"}

    Public ReadOnly Name As String
    Public ReadOnly Connection As SqliteConnection
    Public Offline As Boolean
    Private ReadOnly Ids As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Kinds As New Dictionary(Of Long, String)
    Private ReadOnly Procedures As New Dictionary(Of String, List(Of String()))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Attached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(name As String)
        Me.Name = name
        Connection = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = Uri(name)}.ToString())
        Connection.Open()
        Connection.CreateFunction("OBJECTPROPERTY", Function(id As Object, prop As String) ObjectProperty(id, prop))
        ' Keyed as SQL Server keys them, so a join reads columns in their order.
        Run("create table sysobjects (id int primary key, name nvarchar(128) collate nocase, xtype char(2));" &
            "create table syscolumns (id int, name nvarchar(128) collate nocase, xtype int, length int, colid int, primary key (id, colid));" &
            "create table systypes (name nvarchar(128), xtype int, xusertype int primary key, length int)")
        For Each entry In BuiltInTypes
            Dim parts = entry.Split(" "c)
            Run("insert into systypes values (@p0, @p1, @p2, @p3)", parts(0), parts(1), If(parts(0) = "sysname", 256, parts(1)), parts(2))
        Next
        Refresh()
    End Sub

    Private Shared Function Uri(name As String) As String
        Return "file:" & System.Uri.EscapeDataString(name) & "?mode=memory&cache=shared"
    End Function

    Private Function Command(sql As String, values As Object()) As SqliteCommand
        Command = Connection.CreateCommand()
        Command.CommandText = sql
        For i = 0 To values.Length - 1
            Command.Parameters.AddWithValue("@p" & i, values(i))
        Next
    End Function

    Public Sub Run(sql As String, ParamArray values As Object())
        Using query = Command(sql, values)
            query.ExecuteNonQuery()
        End Using
    End Sub

    ' The first two columns of each row, as text.
    Private Function Pairs(sql As String, ParamArray values As Object()) As List(Of String())
        Pairs = New List(Of String())
        Using query = Command(sql, values), reader = query.ExecuteReader()
            While reader.Read()
                Pairs.Add({reader.GetString(0), reader.GetString(1)})
            End While
        End Using
    End Function

    ' Makes another database's tables reachable as [name].table from this one.
    Public Sub Attach(other As Database)
        If Attached.Add(other.Name) Then Run("attach database @p0 as " & Quote(other.Name), Uri(other.Name))
    End Sub

    ' Keeps a procedure's parameters, read from its header; its body is not run.
    Public Sub AddProcedure(procedureName As String, header As String)
        Procedures(Unquote(procedureName)) = Regex.Matches(header, "(@\w+)\s+(?:AS\s+)?(\w+\s*(?:\([^)]*\))?)", RegexOptions.IgnoreCase).
            Select(Function(m) New String() {m.Groups(1).Value, m.Groups(2).Value}).ToList()
        Refresh()
    End Sub

    ' Rebuilds sysobjects and syscolumns from the tables, views and procedures that exist now.
    Public Sub Refresh()
        Dim objects = Pairs("select name, type from sqlite_master where type in ('table', 'view') and name not like 'sqlite%'")
        Run("delete from sysobjects; delete from syscolumns")
        Kinds.Clear()
        For Each item In objects
            AddObject(item(0), If(SystemTables.Contains(item(0)), "S", If(item(1) = "table", "U", "V")), Pairs("select name, type from pragma_table_info(@p0)", item(0)))
        Next
        For Each procedure In Procedures
            AddObject(procedure.Key, "P", procedure.Value)
        Next
    End Sub

    Private Sub AddObject(objectName As String, xtype As String, columns As List(Of String()))
        Dim id As Long
        If Not Ids.TryGetValue(objectName, id) Then
            id = Ids.Count + 1
            Ids(objectName) = id
        End If
        Kinds(id) = xtype
        Run("insert into sysobjects values (@p0, @p1, @p2)", id, objectName, xtype)
        For i = 0 To columns.Count - 1
            Dim type = ColumnType(columns(i)(1))
            If type IsNot Nothing Then Run("insert into syscolumns values (@p0, @p1, @p2, @p3, @p4)", id, columns(i)(0), type(0), type(1), i + 1)
        Next
    End Sub

    ' xtype and length in bytes of a declared type such as nvarchar(50); Nothing for a type
    ' SQL Server 2000 does not have.
    Private Shared Function ColumnType(declaration As String) As Integer()
        Dim m = Regex.Match(declaration, "^\s*\[?(\w+)\]?\s*(?:\(\s*(\d+)\s*(?:,\s*\d+\s*)?\))?")
        Dim entry = BuiltInTypes.FirstOrDefault(Function(t) m.Success AndAlso t.StartsWith(m.Groups(1).Value.ToLowerInvariant() & " "))
        If entry Is Nothing Then Return Nothing
        Dim parts = entry.Split(" "c)
        Dim length = CInt(parts(2))
        Dim size = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0)
        Select Case parts(0)
            Case "decimal", "numeric"
                If size = 0 Then size = 18
                length = If(size <= 9, 5, If(size <= 19, 9, If(size <= 28, 13, 17)))
            Case "nchar", "nvarchar"
                length = 2 * Math.Max(size, 1)
            Case "char", "varchar", "binary", "varbinary"
                length = Math.Max(size, 1)
        End Select
        Return {CInt(parts(1)), length}
    End Function

    Private Function ObjectProperty(id As Object, prop As String) As Object
        Dim kind As String = Nothing
        If id Is Nothing OrElse Not Kinds.TryGetValue(Convert.ToInt64(id), kind) Then Return DBNull.Value
        Select Case prop.ToLowerInvariant()
            Case "isusertable" : Return If(kind = "U", 1, 0)
            Case "isview" : Return If(kind = "V", 1, 0)
            Case "isprocedure" : Return If(kind = "P", 1, 0)
        End Select
        Return DBNull.Value
    End Function

    Public Shared Function Quote(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    Public Shared Function Unquote(part As String) As String
        If part.StartsWith("[") AndAlso part.EndsWith("]") Then Return part.Substring(1, part.Length - 2).Replace("]]", "]")
        Return part
    End Function
End Class
