' Prints a query's rows through vb_alt: vbalt_example "<connection string>" "<query>" [html]
' Errors go to the log (vbalt_example.log in the current folder) with the message box off.
Module Program
    Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: vbalt_example ""<connection string>"" ""<query>"" [html]")
            Environment.Exit(2)
        End If
        g_error_visible = False
        g_logger = New cLogger With {.User = Environment.UserName, .Program = "vbalt_example",
                                     .System_Renamed = GetComputerName(), .LogFile = "vbalt_example.log"}
        g_logger.Start()
        Dim da As New cDataAcces
        If da.Sql_connect(args(0)) Then
            Console.Error.WriteLine("Nem sikerült kapcsolódni (vbalt_example.log).")
            Environment.Exit(1)
        End If
        Dim eType As cDataAcces.StringHandling = If(args.Length > 2 AndAlso args(2) = "html", cDataAcces.StringHandling.SH_GetHTML, cDataAcces.StringHandling.SH_GetCSV)
        Dim sRows As String = da.GetString(args(1), "", cDataAcces.QueryOptions.QO_UseText, eType)
        Console.WriteLine(sRows)
        g_logger.LogIt(0, cLogger.EventTypes.Information, "Lekérdezés: " & args(1) & " (" & Len(sRows) & " karakter)")
        da.DisConnect()
        If g_IsError Then Environment.Exit(1)
    End Sub
End Module
