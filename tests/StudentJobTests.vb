' Each test makes its own database in a new folder from the shipped schema and drives
' DB_Connection as a caller does: SetPath, then the job.
Public Class StudentJobTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder and database.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateTempSubdirectory().FullName
    Private ReadOnly School As New DB_Connection.DB_Connection
    Private ReadOnly DbFile As String

    Public Sub New()
        DbFile = Path.Combine(Folder, "D_Base", "ActiveData_1.mdb")
        Directory.CreateDirectory(Path.GetDirectoryName(DbFile))
        ' The schema is built with a plain SqliteConnection because DB_Connection's connection
        ' opens read-write without creating the file.
        Using db As New SqliteConnection("Data Source=" & DbFile)
            db.Open()
            Call New SqliteCommand(IO.File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "D_Base", "ActiveData_1.sql")), db).ExecuteNonQuery()
        End Using
        ' SetPath takes the folder that holds D_Base, and it must run before any job.
        School.SetPath(Folder)
    End Sub

    ' All 16 values of one student: its [学号], then "<学号>-1" to "<学号>-15".
    Private Shared Function Student(id As String) As String()
        ' Student("7") gives "7", "7-1" … "7-15"; a distinct value in each column makes a column
        ' in the wrong place show up in AssertRow.
        Return Enumerable.Range(0, 16).Select(Function(i) If(i = 0, id, id & "-" & i)).ToArray()
    End Function

    Private Function Rows() As DataRow()
        Dim DT As New DataTable
        ' Only DT is read; the DataSet is discarded.
        School.ReturnAll(New DataSet, DT)
        Return DT.Rows.Cast(Of DataRow)().ToArray()
    End Function

    ' Counts this process's open handles on the database once closed connections leave the pool.
    Private Function OpenHandles() As Integer
        ' Clearing the pools closes pooled connections, so any handle still open belongs to a
        ' connection that was never closed.
        SqliteConnection.ClearAllPools()
        ' Each entry of /proc/self/fd links to a file this process has open, which is compared
        ' with the database path.
        Return Directory.GetFiles("/proc/self/fd").Count(Function(fd) New FileInfo(fd).LinkTarget = DbFile)
    End Function

    ' Compares every column in order; an empty (NULL) cell reads as "".
    Private Sub AssertRow(expected As String(), row As DataRow)
        Assert.Equal(expected, row.ItemArray.Select(Function(cell) Convert.ToString(cell)).ToArray())
    End Sub

    <Fact>
    Public Sub ReturnAll_ListsTheStudentsIntoDSAndDT()
        School.UpdateNewData(Student("1"))
        School.UpdateNewData(Student("2"))
        Dim DS As New DataSet, DT As New DataTable
        ' ReturnAll returns the same DataSet it was given.
        Assert.Same(DS, School.ReturnAll(DS, DT))
        Assert.Equal(2, DS.Tables(0).Rows.Count)
        Assert.Equal({"1", "2"}, DT.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("学号"))))
        Assert.Equal(0, OpenHandles())
    End Sub

    <Fact>
    Public Sub ReturnAll_Twice_ClearsDTButNotDS()
        School.UpdateNewData(Student("1"))
        Dim DS As New DataSet, DT As New DataTable
        School.ReturnAll(DS, DT)
        ' After the second call DT holds one row while DS.Tables(0) holds two, so DS keeps earlier
        ' rows and DT is refilled.
        School.ReturnAll(DS, DT)
        Assert.Single(DT.Rows.Cast(Of DataRow)())
        Assert.Equal(2, DS.Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UpdateNewData_StoresAll16Columns()
        School.UpdateNewData(Student("1"))
        AssertRow(Student("1"), Assert.Single(Rows()))
    End Sub

    <Fact>
    Public Sub UpdateNewData_WithFewerThan16Values_ThrowsAndAddsNoRow()
        ' Reading the sixteenth value fails before anything is written, so the table stays empty.
        Assert.Throws(Of IndexOutOfRangeException)(Sub() School.UpdateNewData(Student("1").Take(15).ToArray()))
        Assert.Empty(Rows())
    End Sub

    <Fact>
    Public Sub UpdateManyNewData_SharesGradeMajorAndClassAndLeavesTheRestEmpty()
        School.UpdateManyNewData({"1", "Li", "F"}, "2024", "Math", "C1")
        School.UpdateManyNewData({"2", "Wang", "M"}, "2024", "Math", "C1")
        Dim students = Rows()
        ' The shared grade, major and class land at indices 7 to 9, and every other unset column
        ' reads as "".
        AssertRow({"1", "Li", "F", "", "", "", "", "2024", "Math", "C1", "", "", "", "", "", ""}, students(0))
        AssertRow({"2", "Wang", "M", "", "", "", "", "2024", "Math", "C1", "", "", "", "", "", ""}, students(1))
    End Sub

    <Fact>
    Public Sub UpdateData_ChangesThe14ColumnsOfThatStudentOnly()
        School.UpdateNewData(Student("1"))
        School.UpdateNewData(Student("2"))
        ' Student("x").Skip(2) gives the 14 values "x-2" to "x-15"; the first two columns keep "1"
        ' and "1-1".
        School.UpdateData("1", Student("x").Skip(2).ToArray())
        Dim students = Rows()
        AssertRow({"1", "1-1"}.Concat(Student("x").Skip(2)).ToArray(), students(0))
        AssertRow(Student("2"), students(1))
    End Sub

    <Fact>
    Public Sub DeleteStudentInfo_RemovesThatStudentOnly()
        School.UpdateNewData(Student("1"))
        School.UpdateNewData(Student("2"))
        School.DeleteStudentInfo("1")
        AssertRow(Student("2"), Assert.Single(Rows()))
    End Sub

    <Fact>
    Public Sub UpdateDataAndDelete_WithAnUnknownStudentID_ChangeNothing()
        School.UpdateNewData(Student("1"))
        ' An unknown ID raises no error and leaves the existing row unchanged.
        School.UpdateData("9", Student("x").Skip(2).ToArray())
        School.DeleteStudentInfo("9")
        AssertRow(Student("1"), Assert.Single(Rows()))
    End Sub

    <Fact>
    Public Sub Jobs_OnAFolderWithoutTheDatabase_ThrowOnOpenAndCreateNoFile()
        Dim empty = Directory.CreateTempSubdirectory().FullName
        ' D_Base exists but the database file does not, so only the open can fail.
        Directory.CreateDirectory(Path.Combine(empty, "D_Base"))
        School.SetPath(empty)
        Assert.ThrowsAny(Of DbException)(Sub() School.ReturnAll(New DataSet, New DataTable))
        Assert.ThrowsAny(Of DbException)(Sub() School.UpdateNewData(Student("1")))
        ' The failed opens must not leave an empty database file behind.
        Assert.False(File.Exists(Path.Combine(empty, "D_Base", "ActiveData_1.mdb")))
    End Sub
End Class
