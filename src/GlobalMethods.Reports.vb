Partial Public Module GlobalMethods

    ''' <summary>
    ''' The rows of sql on con, with the parameters given as name, value pairs.
    ''' </summary>
    Private Function ReportRows(ByVal con As SqlClient.SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As DataTable
        Dim rows As New DataTable
        Dim adapter As New SqlClient.SqlDataAdapter(DestCommand(con, sql, pairs))
        adapter.Fill(rows)
        Return rows
    End Function

    ''' <summary>
    ''' Writes a report into the log folder, replacing the file of the same name.
    ''' </summary>
    Private Sub WriteReport(ByVal folder As String, ByVal fileName As String, ByVal text As Text.StringBuilder)
        If Not folder.EndsWith("\") Then folder &= "\"
        Dim writer As New IO.StreamWriter(folder & fileName, False)
        writer.Write(text.ToString())
        writer.Close()
    End Sub

    ''' <summary>
    ''' For each department, and each instrument within it, the number of documents and of their
    ''' images, with department and grand totals, written to DocCountsReport.txt.
    ''' </summary>
    Public Sub DoDocCountsReport(ByVal con As SqlClient.SqlConnection, ByVal folder As String)
        Dim rows As DataTable = ReportRows(con, "SELECT p.DepartmentName, i.InstrumentCode, COUNT(*) AS Docs, " &
            "SUM((SELECT COUNT(*) FROM Images m WHERE m.DocID = d.DocID)) AS Pics FROM Documents d " &
            "LEFT JOIN Departments p ON p.DepartmentID = d.DepartmentID " &
            "LEFT JOIN DocumentInstruments di ON di.DocID = d.DocID LEFT JOIN Instruments i ON i.InstrumentID = di.InstrumentID " &
            "GROUP BY p.DepartmentName, i.InstrumentCode ORDER BY p.DepartmentName, i.InstrumentCode")
        Dim report As New Text.StringBuilder
        report.AppendLine("Document counts " & Now.ToString())
        report.AppendLine(String.Format("{0,-40}{1,12}{2,12}", "Department / Instrument", "Documents", "Images"))
        Dim department As String = Nothing
        Dim deptDocs, deptImages, totalDocs, totalImages As Integer
        For i As Integer = 0 To rows.Rows.Count
            Dim name As String = If(i < rows.Rows.Count, rows.Rows(i)("DepartmentName") & "", Nothing)
            If department IsNot Nothing AndAlso name <> department Then
                report.AppendLine(String.Format("{0,-40}{1,12}{2,12}", "  Total " & department, deptDocs, deptImages))
                deptDocs = 0
                deptImages = 0
            End If
            If i = rows.Rows.Count Then Exit For
            If name <> department Then report.AppendLine(name)
            department = name
            Dim docs As Integer = CInt(rows.Rows(i)("Docs"))
            Dim images As Integer = CInt(Val(rows.Rows(i)("Pics") & ""))
            report.AppendLine(String.Format("{0,-40}{1,12}{2,12}", "    " & rows.Rows(i)("InstrumentCode"), docs, images))
            deptDocs += docs
            deptImages += images
            totalDocs += docs
            totalImages += images
        Next
        report.AppendLine(String.Format("{0,-40}{1,12}{2,12}", "Total", totalDocs, totalImages))
        WriteReport(folder, "DocCountsReport.txt", report)
    End Sub

    ''' <summary>
    ''' For each recording year, the number of documents in the marriage departments and the
    ''' amount paid, with totals, written to MarriageLicenseBalanceReport.txt.
    ''' </summary>
    Public Sub DoMarriageLicenseBalanceReport(ByVal con As SqlClient.SqlConnection, ByVal folder As String)
        Dim rows As DataTable = ReportRows(con, "SELECT d.RecordDateTime, d.Paid FROM Documents d JOIN Departments p ON p.DepartmentID = d.DepartmentID " &
            "WHERE p.DepartmentName IN (@marriage, @application)", "@marriage", MARRIAGE_DEPT, "@application", MARRIAGE_APP_DEPT)
        WriteReport(folder, "MarriageLicenseBalanceReport.txt", YearBalance("Marriage license balance", rows))
    End Sub

    ''' <summary>
    ''' The same balance for the documents whose instrument's code or name holds TITLE, written to
    ''' TitlesBalancingReport.txt.
    ''' </summary>
    Public Sub DoTitlesBalancingReport(ByVal con As SqlClient.SqlConnection, ByVal folder As String)
        Dim rows As DataTable = ReportRows(con, "SELECT d.RecordDateTime, d.Paid FROM Documents d WHERE d.DocID IN (SELECT di.DocID FROM DocumentInstruments di " &
            "JOIN Instruments i ON i.InstrumentID = di.InstrumentID WHERE i.InstrumentCode LIKE @title OR i.InstrumentName LIKE @title)", "@title", "%TITLE%")
        WriteReport(folder, "TitlesBalancingReport.txt", YearBalance("Titles balancing", rows))
    End Sub

    ''' <summary>
    ''' Counts the documents and adds up the amount paid for each recording year of rows
    ''' (RecordDateTime, Paid), with totals.
    ''' </summary>
    Private Function YearBalance(ByVal title As String, ByVal rows As DataTable) As Text.StringBuilder
        Dim report As New Text.StringBuilder
        report.AppendLine(title & " " & Now.ToString())
        report.AppendLine(String.Format("{0,-10}{1,12}{2,16}", "Year", "Documents", "Paid"))
        For Each balance In From row As DataRow In rows.Rows Group By RecordYear = CDate(row("RecordDateTime")).Year Into Docs = Count(), Paid = Sum(CDec(Val(row("Paid") & ""))) Order By RecordYear
            report.AppendLine(String.Format("{0,-10}{1,12}{2,16:0.00}", balance.RecordYear, balance.Docs, balance.Paid))
        Next
        report.AppendLine(String.Format("{0,-10}{1,12}{2,16:0.00}", "Total", rows.Rows.Count, rows.Rows.Cast(Of DataRow).Sum(Function(row) CDec(Val(row("Paid") & "")))))
        Return report
    End Function

    ''' <summary>
    ''' The ConversionLog's counts by section and type, then each entry other than the start and
    ''' end markers, written to ConversionReport.txt; status shows the progress.
    ''' </summary>
    Public Sub DoConversionReport(ByVal con As SqlClient.SqlConnection, ByVal folder As String, ByVal status As Status)
        Dim report As New Text.StringBuilder
        report.AppendLine("Conversion report " & Now.ToString())
        report.AppendLine(String.Format("{0,-20}{1,-24}{2,10}", "Section", "Type", "Entries"))
        For Each row As DataRow In ReportRows(con, "SELECT ConversionSection, Type, COUNT(*) AS Entries FROM ConversionLog GROUP BY ConversionSection, Type ORDER BY ConversionSection, Type").Rows
            report.AppendLine(String.Format("{0,-20}{1,-24}{2,10}", row("ConversionSection"), row("Type"), row("Entries")))
        Next
        report.AppendLine()

        Dim markers() As String = {EventType.Start_Conversion, EventType.End_Conversion, EventType.Start_Section, EventType.End_Section}.Select(Function(m) m.ToString().Replace("_", " ")).ToArray()
        Dim entries As DataTable = ReportRows(con, "SELECT * FROM ConversionLog WHERE Type NOT IN (@m1, @m2, @m3, @m4) ORDER BY LogId",
                                              "@m1", markers(0), "@m2", markers(1), "@m3", markers(2), "@m4", markers(3))
        For i As Integer = 0 To entries.Rows.Count - 1
            Dim row As DataRow = entries.Rows(i)
            status.UpdateStatus(String.Format("Writing log entry {0} of {1}", i + 1, entries.Rows.Count), False)
            report.AppendLine(String.Format("{0} | {1} | {2} | {3} | original: {4} | new: {5} | {6}", row("DocNumber"), row("ConversionSection"),
                                            row("Type"), row("Comment"), row("OriginalValue"), row("NewValue"), row("Exception")))
        Next
        WriteReport(folder, "ConversionReport.txt", report)
    End Sub

End Module
