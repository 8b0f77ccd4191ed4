Imports System.IO

''' <summary>
''' Each report test runs the example program in its own process and reads the exit code, the
''' output, the error output and the files it writes.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' The folder the report files are written to; NewReport creates it so that writes there can
    ''' succeed.
    ''' </summary>
    Private Const ReportFolder As String = "/tmp/welnono/Reports/"

    ''' <summary>
    ''' Adds a report master row with a fresh code, title "T"+code, file "F"+code, the given format
    ''' and the data-source flag, and returns the code.
    ''' </summary>
    Private Function NewReport(ByVal strFormat As String, ByVal strDSReq As String) As String
        Dim strCode As String = NewId()
        Exec("INSERT INTO dbo.SAM_tRptMaster VALUES (@p0, @p1, @p2, @p3, @p4)", strCode, "T" & strCode, "F" & strCode, strFormat, strDSReq)
        Directory.CreateDirectory(ReportFolder)
        Return strCode
    End Function

    <Fact>
    Public Sub ViewReport_RendersParametersIntoReportFolder()
        Dim strCode As String = NewReport("PDF", "Y")
        Dim strUnqId As String = NewId()
        ' Parameters go as @name=value. "R&D" checks that the ampersand survives as it is in the
        ' rendered file and escaped as &amp; in the stored ParamXml.
        Dim strRun() As String = RunExample("Report", "ViewReport", strUnqId, strCode, "USR1", "@BrID=001", "@PrdID=PDC", "@Branch=R&D", "OPT")
        ' The output name is the title, then the user, then the format.
        Assert.EndsWith("/welnono/Reports/T" & strCode & "USR1.PDF" & vbLf, strRun(1))
        Dim strText As String = File.ReadAllText(ReportFolder & "T" & strCode & "USR1.PDF")
        Assert.Contains("Report: /WELNONO/F" & strCode & vbLf & "Format: PDF", strText)
        ' After the given parameters a p_ConString parameter is expected, taken from the
        ' connection string.
        Assert.Contains("BrID = 001" & vbLf & "PrdID = PDC" & vbLf & "Branch = R&D" & vbLf & "p_ConString = Host=127.0.0.1", strText)
        Assert.EndsWith("<@Branch>R&amp;D</@Branch></TBLCONTROL>", Exec("SELECT ParamXml FROM dbo.SAM_tRptRequest WHERE UnqID = @p0", strUnqId))
    End Sub

    <Fact>
    Public Sub ViewReport_DataSourceWithoutParameters()
        Dim strCode As String = NewReport("CSV", "Y")
        ' Format CSV gives a lowercase .csv name, and p_ConString is added even with no other
        ' parameters.
        Assert.EndsWith("/welnono/Reports/T" & strCode & "USR1.csv" & vbLf, RunExample("Report", "ViewReport", NewId(), strCode, "USR1")(1))
        Assert.Contains("p_ConString = ", File.ReadAllText(ReportFolder & "T" & strCode & "USR1.csv"))
    End Sub

    <Fact>
    Public Sub ViewReport_UnknownCodeTitleOutOfFolderOrUnwritableRaises()
        ' An unknown code gives exit code 1, no output, and its message on the error stream.
        Assert.Equal({"1", "", "error: ReportCode is not valid." & vbLf}, RunExample("Report", "ViewReport", NewId(), NewId(), "USR1"))
        ' A user name with path parts is rejected before anything is written.
        Assert.Equal({"1", "", "error: Report file name is not valid." & vbLf}, RunExample("Report", "ViewReport", NewId(), NewReport("PDF", "N"), "/../../x"))
        Dim strCode As String = NewId()
        Exec("INSERT INTO dbo.SAM_tRptMaster VALUES (@p0, @p1, @p2, 'PDF', 'N')", strCode, "NoFolder/T" & strCode, "F" & strCode)
        ' A title inside a folder that does not exist fails on the write itself.
        Assert.StartsWith("error: Could not find a part of the path", RunExample("Report", "ViewReport", NewId(), strCode, "USR1")(2))
    End Sub

    <Fact>
    Public Sub FnCusEnqRpt_RendersIntoOutputFolder()
        Dim strCode As String = NewReport("PDF", "N")
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), NewId()) & "/"
        Directory.CreateDirectory(strFolder)
        ' The printed path uses backslashes, while the file is written to strFolder under the
        ' given name.
        Assert.Equal("\welnono\RegularReports\Daily.PDF" & vbLf, RunExample("Report", "FnCusEnqRpt", "1", NewId(), "R1", strCode, strFolder, "Daily", "Format=PDF", "BrID=001")(1))
        Dim strText As String = File.ReadAllText(strFolder & "Daily.PDF")
        ' The header says HTML while the Format=PDF parameter passes through to the report.
        Assert.Contains("Report: /WELNONO/F" & strCode & vbLf & "Format: HTML", strText)
        Assert.Contains("Format = PDF" & vbLf & "BrID = 001", strText)
        ' An unknown code prints "(Nothing)" instead of raising.
        Assert.Equal("(Nothing)" & vbLf, RunExample("Report", "FnCusEnqRpt", "1", NewId(), "R1", NewId(), strFolder, "Daily", "Format=PDF")(1))
        ' With no Format parameter the name still ends in .PDF.
        Assert.Equal("\welnono\RegularReports\Weekly.PDF" & vbLf, RunExample("Report", "FnCusEnqRpt", "1", NewId(), "R1", strCode, strFolder, "Weekly")(1))
        Assert.StartsWith("error: Could not find a part of the path", RunExample("Report", "FnCusEnqRpt", "1", NewId(), "R1", strCode, strFolder & "NoFolder/", "Daily", "Format=PDF")(2))
    End Sub
End Class
