' The library's example: dotnet run --project example -- <folder> <job> <values...>
' Makes <folder>/D_Base/ActiveData_1.mdb from the schema when it is missing, then runs one job.
Module Program
    Sub Main(args As String())
        Dim file = Path.Combine(args(0), "D_Base", "ActiveData_1.mdb")
        ' The schema script runs only when the database file is absent, so an existing database is
        ' never rebuilt or reset by a run.
        If Not IO.File.Exists(file) Then
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Using db As New SqliteConnection("Data Source=" & file)
                db.Open()
                Call New SqliteCommand(IO.File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "D_Base", "ActiveData_1.sql")), db).ExecuteNonQuery()
            End Using
        End If
        Dim school As New DB_Connection.DB_Connection
        school.SetPath(args(0))
        ' values drops the folder and job name, so each job indexes from the first value; for "f
        ' add 1 1-1 ..." values(0) is "1".
        Dim values = args.Skip(2).ToArray()
        Select Case args(1)
            Case "list"
                Dim DS As New DataSet, DT As New DataTable
                school.ReturnAll(DS, DT)
                For Each row As DataRow In DT.Rows
                    Console.WriteLine(String.Join(" | ", row.ItemArray))
                Next
                ' ReturnAll fills DS as well as DT, so the count is read from DS.Tables(0).
                Console.WriteLine(DS.Tables(0).Rows.Count & " students")
            Case "add"
                school.UpdateNewData(values)
            Case "addmany"
                ' values(0) to values(2) are shared by every student; each pass hands over the
                ' values from index i onward, so with 9 values the passes start at 3 and 6.
                For i = 3 To values.Length - 1 Step 3
                    school.UpdateManyNewData(values.Skip(i).ToArray(), values(0), values(1), values(2))
                Next
            Case "update"
                ' values(0) picks the student to change and the rest are the new column values.
                school.UpdateData(values(0), values.Skip(1).ToArray())
            Case "delete"
                school.DeleteStudentInfo(values(0))
        End Select
    End Sub
End Module
