' Builds a Jet connection string from the folder given to SetPath and runs each read or write
' against the [Student] table on its own connection. SetPath must run first, because every method
' gets its connection string from DB_ConStr. ReturnAll loads whole rows into containers the caller
' passes in. The insert, update and delete methods take values from positional string arrays and
' bind them as parameters, with update and delete keyed by [学号].
Public Class DB_Connection
    ''' <summary>
    ''' Holds the database folder with a trailing backslash; it stays Nothing until SetPath runs,
    ''' which leaves Data Source as a bare file name.
    ''' </summary>
    Dim Pathstr As String = Nothing
    Public Sub SetPath(path As String)
        ' For example, SetPath("C:\School") stores "C:\School\D_Base\", so DB_ConStr points at
        ' C:\School\D_Base\ActiveData_1.mdb.
        Pathstr = path + "\D_Base\"
    End Sub
    Protected Friend Function DB_ConStr()
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Pathstr + "ActiveData_1.mdb;Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
    End Function

    ''' <summary>
    ''' Loads every [Student] row twice: into DS, which is not cleared first, and into DT, which is
    ''' emptied before its fill so it holds only the current rows. The same DS is returned.
    ''' </summary>
    Public Function ReturnAll(ByVal DS As DataSet, ByVal DT As DataTable)
        Dim DBConnect As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim DBCmd As OleDb.OleDbCommand
        Dim DBAdp As OleDb.OleDbDataAdapter
        Dim DBCmdBd As OleDb.OleDbCommandBuilder

        DBConnect.ConnectionString = DB_ConStr()
        DBConnect.Open()
        DBCmd = New OleDb.OleDbCommand("SELECT * FROM [Student]", DBConnect)
        DBAdp = New OleDb.OleDbDataAdapter
        DBAdp.SelectCommand = DBCmd
        DBCmdBd = New OleDb.OleDbCommandBuilder(DBAdp)
        Try
            DBAdp.Fill(DS)
            DT.Clear()
            DBAdp.Fill(DT)
        Finally
            DBConnect.Close()
        End Try
        Return DS
    End Function

    Public Sub UpdateNewData(ByVal Info() As String)
        Dim DBConnect As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim DBCmd As OleDb.OleDbCommand
        DBConnect.ConnectionString = DB_ConStr()
        DBConnect.Open()

        ' OLE DB binds these parameters by position, not by name, so the AddWithValue calls must
        ' follow the placeholder order; Info needs at least 16 values, indexes 0 to 15, one per
        ' listed column.
        DBCmd = New OleDb.OleDbCommand("INSERT INTO [Student]([学号],[姓名],[性别],[电话号码],[民族],[宿舍号],[身份证号码],[年级],[专业],[班级],[政治面貌],[家庭住址],[邮编],[家长姓名],[家长联系方式],[备注]) VALUES ([@A1],[@A2],[@A3],[@A4],[@A5],[@A6],[@A7],[@A8],[@A9],[@A10],[@A11],[@A12],[@A13],[@A14],[@A15],[@A16])", DBConnect)
        DBCmd.Parameters.AddWithValue("@A1", Info(0))
        DBCmd.Parameters.AddWithValue("@A2", Info(1))
        DBCmd.Parameters.AddWithValue("@A3", Info(2))
        DBCmd.Parameters.AddWithValue("@A4", Info(3))
        DBCmd.Parameters.AddWithValue("@A5", Info(4))
        DBCmd.Parameters.AddWithValue("@A6", Info(5))
        DBCmd.Parameters.AddWithValue("@A7", Info(6))
        DBCmd.Parameters.AddWithValue("@A8", Info(7))
        DBCmd.Parameters.AddWithValue("@A9", Info(8))
        DBCmd.Parameters.AddWithValue("@A10", Info(9))
        DBCmd.Parameters.AddWithValue("@A11", Info(10))
        DBCmd.Parameters.AddWithValue("@A12", Info(11))
        DBCmd.Parameters.AddWithValue("@A13", Info(12))
        DBCmd.Parameters.AddWithValue("@A14", Info(13))
        DBCmd.Parameters.AddWithValue("@A15", Info(14))
        DBCmd.Parameters.AddWithValue("@A16", Info(15))
        Try
            DBCmd.ExecuteNonQuery()
        Finally
            DBConnect.Close()
        End Try
    End Sub

    Public Sub UpdateManyNewData(ByVal Info() As String, ByVal Grade As String, ByVal Major As String, ByVal InClass As String)
        Dim DBConnect As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim DBCmd As OleDb.OleDbCommand
        DBConnect.ConnectionString = DB_ConStr()
        DBConnect.Open()
        ' Only Info(0) to Info(2) are read, for [学号], [姓名] and [性别]; Grade, Major and InClass are
        ' the same for each student in a batch, and other columns are left unset.
        DBCmd = New OleDb.OleDbCommand("INSERT INTO [Student]([学号],[姓名],[性别],[年级],[专业],[班级]) VALUES ([@A1],[@A2],[@A3],[@A4],[@A5],[@A6])", DBConnect)
        DBCmd.Parameters.AddWithValue("@A1", Info(0))
        DBCmd.Parameters.AddWithValue("@A2", Info(1))
        DBCmd.Parameters.AddWithValue("@A3", Info(2))
        DBCmd.Parameters.AddWithValue("@A4", Grade)
        DBCmd.Parameters.AddWithValue("@A5", Major)
        DBCmd.Parameters.AddWithValue("@A6", InClass)
        Try
            DBCmd.ExecuteNonQuery()
        Finally
            DBConnect.Close()
        End Try
    End Sub
    Public Sub UpdateData(ByVal StudentID As String, ByVal INFO() As String)
        Dim DBConnect As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim DBCmd As OleDb.OleDbCommand
        DBConnect.ConnectionString = DB_ConStr()
        DBConnect.Open()

        ' INFO supplies 14 values for every column except [学号] and [姓名], which this update never
        ' changes; @StudentID is added last because binding is positional. A student number with
        ' no match updates zero rows without error.
        DBCmd = New OleDb.OleDbCommand("UPDATE [Student] SET [性别]=@A1,[电话号码]=@A2,[民族]=@A3,[宿舍号]=@A4,[身份证号码]=@A5,[年级]=@A6,[专业]=@A7,[班级]=@A8,[政治面貌]=@A9,[家庭住址]=@A10,[邮编]=@A11,[家长姓名]=@A12,[家长联系方式]=@A13,[备注]=@A14 WHERE [学号]=@StudentID", DBConnect)
        DBCmd.Parameters.AddWithValue("@A1", INFO(0))
        DBCmd.Parameters.AddWithValue("@A2", INFO(1))
        DBCmd.Parameters.AddWithValue("@A3", INFO(2))
        DBCmd.Parameters.AddWithValue("@A4", INFO(3))
        DBCmd.Parameters.AddWithValue("@A5", INFO(4))
        DBCmd.Parameters.AddWithValue("@A6", INFO(5))
        DBCmd.Parameters.AddWithValue("@A7", INFO(6))
        DBCmd.Parameters.AddWithValue("@A8", INFO(7))
        DBCmd.Parameters.AddWithValue("@A9", INFO(8))
        DBCmd.Parameters.AddWithValue("@A10", INFO(9))
        DBCmd.Parameters.AddWithValue("@A11", INFO(10))
        DBCmd.Parameters.AddWithValue("@A12", INFO(11))
        DBCmd.Parameters.AddWithValue("@A13", INFO(12))
        DBCmd.Parameters.AddWithValue("@A14", INFO(13))
        DBCmd.Parameters.AddWithValue("@StudentID", StudentID)
        Try
            DBCmd.ExecuteNonQuery()
        Finally
            DBConnect.Close()
        End Try
    End Sub
    Public Sub DeleteStudentInfo(ByVal StudentID As String)
        Dim DBConnect As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Dim DBCmd As OleDb.OleDbCommand
        DBConnect.ConnectionString = DB_ConStr()
        DBConnect.Open()
        ' Removes every row whose [学号] equals StudentID; if none match, nothing is deleted and no
        ' error is raised.
        DBCmd = New OleDb.OleDbCommand("DELETE FROM [Student] WHERE [学号]=@StudentID", DBConnect)
        DBCmd.Parameters.AddWithValue("@StudentID", StudentID)
        Try
            DBCmd.ExecuteNonQuery()
        Finally
            DBConnect.Close()
        End Try
    End Sub

End Class
