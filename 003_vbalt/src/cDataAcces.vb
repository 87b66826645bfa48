' Wraps one SqlConnection and runs text, stored-procedure or table-direct commands against SQL
' Server. Depending on the method, it returns filled DataTables, dictionaries of rows,
' tab-separated or HTML table text, or a success flag. Sql_connect must run first to set the
' connection string and open DbConnection1. The query methods reopen the connection if it has
' closed, but Execute and ExecSPOutput use it as they find it. Every command method builds a fresh
' SqlCommand, lets CollectParams turn an ArrayList of Object arrays into SqlParameters, and casts
' a QueryOptions value to CommandType, while the public fields ad and dt are replaced by each
' call.
Imports System
Imports System.Collections
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient

Public Class cDataAcces
    Private Const C_CLASSNAME As String = "cDataAcces"

    ''' <summary>
    ''' Used as CommandTimeout; in ADO.NET a value of 0 makes the command wait with no time limit.
    ''' </summary>
    Private Const C_COMMAND_TIMEOUT As Short = 0
    ''' <summary>
    ''' The single connection shared by every method here, opened by Sql_connect or on demand by the
    ''' query methods.
    ''' </summary>
    Public DbConnection1 As New SqlConnection
    ''' <summary>
    ''' Replaced by each query method, so after a call it holds that call's adapter, already
    ''' disposed.
    ''' </summary>
    Public ad As SqlDataAdapter
    ''' <summary>
    ''' Filled by GetArray_m and GetString; GetRecordSet_m and GetUpdRecordSet take their own dt
    ''' parameter, which hides this field.
    ''' </summary>
    Public dt As DataTable
    Private m_sServerName As String
    Public Property ServerName() As String
        Get
            Return m_sServerName
        End Get
        Set(ByVal value As String)
            m_sServerName = value
        End Set
    End Property
    Private mcstrMod_m As String
    Public Property McstrMod() As String
        Get
            McstrMod = mcstrMod_m
        End Get
        Set(ByVal Value As String)
            mcstrMod_m = Value
        End Set
    End Property
    ''' <summary>
    ''' The values match System.Data.CommandType (TableDirect, Text, StoredProcedure), so the
    ''' methods assign them straight to SqlCommand.CommandType; QO_UseDefault and QO_TRAN both mean
    ''' plain text.
    ''' </summary>
    Public Enum QueryOptions
        QO_UseTable = &H200 'CommandType.TableDirect
        QO_UseText = 1 'CommandType.Text
        QO_UseStoredProc = 4 'CommandType.StoredProcedure
        QO_UseDefault = QO_UseText
        QO_TRAN = QO_UseText
    End Enum

    Public Enum StringHandling 'Add additional string types to the list for readability
        ''' <summary>
        ''' GetString treats any value other than SH_GetHTML as CSV.
        ''' </summary>
        SH_GetCSV = 1 'CommaSeparatedValues
        SH_GetHTML = 2 'Parse Data as HTML code
    End Enum

    ''' <summary>
    ''' Returns True when connecting failed and False on success. An open connection is closed first
    ''' because ADO.NET refuses a new ConnectionString while the connection is open.
    ''' </summary>
    Public Function Sql_connect(ByVal sConnString As String) As Boolean
        Dim Sql_connect_Err As Boolean = False
        Try
            If DbConnection1.State = ConnectionState.Open Then
                DbConnection1.Close()
                DbConnection1.ConnectionString = sConnString
                DbConnection1.Open()
            Else
                DbConnection1.ConnectionString = sConnString
                DbConnection1.Open()
            End If
        Catch ex As Exception
            Sql_connect_Err = True
            ErrorMsg(Err.Number, "Hiba az Sql szerver kapcsolódás folyamán. > " & ex.Message, "Sql_connect", C_CLASSNAME, "")
        End Try
        Return Sql_connect_Err
    End Function

    Public Sub DisConnect()
        ' Errors from Close are ignored, so this never raises an error to the caller.
        On Error Resume Next

        If DbConnection1.State = ConnectionState.Open Then DbConnection1.Close()

    End Sub

    ''' <summary>
    ''' Fills the caller's DataTable and returns True, or reports through ErrorMsg and returns
    ''' False. The dt argument must already exist because it is cleared before Fill. On failure the
    ''' caller's variable is set to Nothing, since it is passed ByRef.
    ''' </summary>
    Public Function GetRecordSet_m(ByVal sQuery As String, _
                                    ByVal IsCloseConn As Boolean, _
                                    ByVal eType As QueryOptions, _
                                    ByRef dt As DataTable, _
                                    Optional ByVal aParams As ArrayList = Nothing) As Boolean

        ad = New SqlDataAdapter
        Dim sdaCommand As New SqlCommand

        GetRecordSet_m = True
        Try
            ' With IsCloseConn True the connection is closed and reopened even if it was open;
            ' Close on an already closed SqlConnection does not throw.
            If IsCloseConn = True Then
                DbConnection1.Close()
                DbConnection1.Open()
            Else
                If DbConnection1.State = ConnectionState.Closed Then
                    DbConnection1.Open()
                End If
            End If

            If Not IsNothing(aParams) Then CollectParams(sdaCommand, aParams)
            ad.SelectCommand = sdaCommand
            ad.SelectCommand.CommandType = eType
            ad.SelectCommand.CommandText = sQuery
            ad.SelectCommand.Connection = DbConnection1

            dt.Clear()
            ad.Fill(dt)
            GetRecordSet_m = True

        Catch ex As Exception
            GetRecordSet_m = False
            dt = Nothing
            ErrorMsg(Err.Number, "Hiba a adatfelolvasás folyamán. > " & ex.Message, "GetRecordSet", C_CLASSNAME, "")
        Finally
            ' The adapter and command are disposed whether or not Fill succeeded, while the rows
            ' Fill copied into dt remain.
            ad.Dispose()
            sdaCommand.Dispose()
        End Try
    End Function

    Public Sub PutRecordset(ByRef rs As DataTable, _
                             Optional ByVal sConnect As String = "")

        On Error GoTo L0

        Exit Sub
L0:

    End Sub
    ''' <summary>
    ''' Runs a command that returns no rows. It does not open DbConnection1, so Sql_connect or a
    ''' query method must have left it open; otherwise ExecuteNonQuery throws and the result is
    ''' False. Failures surface only through the False return, not through ErrorMsg.
    ''' </summary>
    Public Function Execute(ByVal sQuery As String, _
                             ByVal IsCloseConn As Boolean, _
                             ByRef eType As QueryOptions, _
                             Optional ByVal aParams As ArrayList = Nothing) As Boolean

        Dim cmd As SqlCommand = New SqlCommand
        cmd.Connection = DbConnection1
        If Not IsNothing(aParams) Then CollectParams(cmd, aParams)
        cmd.CommandText = sQuery
        cmd.CommandType = eType
        cmd.CommandTimeout = C_COMMAND_TIMEOUT

        Try
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cmd = Nothing
            Execute = True
        Catch ex As Exception
            cmd.Dispose()
            cmd = Nothing
            Execute = False
        End Try

    End Function
    ''' <summary>
    ''' Runs the query into a new table held in the dt field and adds each of its rows to the
    ''' caller's dictionary. On any failure it reports through ErrorMsg and returns False, and rd
    ''' keeps whatever rows were added before the error.
    ''' </summary>
    Public Function GetArray_m(ByVal sQuery As String, _
                           ByVal sConnect As String, ByRef eType As QueryOptions, ByRef rd As Dictionary(Of Integer, DataRow), _
                           Optional ByVal aParams As ArrayList = Nothing) As Boolean
        Dim iCount As Integer
        dt = New DataTable("Alt")
        ad = New SqlDataAdapter
        Dim sdaCommand As New SqlCommand
        GetArray_m = True
        Try
            If DbConnection1.State = ConnectionState.Closed Then
                DbConnection1.Open()
            End If

            If Not IsNothing(aParams) Then CollectParams(sdaCommand, aParams)
            ad.SelectCommand = sdaCommand
            ad.SelectCommand.CommandType = eType
            ad.SelectCommand.CommandText = sQuery
            ad.SelectCommand.Connection = DbConnection1

            dt.Clear()
            ad.Fill(dt)
            Dim dRowView As Data.DataRow
            For iCount = 0 To dt.Rows.Count - 1
                dRowView = dt.Rows(iCount)
                ' Keys run from 0 to row count minus one. rd must be created by the caller,
                ' and a key already present makes Add throw, which ends the loop and returns False.
                rd.Add(iCount, dRowView)
            Next
        Catch ex As Exception
            GetArray_m = False
            ErrorMsg(Err.Number, "Hiba a adatfelolvasás folyamán. > " & ex.Message, "GetArray_m", C_CLASSNAME, "")
        Finally
            ad.Dispose()
            sdaCommand.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Each conversion call below covers every row of the table its row belongs to, so the returned
    ''' text is what the loop's last call produced. An empty result or any failure yields an empty
    ''' string.
    ''' </summary>
    Public Function GetString(ByVal sQuery As String, _
                                ByVal sConnect As String, _
                                ByRef eType As QueryOptions, _
                                ByRef eStringType As StringHandling, _
                                Optional ByVal aParams As ArrayList = Nothing) As String


        Dim iCount As Integer
        Dim sResult As String
        dt = New DataTable
        ad = New SqlDataAdapter
        Dim sdaCommand As New SqlCommand
        sResult = ""
        Try
            If DbConnection1.State = ConnectionState.Closed Then
                DbConnection1.Open()
            End If

            If Not IsNothing(aParams) Then CollectParams(sdaCommand, aParams)
            ad.SelectCommand = sdaCommand
            ad.SelectCommand.CommandType = eType
            ad.SelectCommand.CommandText = sQuery
            ad.SelectCommand.Connection = DbConnection1

            dt.Clear()
            ad.Fill(dt)
            Dim drTemp As DataRow
            ' Checking the row count keeps ConvertToHTML off an empty table, where cutting 8
            ' characters from an empty string would make Left throw.
            If dt.Rows.Count > 0 Then
                For iCount = 0 To dt.Rows.Count - 1
                    If eStringType = StringHandling.SH_GetHTML Then
                        drTemp = dt.Rows(iCount)
                        sResult = ConvertToHTML(drTemp)
                    Else
                        drTemp = dt.Rows(iCount)
                        sResult = ConvertToCSV(drTemp)
                    End If
                Next
            End If

        Catch ex As Exception
            sResult = ""
            dt = Nothing
            ErrorMsg(Err.Number, "Hiba a adatfelolvasás folyamán. > " & ex.Message, "GetString", C_CLASSNAME, "")
        Finally
            ' dt is Nothing here only after the Catch; otherwise the dt field is disposed once the
            ' string has been built.
            If dt IsNot Nothing Then dt.Dispose()
            ad.Dispose()
            sdaCommand.Dispose()
            GC.Collect()
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Builds tab-separated text from the whole table that rs belongs to. With includeHeaders True
    ''' it gives only the column names, for example Id, a tab, then Name. Otherwise it gives every
    ''' row's values joined by tabs, with the rows appended directly one after another.
    ''' </summary>
    Public Function ConvertToCSV(ByRef rs As DataRow, Optional ByVal includeHeaders As Boolean = False) As String
        Dim sbBuilder As StringBuilder
        Dim sResult As String = ""
        Dim sResultHdr As String = ""
        Dim sDelimiter As String = vbTab
        Dim sDelim As String = ""

        sbBuilder = New StringBuilder

        If includeHeaders Then
            For Each oCol As DataColumn In rs.Table.Columns
                sbBuilder.Append(sDelim).Append(oCol.ColumnName)
                sDelim = sDelimiter
            Next

            sResultHdr = sbBuilder.ToString
        Else
            For Each oDR As DataRow In rs.Table.Rows
                sDelim = ""
                ' Each row gets a new builder so its text starts empty; the header branch uses
                ' only the first builder.
                sbBuilder = New StringBuilder
                For Each oCol As DataColumn In rs.Table.Columns
                    sbBuilder.Append(sDelim).Append(oDR.Item(oCol.ColumnName))
                    sDelim = sDelimiter
                Next
                sResult = sResult & sbBuilder.ToString & vbNullString
            Next
            sResultHdr = sResult
        End If
        Return sResultHdr

    End Function
    ''' <summary>
    ''' Builds the row and cell markup for every row of rs's table; the caller supplies any
    ''' surrounding table element.
    ''' </summary>
    Public Function ConvertToHTML(ByRef rs As DataRow) As String

        Dim sValue As String = ""
        Dim sDelim As String

        ' Each row ends with "</TD></TR><TR><TD>"; the last row's trailing "<TR><TD>" is cut off.
        For Each oDR As DataRow In rs.Table.Rows
            sDelim = ""
            For Each oCol As DataColumn In rs.Table.Columns
                sValue = sValue & sDelim & oDR.Item(oCol.ColumnName).ToString
                sDelim = "</TD><TD>"
            Next
            sValue = sValue & "</TD></TR><TR><TD>"
        Next

        ' The 8 characters dropped are the final "<TR><TD>". Example: one row with values a and b
        ' gives "a</TD><TD>b</TD></TR><TR><TD>", which becomes "<TR><TD>a</TD><TD>b</TD></TR>".
        sValue = "<TR><TD>" & Left(sValue, Len(sValue) - 8)

        Return sValue

    End Function
    ''' <summary>
    ''' Each ArrayList item must be an Object array ordered name, DbType, size and value, with an
    ''' optional fifth item giving the ParameterDirection; shorter arrays default to Input. The name
    ''' also becomes SourceColumn. On a malformed item the error goes to ErrorMsg, parameters added
    ''' so far stay on the command, and the caller still runs it.
    ''' </summary>
    Private Sub CollectParams(ByRef Cmd As SqlCommand, ByVal ArgParams As ArrayList)

        ' As a Short, the counter limits the loop to 32767 items; more would overflow it.
        Dim iCount As Short
        Dim paramDirect As ParameterDirection
        Dim tmpDBParam As SqlParameter

        Try
            For iCount = 0 To ArgParams.Count - 1
                paramDirect = ParameterDirection.Input
                tmpDBParam = New SqlParameter

                ' The items are late-bound, so any item that is not an Object array fails this
                ' cast and lands in the Catch.
                If CType(ArgParams(iCount), Object()).Length >= 5 Then
                    paramDirect = ArgParams(iCount)(4)
                End If

                tmpDBParam.Direction = paramDirect
                tmpDBParam.ParameterName = ArgParams(iCount)(0)
                tmpDBParam.DbType = ArgParams(iCount)(1)
                tmpDBParam.Value = ArgParams(iCount)(3)
                tmpDBParam.Size = ArgParams(iCount)(2)
                tmpDBParam.SourceColumn = ArgParams(iCount)(0)

                Cmd.Parameters.Add(tmpDBParam)
            Next

        Catch ex As Exception
            ErrorMsg(Err.Number, _
                     "Hiba a paraméterek feldolgozásakor (SQL). > " & ex.Message, _
                     "Collect Parameters", C_CLASSNAME, "")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Execute, including the need for an already open connection; it returns only a
    ''' success flag, with no ErrorMsg report on failure.
    ''' </summary>
    Public Function ExecSPOutput(ByVal sQuery As String, _
                           ByVal sConnect As String, ByRef eType As QueryOptions, _
                           Optional ByRef aParams As ArrayList = Nothing) As Boolean

        Dim cmd As SqlCommand = New SqlCommand
        cmd.Connection = DbConnection1
        If Not IsNothing(aParams) Then CollectParams(cmd, aParams)
        cmd.CommandText = sQuery
        cmd.CommandType = eType
        cmd.CommandTimeout = C_COMMAND_TIMEOUT

        Try
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cmd = Nothing
            ExecSPOutput = True
        Catch ex As Exception
            cmd.Dispose()
            cmd = Nothing
            ExecSPOutput = False
        End Try
    End Function
    ''' <summary>
    ''' Same as GetRecordSet_m, except that it opens DbConnection1 only when closed and never forces
    ''' a reopen. The caller's dt must already exist and is set to Nothing on failure.
    ''' </summary>
    Public Function GetUpdRecordSet(ByVal sQuery As String, ByVal sConnect As String, ByRef eType As QueryOptions, ByRef dt As DataTable, Optional ByVal aParams As ArrayList = Nothing) As Boolean


        ad = New SqlDataAdapter

        Dim sdaCommand As New SqlCommand
        GetUpdRecordSet = True
        Try
            If DbConnection1.State = ConnectionState.Closed Then
                DbConnection1.Open()
            End If

            If Not IsNothing(aParams) Then CollectParams(sdaCommand, aParams)
            ad.SelectCommand = sdaCommand
            ad.SelectCommand.CommandType = eType
            ad.SelectCommand.CommandText = sQuery
            ad.SelectCommand.Connection = DbConnection1

            dt.Clear()
            ad.Fill(dt)
            GetUpdRecordSet = True

        Catch ex As Exception
            GetUpdRecordSet = False
            dt = Nothing
            ErrorMsg(Err.Number, "Hiba a update folyamán. > " & ex.Message, "GetUpDateRecordSet", C_CLASSNAME, "")
        Finally
            ad.Dispose()
            sdaCommand.Dispose()
        End Try

    End Function

End Class
