''' <summary>
''' The typed DataSet behind the snapshot report and the Edit Snapshot dialog.
''' </summary>
Partial Public Class SnapshotStats
    Inherits DataSet

    Public Sub New()
        DataSetName = "SnapshotStats"
        Tables.Add(New SnapshotInfoDataTable())
        Tables.Add(New SnapshotStatsDataTable())
    End Sub

    ''' <summary>
    ''' One row per snapshot: its name, folder, notes, source database, date and creator.
    ''' </summary>
    Public Class SnapshotInfoDataTable
        Inherits DataTable
        Public Sub New()
            MyBase.New("SnapshotInfo")
            Columns.Add("SnapshotID", GetType(Integer))
            Columns.Add("SnapshotName", GetType(String))
            Columns.Add("Folder", GetType(String))
            Columns.Add("Notes", GetType(String))
            Columns.Add("DatabaseName", GetType(String))
            Columns.Add("ServerName", GetType(String))
            Columns.Add("SnapshotDate", GetType(DateTime))
            Columns.Add("CreatedBy", GetType(String))
        End Sub
    End Class

    ''' <summary>
    ''' The number of objects of each type stored in a snapshot.
    ''' </summary>
    Public Class SnapshotStatsDataTable
        Inherits DataTable
        Public Sub New()
            MyBase.New("SnapshotStats")
            Columns.Add("ObjectType", GetType(String))
            Columns.Add("ObjectCount", GetType(Integer))
        End Sub
    End Class
End Class
