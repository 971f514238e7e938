Imports System.Data.SqlClient

''' <summary>
''' One field of the history filter: the values recorded for it (AllItems) and the ones chosen
''' (SelectedItems). No selection means every value.
''' </summary>
Public Class MultiSelectType
    ''' <summary>
    ''' Set once by the constructor; AllItems and whereClause put this column name into their SQL
    ''' text as it stands, while the chosen values go in as parameters.
    ''' </summary>
    Private ReadOnly _column As String
    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Cache for AllItems. It stays Nothing until the first read and is then kept, so values
    ''' recorded after that read are not listed.
    ''' </summary>
    Private _allItems As ArrayList

    ''' <summary>
    ''' Empty means no restriction on this field. whereClause turns each item into one parameter of
    ''' an IN list.
    ''' </summary>
    Public Property SelectedItems As New ArrayList

    Public Sub New(ByVal column As String, ByVal connectionString As String)
        _column = column
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' The column of zzCodeHistory.DDLEvents this field filters on.
    ''' </summary>
    Public ReadOnly Property Column As String
        Get
            Return _column
        End Get
    End Property

    ''' <summary>
    ''' Every value recorded in the history for this field, read once.
    ''' </summary>
    Public ReadOnly Property AllItems As ArrayList
        Get
            ' The query runs only on the first read. NULLs become '', which sorts first and
            ' matches the ISNULL form that whereClause filters on.
            If _allItems Is Nothing Then
                _allItems = DDLCodeHistoryFilter.GetItemsAsArrayList("SELECT DISTINCT ISNULL(" & _column & ", '') AS Item FROM zzCodeHistory.DDLEvents ORDER BY Item", _connectionString)
            End If
            Return _allItems
        End Get
    End Property

    Public ReadOnly Property IsAllSelected As Boolean
        Get
            Return SelectedItems.Count = 0
        End Get
    End Property

    Public Sub SetSingleValue(ByVal value As Object)
        ' Replaces any earlier selection with one value. Nothing or DBNull becomes '', which
        ' matches rows whose column is NULL, because whereClause compares ISNULL(column, '').
        SelectedItems = New ArrayList From {If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())}
    End Sub
End Class

''' <summary>
''' What the DDL history grid shows: a date range, the chosen values of each field, and the page.
''' </summary>
Public Class DDLCodeHistoryFilter
    Public Property ConnectionString As String
    Public Property FromDate As Date
    Public Property ToDate As Date
    ''' <summary>
    ''' The page to show, from 1; -1 asks for the last page and is replaced by its number.
    ''' </summary>
    Public Property PageNumber As Integer = 1
    Public Property PageSize As Integer = 50

    Public Servers As MultiSelectType
    Public Databases As MultiSelectType
    Public EventTypes As MultiSelectType
    Public ObjectTypes As MultiSelectType
    Public Logins As MultiSelectType
    Public Schemas As MultiSelectType
    Public Objects As MultiSelectType
    Public TargetObjectNames As MultiSelectType

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
        ' No field reads the database until its AllItems is first used.
        Servers = New MultiSelectType("ServerName", connectionString)
        Databases = New MultiSelectType("DatabaseName", connectionString)
        EventTypes = New MultiSelectType("EventType", connectionString)
        ObjectTypes = New MultiSelectType("ObjectType", connectionString)
        Logins = New MultiSelectType("LoginName", connectionString)
        Schemas = New MultiSelectType("SchemaName", connectionString)
        Objects = New MultiSelectType("ObjectName", connectionString)
        TargetObjectNames = New MultiSelectType("TargetObjectName", connectionString)
    End Sub

    ''' <summary>
    ''' Returns the first column of each row as text, with NULL as ''. Other columns are ignored. It
    ''' opens and closes its own connection.
    ''' </summary>
    Public Shared Function GetItemsAsArrayList(ByVal sql As String, ByVal connectionString As String) As ArrayList
        Dim items As New ArrayList
        Using cn As New SqlConnection(connectionString), cmd As New SqlCommand(sql, cn)
            cmd.CommandTimeout = My.Settings.CommandTimeOut
            cn.Open()
            Using r = cmd.ExecuteReader()
                While r.Read()
                    items.Add(If(r.IsDBNull(0), "", r(0).ToString()))
                End While
            End Using
        End Using
        Return items
    End Function

    ''' <summary>
    ''' The WHERE clause for the chosen dates and values, its values added to cmd as parameters.
    ''' </summary>
    Private Function whereClause(ByVal cmd As SqlCommand) As String
        Dim conditions As New List(Of String)
        ' Nothing for a Date is its minimum value, so the range applies only once FromDate is set.
        ' ToDate is then used whatever it holds.
        If FromDate <> Nothing Then
            conditions.Add("EventDate >= @FromDate AND EventDate < @ToDate")
            cmd.Parameters.AddWithValue("@FromDate", FromDate.Date)
            ' The upper bound is exclusive and one day past ToDate, so the whole last day counts:
            ' FromDate 3 May and ToDate 5 May give EventDate >= 3 May 00:00 and < 6 May 00:00.
            cmd.Parameters.AddWithValue("@ToDate", ToDate.Date.AddDays(1))
        End If
        For Each field In {Servers, Databases, EventTypes, ObjectTypes, Logins, Schemas, Objects, TargetObjectNames}
            If field.IsAllSelected Then Continue For
            Dim names As New List(Of String)
            For Each item In field.SelectedItems
                ' Names come from the parameter count, so they never repeat. With both date
                ' parameters present, the first value is @p2 and the next is @p3.
                Dim name = "@p" & cmd.Parameters.Count
                cmd.Parameters.AddWithValue(name, item.ToString())
                names.Add(name)
            Next
            ' Values within one field are ORed through IN. The fields are ANDed together below.
            conditions.Add("ISNULL(" & field.Column & ", '') IN (" & String.Join(", ", names) & ")")
        Next
        ' Nothing restricts the query, so an empty string is returned and callers can append the
        ' result directly.
        If conditions.Count = 0 Then Return ""
        Return " WHERE " & String.Join(" AND ", conditions)
    End Function

    ''' <summary>
    ''' The events of the current page, newest first. NextPage tells whether a later page exists.
    ''' </summary>
    Public Function GetHistory() As DataTable
        Dim dt As New DataTable
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            ' Each command gets its own parameters from whereClause, so the count and page queries
            ' are built from the same filter.
            Dim countCmd As New SqlCommand("", cn) With {.CommandTimeout = My.Settings.CommandTimeOut}
            countCmd.CommandText = "SELECT COUNT(*) FROM zzCodeHistory.DDLEvents" & whereClause(countCmd)
            Dim total As Long = CLng(countCmd.ExecuteScalar())
            ' For the last page, 120 rows with PageSize 50 give Ceiling(2.4) = 3. Zero rows still
            ' give page 1. The property keeps the resolved number.
            If PageNumber = -1 Then PageNumber = CInt(Math.Max(1, Math.Ceiling(total / CDbl(PageSize))))
            ' A page past the end is not clamped and returns no rows.
            If PageNumber < 1 Then PageNumber = 1
            Dim pageCmd As New SqlCommand("", cn) With {.CommandTimeout = My.Settings.CommandTimeOut}
            ' Rows are numbered newest first, with EventID breaking ties. For page 2 of 120 rows
            ' at size 50, rows 51 to 100 are returned, and NextPage is 1 because 50 + 50 < 120.
            pageCmd.CommandText = "SELECT EventID, EventDate, ServerName, DatabaseName, LoginName, EventType, ObjectType, SchemaName, ObjectName, TargetObjectName, TargetObjectType," &
                " CAST(CASE WHEN @Skip + @PageSize < @Total THEN 1 ELSE 0 END AS bit) AS NextPage" &
                " FROM (SELECT EventID, EventDate, ServerName, DatabaseName, LoginName, EventType, ObjectType, ISNULL(SchemaName, '') AS SchemaName, ISNULL(ObjectName, '') AS ObjectName, TargetObjectName, TargetObjectType," &
                " ROW_NUMBER() OVER (ORDER BY EventDate DESC, EventID DESC) AS RowNumber FROM zzCodeHistory.DDLEvents" & whereClause(pageCmd) & ") e" &
                " WHERE RowNumber > @Skip AND RowNumber <= @Skip + @PageSize ORDER BY RowNumber"
            ' The offset is computed as Long, so a large page number times the page size cannot
            ' overflow Integer.
            pageCmd.Parameters.AddWithValue("@Skip", CLng(PageNumber - 1) * PageSize)
            pageCmd.Parameters.AddWithValue("@PageSize", CLng(PageSize))
            pageCmd.Parameters.AddWithValue("@Total", total)
            Using da As New SqlDataAdapter(pageCmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
End Class
