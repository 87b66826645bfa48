' cDataAcces against the SQL Server stand-in (started by run.sh test with the seed).
Imports System.Data

''' <summary>
''' Checks cDataAcces against a live database, found through the NYUGTA_SERVER variable (default
''' localhost) and the ActualCeg catalog. Each test opens its own connection through Connected.
''' Parameters go in as an ArrayList of object arrays: name, DbType, size, value and an optional
''' ParameterDirection. The failure cases clear the shared global g_IsError first and then expect it
''' to be set, so that the flag comes only from the call under test.
''' </summary>
Public Class DataAccessTests
    Friend Shared ReadOnly Server As String = If(Environment.GetEnvironmentVariable("NYUGTA_SERVER"), "localhost")
    Friend Shared ReadOnly ConnString As String = "Data Source=" & Server & ";Initial Catalog=ActualCeg;User ID=u;Password=p"

    ''' <summary>
    ''' Turns off the error box so that failures are only logged. It also asserts that Sql_connect
    ''' returned False, which is how a successful connection is reported.
    ''' </summary>
    Private Shared Function Connected() As cDataAcces
        g_error_visible = False
        Dim da As New cDataAcces
        Assert.False(da.Sql_connect(ConnString))
        Return da
    End Function

    <Fact>
    Public Sub Sql_connect_returns_True_and_reports_on_failure()
        Dim da = Connected()
        Assert.Equal(ConnectionState.Open, da.DbConnection1.State)
        da.DisConnect()
        Assert.Equal(ConnectionState.Closed, da.DbConnection1.State)
        g_IsError = False
        ' Port 1 with a two-second timeout makes the connect fail quickly. The failure is reported
        ' as True and through g_IsError.
        Assert.True(New cDataAcces().Sql_connect("Data Source=127.0.0.1,1;Initial Catalog=x;User ID=u;Password=p;Connect Timeout=2"))
        Assert.True(g_IsError)
    End Sub

    <Fact>
    Public Sub GetRecordSet_m_reads_rows_with_and_without_parameters()
        Dim da = Connected()
        Dim dt As New DataTable
        Dim aParams As New ArrayList From {New Object() {"@kod", DbType.String, 30, "5991234000035"}}
        ' The two rows that share this barcode are ordered by CikkID, so the asserted name order
        ' is fixed.
        Assert.True(da.GetRecordSet_m("select CikkNev1 from kerCikk where VonalKod = @kod order by CikkID", False, cDataAcces.QueryOptions.QO_TRAN, dt, aParams))
        Assert.Equal({"Alma piros 1 kg", "Alma zöld 1 kg"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
        ' When the second argument is True, the count is read from column index 1 rather than 0.
        Assert.True(da.GetRecordSet_m("select count(*) from kerAfa", True, cDataAcces.QueryOptions.QO_UseText, dt))
        Assert.Equal(4, CInt(dt.Rows(0)(1)))
    End Sub

    <Fact>
    Public Sub GetRecordSet_m_failure_returns_False_and_Nothing()
        Dim da = Connected()
        Dim dt As New DataTable
        g_IsError = False
        Assert.False(da.GetRecordSet_m("select * from nincs_ilyen", False, cDataAcces.QueryOptions.QO_UseText, dt))
        ' A failed read sets the ByRef table to Nothing, not to an empty table.
        Assert.Null(dt)
        Assert.True(g_IsError)
    End Sub

    <Fact>
    Public Sub GetUpdRecordSet_and_GetArray_m_read_rows_and_report_failure()
        Dim da = Connected()
        Dim dt As New DataTable
        Assert.True(da.GetUpdRecordSet("select Cikkszam from kerCikk where CikkID = @id", "", cDataAcces.QueryOptions.QO_UseText, dt,
                                       New ArrayList From {New Object() {"@id", DbType.Int32, 4, 2}}))
        Assert.Equal("T-0002", dt.Rows(0)(0))
        Dim rd As New Dictionary(Of Integer, DataRow)
        Assert.True(da.GetArray_m("select AfaKulcs from kerAfa order by AfaID", "", cDataAcces.QueryOptions.QO_UseText, rd))
        Assert.Equal(4, rd.Count)
        Assert.Equal(5.0, CDbl(rd(1)(0)))
        rd = New Dictionary(Of Integer, DataRow)
        Assert.True(da.GetArray_m("select AfaKulcs from kerAfa where PenztargepAfakod = @kod", "", cDataAcces.QueryOptions.QO_UseText, rd,
                                  New ArrayList From {New Object() {"@kod", DbType.AnsiString, 20, "3"}}))
        Assert.Equal(18.0, CDbl(rd.Values.Single()(0)))
        g_IsError = False
        Assert.False(da.GetArray_m("select * from nincs_ilyen", "", cDataAcces.QueryOptions.QO_UseText, rd))
        Assert.True(g_IsError)
    End Sub

    <Fact>
    Public Sub Execute_and_ExecSPOutput_write_rows()
        Dim da = Connected()
        ' The code is unique on each run, so rows left by earlier runs never match the later
        ' select.
        Dim kod As String = "T-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.True(da.Execute("insert into kerPenztargepFej (NyugtaSorszam, PenztargepKod, IsStorno) values ('00000/00001', @kod, 0)", False,
                               cDataAcces.QueryOptions.QO_UseText, New ArrayList From {New Object() {"@kod", DbType.AnsiString, 20, kod}}))
        Dim dt As New DataTable
        da.GetRecordSet_m("select PenztargepFejID from kerPenztargepFej where PenztargepKod = @kod", False, cDataAcces.QueryOptions.QO_UseText, dt,
                          New ArrayList From {New Object() {"@kod", DbType.AnsiString, 20, kod}})
        Dim fejId As Integer = CInt(dt.Rows(0)(0))
        ' The output parameter is passed DBNull.Value as its value and marked Output. The other
        ' three entries carry the inputs of the stored procedure.
        Assert.True(da.ExecSPOutput("Kr_InsPenztargepFizmod", "", cDataAcces.QueryOptions.QO_UseStoredProc, New ArrayList From {
            New Object() {"@PenztargepFizmodID", DbType.Int32, 4, DBNull.Value, ParameterDirection.Output},
            New Object() {"@PenztargepFejID", DbType.Int32, 4, fejId},
            New Object() {"@FizmodKod", DbType.AnsiString, 20, "2"},
            New Object() {"@BruttoOsszeg", DbType.Currency, 8, 1234.5}}))
        ' Replace makes the comparison independent of the culture's decimal separator. With one
        ' row, the result is just the two fields joined by a tab.
        Assert.Equal("2" & vbTab & "1234.5", da.GetString("select FizmodKod, BruttoOsszeg from kerPenztargepFizmod where PenztargepFejID = " & fejId, "",
                                                         cDataAcces.QueryOptions.QO_UseText, cDataAcces.StringHandling.SH_GetCSV).Replace(",", "."))
        Assert.False(da.Execute("insert into nincs_ilyen values (1)", False, cDataAcces.QueryOptions.QO_UseText))
        Assert.False(da.ExecSPOutput("Nincs_ilyen_eljaras", "", cDataAcces.QueryOptions.QO_UseStoredProc))
    End Sub

    <Fact>
    Public Sub GetString_joins_rows_as_tab_separated_text_and_as_HTML()
        Dim da = Connected()
        Const sql As String = "select Cikkszam, VonalKod from kerCikk where CikkID in (1, 6) order by CikkID"
        ' Fields in a row are separated by tabs and rows follow each other with no separator. The
        ' NULL barcode of row 6 becomes empty text after its tab.
        Assert.Equal("K-0001" & vbTab & "5991234000011C-0006" & vbTab,
                     da.GetString(sql, "", cDataAcces.QueryOptions.QO_UseText, cDataAcces.StringHandling.SH_GetCSV))
        Assert.Equal("<TR><TD>K-0001</TD><TD>5991234000011</TD></TR><TR><TD>C-0006</TD><TD></TD></TR>",
                     da.GetString(sql, "", cDataAcces.QueryOptions.QO_UseText, cDataAcces.StringHandling.SH_GetHTML))
        ' With no rows, HTML mode returns an empty string and no table markup.
        Assert.Equal("", da.GetString("select Cikkszam from kerCikk where 1 = 0", "", cDataAcces.QueryOptions.QO_UseText, cDataAcces.StringHandling.SH_GetHTML))
    End Sub
End Class
