Imports System.Data
Imports System.Data.Odbc
Imports System.IO
Imports Xunit
Imports ConnectionConstant.ConnectionConstant

' Runs the data layer against the PostgreSQL database of TRPT_ODBC (psqlodbc, driver PostgreSQL Unicode).
Public Class DataLayerTests
    Private Shared ReadOnly Cs As String = Environment.GetEnvironmentVariable("TRPT_ODBC")
    Private Shared ReadOnly PgServer As String = "127.0.0.1;Port=" & Environment.GetEnvironmentVariable("TRPT_PG_PORT")

    ' Runs setup SQL; values go in as ? parameters.
    Private Shared Function Db(ByVal strSQL As String, ByVal ParamArray values() As Object) As Object
        Using cn As New OdbcConnection(Cs), cmd As New OdbcCommand(strSQL, cn)
            For Each v As Object In values
                cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, v)
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' A data layer set up the way ReportSQL sets it up: ODBC option with a user-defined string.
    Private Shared Function Layer(Optional ByVal strLog As String = "") As DataLayer.DataLayer
        Dim dl As New DataLayer.DataLayer(False, True, strLog)
        dl.ConnectDBOpt = DBCnnOpt.ODBC
        dl.UserDefinedConnectString = Cs
        Return dl
    End Function

    Private Shared Function TempLog() As String
        Dim f As String = Path.GetTempFileName()
        File.Delete(f)
        Return f
    End Function

    Private Shared Function IntParm(ByVal strName As String, ByVal dir As ParameterDirection, Optional ByVal value As Object = Nothing) As OdbcParameter
        Dim p As New OdbcParameter(strName, OdbcType.Int)
        p.Direction = dir
        p.Value = value
        Return p
    End Function

    <Fact>
    Public Sub ExecSQLFillsTheNamedTableAndRefillsOnlyThatTable()
        Db("DROP TABLE IF EXISTS dl_fill")
        Db("CREATE TABLE dl_fill (id integer, name varchar(20))")
        For i As Integer = 1 To 3
            Db("INSERT INTO dl_fill VALUES (?, ?)", i, "n" & i)
        Next
        Dim ds As New DataSet
        ds.Tables.Add("other").Columns.Add("x")
        ds.Tables("other").Rows.Add("keep")
        Dim dl As DataLayer.DataLayer = Layer()
        Dim n As Integer
        dl.ExecSQL("SELECT id, name FROM dl_fill ORDER BY id", n, True, ds, "items")
        Assert.Equal(0, dl.LastErr)
        Assert.Equal(3, n)
        Assert.Equal("n2", ds.Tables("items").Rows(1)("name"))

        Db("INSERT INTO dl_fill VALUES (?, ?)", 4, "n4")
        dl.ClearDataTableIfExists = True
        dl.ExecSQL("SELECT id, name FROM dl_fill ORDER BY id", n, True, ds, "items")
        Assert.Equal(4, n)
        Assert.Equal(4, ds.Tables("items").Rows.Count)
        Assert.Equal(1, ds.Tables("other").Rows.Count)
        ' Without the clear flag the rows are added to those already there.
        dl.ClearDataTableIfExists = False
        dl.ExecSQL("SELECT id, name FROM dl_fill ORDER BY id", n, True, ds, "items")
        Assert.Equal(8, ds.Tables("items").Rows.Count)
    End Sub

    <Fact>
    Public Sub ExecSQLWithoutDataSetReturnsAffectedRows()
        Db("DROP TABLE IF EXISTS dl_count")
        Db("CREATE TABLE dl_count (qty integer)")
        Dim dl As DataLayer.DataLayer = Layer()
        Dim n As Integer
        dl.ExecSQL("INSERT INTO dl_count SELECT generate_series(1, 3)", n, False)
        Assert.Equal(3, n)
        dl.ExecSQL("UPDATE dl_count SET qty = qty * 10 WHERE qty >= 2", n, False)
        Assert.Equal(2, n)
        Assert.Equal(0, dl.LastErr)
        Assert.Equal(51L, Convert.ToInt64(Db("SELECT sum(qty) FROM dl_count")))
    End Sub

    <Fact>
    Public Sub ExecSPCallsFunctionWithInputAndOutputParameters()
        Db("CREATE OR REPLACE FUNCTION dl_double(a integer, OUT b integer) AS $$ SELECT a * 2 $$ LANGUAGE sql")
        Dim dl As DataLayer.DataLayer = Layer()
        Dim a As OdbcParameter = IntParm("a", ParameterDirection.Input)
        Dim n As Integer
        ' The same instance runs the procedure again with the same input parameter object.
        For Each intA As Integer In {21, 5}
            a.Value = intA
            dl.InputCommandParms(a)
            dl.InputCommandParms(IntParm("b", ParameterDirection.Output))
            dl.ExecSP("dl_double", n, False)
            Assert.Equal(0, dl.LastErr)
            Dim b As New OdbcParameter("b", OdbcType.Int)
            dl.OutputCommandParms(b)
            Assert.Equal(intA * 2, CInt(b.Value))
        Next
    End Sub

    <Fact>
    Public Sub ExecSPFillsDataSetFromRoutineRows()
        Db("CREATE OR REPLACE FUNCTION dl_series(n integer) RETURNS TABLE (i integer) AS $$ SELECT generate_series(1, n) $$ LANGUAGE sql")
        Db("CREATE OR REPLACE FUNCTION dl_pair() RETURNS TABLE (i integer) AS $$ SELECT generate_series(1, 2) $$ LANGUAGE sql")
        Dim dl As DataLayer.DataLayer = Layer()
        dl.InputCommandParms(New OdbcParameter() {IntParm("n", ParameterDirection.Input, 3)})
        Dim ds As DataSet = Nothing
        Dim n As Integer
        dl.ExecSP("dl_series", n, True, ds, "series")
        Assert.Equal(0, dl.LastErr)
        Assert.Equal(3, n)
        Assert.Equal(3, CInt(ds.Tables("series").Rows(2)("i")))
        ' Then a routine without parameters on the same instance: n is not sent again.
        dl.ExecSP("dl_pair", n, True, ds, "pair")
        Assert.Equal(0, dl.LastErr)
        Assert.Equal(2, n)
        Assert.Equal(2, ds.Tables("pair").Rows.Count)
    End Sub

    <Fact>
    Public Sub ExecSPReturnValueParameterTakesTheResult()
        ' A ReturnValue parameter turns the call into {? = CALL name (?)}.
        Db("CREATE OR REPLACE FUNCTION dl_double(a integer, OUT b integer) AS $$ SELECT a * 2 $$ LANGUAGE sql")
        Dim dl As DataLayer.DataLayer = Layer()
        dl.InputCommandParms(IntParm("r", ParameterDirection.ReturnValue))
        dl.InputCommandParms(IntParm("a", ParameterDirection.Input, 5))
        Dim n As Integer
        dl.ExecSP("dl_double", n, False)
        Dim r As New OdbcParameter("r", OdbcType.Int)
        dl.OutputCommandParms(r)
        Assert.Equal(0, dl.LastErr)
        Assert.Equal(10, CInt(r.Value))
    End Sub

    Private Shared Function Built(ByVal opt As DBCnnOpt, ByVal strDrv As String, ByVal strSvr As String, ByVal lngPort As Long, ByVal strDB As String, ByVal strUsr As String, ByVal strPwd As String, Optional ByVal strProvider As String = "") As OpenDBConnection.OpenDBConnection
        Dim o As New OpenDBConnection.OpenDBConnection(False, False, "")
        With o
            .ConnectDBOpt = opt
            .Driver = strDrv
            .Provider = strProvider
            .ServerName = strSvr
            .PortNo = lngPort
            .ConnectDB = strDB
            .UserID = strUsr
            .UserPassword = strPwd
        End With
        Return o
    End Function

    <Fact>
    Public Sub BuildupConnectionStringForEachProviderKind()
        Assert.Equal("Driver={MySQL};Server=m1;Port=3306;Option=131072;Stmt=;Database=shop;Uid=u;Pwd=p",
                     Built(DBCnnOpt.MYSQL_ODBC, "MySQL", "m1", 0, "shop", "u", "p").BuildupConnectionString())
        Assert.Equal("dsn=sales;uid=u;pwd=p", Built(DBCnnOpt.DSN, "", "", 0, "sales", "u", "p").BuildupConnectionString())
        Assert.Equal("dsn=sales", Built(DBCnnOpt.DSN, "", "", 0, "sales", "", "").BuildupConnectionString())
        Assert.Equal("driver={PostgreSQL Unicode};server=pg1;database=rptdb;uid=u;pwd=p",
                     Built(DBCnnOpt.ODBC, "PostgreSQL Unicode", "pg1", 5432, "rptdb", "u", "p").BuildupConnectionString())
        Assert.Equal("driver={Text};dbq=/data", Built(DBCnnOpt.ODBC, "Text", "", 0, "/data", "", "").BuildupConnectionString())
        Assert.Equal("Provider=sqloledb;Data Source=s1,1500;Initial Catalog=d;User Id=u;Password=p;connect timeout=60;integrated security=SSPI;persist security info=true",
                     Built(DBCnnOpt.MS_SQL_OLEDB, "", "s1", 1500, "d", "u", "p").BuildupConnectionString())
        Assert.Equal("Network Library=dbmssocn;Data Source=s1,1433;User ID=u;Password=p;database=d;connect timeout=60;integrated security=SSPI;persist security info=true",
                     Built(DBCnnOpt.MS_SQL_CLIENT, "", "s1", 0, "d", "u", "p").BuildupConnectionString())
        Assert.Equal("Data Source=orcl;User Id=u;Password=p;Integrated Security=True",
                     Built(DBCnnOpt.ORACLE_CLIENT, "", "orcl", 0, "", "u", "p").BuildupConnectionString())
        Assert.Equal("Provider=prov;Server=s1;Database=d;User Id=u",
                     Built(DBCnnOpt.OLEDB, "", "s1", 0, "d", "u", "", "prov").BuildupConnectionString())
    End Sub

    <Fact>
    Public Sub BuildupConnectionStringMissingValueGivesItsErrorCode()
        Dim cases As Object()() = {
            New Object() {Built(DBCnnOpt.MYSQL_ODBC, "", "m1", 0, "shop", "u", "p"), -3, "No driver information provided for connection!"},
            New Object() {Built(DBCnnOpt.MS_SQL_CLIENT, "", "", 0, "d", "u", "p"), -4, "No server name provided for connection!"},
            New Object() {Built(DBCnnOpt.ORACLE_CLIENT, "", "orcl", 0, "", "", "p"), -5, "No user id provided for connection!"},
            New Object() {Built(DBCnnOpt.DSN, "", "", 0, "", "u", "p"), -6, "No database name provided for connection!"},
            New Object() {Built(DBCnnOpt.OLEDB, "", "s1", 0, "d", "u", "p"), -8, "No provider information provided for connection!"},
            New Object() {Built(DBCnnOpt.ODBC, "PostgreSQL Unicode", "", 0, "", "u", "p"), -9, "No database and server provided for connection!"},
            New Object() {Built(DBCnnOpt.NIL, "d", "s", 0, "db", "u", "p"), -2, "No match database option found for connection!"}}
        For Each c As Object() In cases
            Dim o As OpenDBConnection.OpenDBConnection = CType(c(0), OpenDBConnection.OpenDBConnection)
            Assert.Equal("", o.BuildupConnectionString())
            Assert.Equal(c(1), o.LastErr)
            Assert.Equal(c(2), o.LastException.Message)
            Assert.Equal("OpenDBConnection", o.ErrorSource)
        Next
        ' Once the missing value is set, the same object builds the string.
        Dim objRetry As OpenDBConnection.OpenDBConnection = CType(cases(0)(0), OpenDBConnection.OpenDBConnection)
        objRetry.Driver = "MySQL"
        Assert.Equal("Driver={MySQL};Server=m1;Port=3306;Option=131072;Stmt=;Database=shop;Uid=u;Pwd=p", objRetry.BuildupConnectionString())
        Assert.Equal(0, objRetry.LastErr)
    End Sub

    <Fact>
    Public Sub OdbcOptionWithPostgreSQLDriverOpensConnection()
        ' The ODBC option sends no port key, so the port rides in the server value. The first
        ' open has neither server nor database and fails; the same object opens once they are set.
        Dim o As OpenDBConnection.OpenDBConnection = Built(DBCnnOpt.ODBC, "PostgreSQL Unicode", "", 0, "", "rpt", "rptpw")
        Dim cn As OdbcConnection = Nothing
        o.OpenConnection(cn)
        Assert.Equal(-9, o.LastErr)
        Assert.Null(cn)
        o.ServerName = PgServer
        o.ConnectDB = "rptdb"
        o.OpenConnection(cn)
        Try
            Assert.Equal(0, o.LastErr)
            Assert.Equal(ConnectionState.Open, cn.State)
            Using cmd As New OdbcCommand("SELECT inet_server_port()", cn)
                Assert.Equal(Environment.GetEnvironmentVariable("TRPT_PG_PORT"), cmd.ExecuteScalar().ToString())
            End Using
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

        ' The same holds for a user-defined string whose open failed.
        Dim objUser As New OpenDBConnection.OpenDBConnection(False, False, "", Cs.Replace("Pwd=rptpw", "Pwd=wrongpw"))
        objUser.OpenConnection(cn)
        Assert.Equal(-1, objUser.LastErr)
        objUser.UserDefinedConnectString = Cs
        objUser.OpenConnection(cn)
        Assert.Equal(0, objUser.LastErr)
        Assert.Equal(ConnectionState.Open, cn.State)
        cn.Close()
    End Sub

    <Fact>
    Public Sub ErrorsAreReportedAndLoggedWithoutThrowing()
        Dim strLog As String = TempLog()
        Dim n As Integer = 7
        Dim dl As DataLayer.DataLayer = Layer(strLog)
        dl.ExecSQL("SELEC 1", n, False)
        Assert.Equal(-1, dl.LastErr)
        Assert.IsType(Of OdbcException)(dl.LastException)
        Assert.Equal("DataLayer", dl.ErrorSource)
        Assert.Equal(7, n)
        Dim strBadStatement As String = dl.LastException.Message

        For Each strDrvPwd As String() In {New String() {"PostgreSQL Unicode", "wrongpw"}, New String() {"No Such Driver", "rptpw"}}
            Dim bad As New DataLayer.DataLayer(False, True, strLog, True, DBCnnOpt.ODBC, strDrvPwd(0), "", PgServer, "rpt", strDrvPwd(1), "rptdb")
            bad.ExecSQL("SELECT 1", n, False)
            Assert.Equal(-1, bad.LastErr)
            Assert.IsType(Of OdbcException)(bad.LastException)
            Assert.Equal("OpenDBConnection", bad.ErrorSource)
        Next

        Dim strText As String = File.ReadAllText(strLog)
        Assert.Contains("Error occurs in ExecSQL_ODBC in DataLayer on ", strText)
        Assert.Contains(strBadStatement, strText)
        Assert.Equal(2, strText.Split({"Error occurs in OpenDBConnection_ODBC in OpenDBConnection on "}, StringSplitOptions.None).Length - 1)
        File.Delete(strLog)
    End Sub

    <Fact>
    Public Sub ErrorLogFileAppendsModuleTimeAndMessage()
        Dim strLog As String = TempLog()
        Dim objLog As New ErrorLogFile.ErrorLogFile(strLog)
        objLog.ErrModuleName = "ModA"
        objLog.ErrMessage = "first"
        objLog.WriteToErrorLog()
        objLog.ErrModuleName = "ModB"
        objLog.ExceptionObject = New InvalidOperationException("second")
        objLog.WriteToErrorLog()
        Assert.Equal(0, objLog.LastError)

        Dim lines As String() = File.ReadAllLines(strLog)
        Assert.StartsWith("Error occurs in ModA on ", lines(0))
        Dim dtLogged As Date = Date.Parse(lines(0).Substring("Error occurs in ModA on ".Length))
        Assert.True(Math.Abs((Date.Now - dtLogged).TotalMinutes) < 2)
        Assert.Equal({"Error Description :- ", "first", New String("-"c, 80)}, lines.Skip(1).Take(3).ToArray())
        Assert.StartsWith("Error occurs in ModB on ", lines(4))
        Assert.StartsWith("System.InvalidOperationException: second", lines(6))
        File.Delete(strLog)

        Dim objBlank As New ErrorLogFile.ErrorLogFile(" ")
        objBlank.WriteToErrorLog()
        Assert.Equal(-1, objBlank.LastError)
    End Sub

    ' Which provider an option reaches shows in the log's module name. OLE DB fails inside
    ' DataLayer itself (Mono has no OleDb); App.config keeps the process alive when the half-built
    ' OleDb and Oracle objects fail in their finalizers.
    <Fact>
    Public Sub EachOptionReachesTheProviderOfItsConnectionString()
        Dim groups As New Dictionary(Of String, DBCnnOpt()) From {
            {"OpenDBConnection_ODBC in OpenDBConnection", {DBCnnOpt.MS_SQL, DBCnnOpt.MS_ACCESS, DBCnnOpt.VFP_DBC, DBCnnOpt.VFP_DBF, DBCnnOpt.MS_EXCEL,
                                                          DBCnnOpt.MYSQL_ODBC, DBCnnOpt.ORACLE_ODBC, DBCnnOpt.DSN, DBCnnOpt.TEXT, DBCnnOpt.ODBC}},
            {"_OLEDB in DataLayer", {DBCnnOpt.MS_SQL_OLE_ODBC, DBCnnOpt.MS_SQL_OLEDB, DBCnnOpt.MS_ACCESS_OLEDB, DBCnnOpt.VFP_OLEDB,
                                     DBCnnOpt.MS_EXCEL_OLEDB, DBCnnOpt.MYSQL_OLEDB, DBCnnOpt.ORACLE_OLEDB, DBCnnOpt.OLEDB}},
            {"OpenConnection_MSSQL in OpenDBConnection", {DBCnnOpt.MS_SQL_CLIENT}},
            {"OpenDBConnection_ORACLE in OpenDBConnection", {DBCnnOpt.ORACLE_CLIENT}}}
        For Each g As KeyValuePair(Of String, DBCnnOpt()) In groups
            For Each opt As DBCnnOpt In g.Value
                For Each blnSP As Boolean In {False, True}
                    Dim strLog As String = TempLog()
                    Dim dl As New DataLayer.DataLayer(False, True, strLog, True, opt, "No Such Driver", "prov", "nohost", "u", "p", "nodb")
                    Dim n As Integer
                    If blnSP Then
                        dl.InputCommandParms(IntParm("a", ParameterDirection.Input, 1))
                        dl.ExecSP("f", n, False)
                    Else
                        dl.ExecSQL("SELECT 1", n, False)
                    End If
                    Assert.Equal(-1, dl.LastErr)
                    Assert.Contains(g.Key, File.ReadAllText(strLog))
                    File.Delete(strLog)
                Next
            Next
        Next

        ' NIL is in no group: nothing runs and nothing is reported.
        Dim nil As New DataLayer.DataLayer(False, True, "", True, DBCnnOpt.NIL, "d", "", "s", "u", "p", "db")
        Dim intRtn As Integer = 5
        nil.ExecSQL("SELECT 1", intRtn, False)
        Assert.Equal(5, intRtn)
        Assert.Equal(0, nil.LastErr)
        Assert.Null(nil.LastException)
    End Sub
End Class
