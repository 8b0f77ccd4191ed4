Imports WELNONO.OM_Reports

''' <summary>
''' Tests of the report screen: initial defaults, fetching and printing rows of
''' dbo.SAM_tPdcChequeDetls, storing the invisible button, list items and small helpers.
''' </summary>
Public Class ReportScreenTests
    Private Function NewScreen() As OM_Report
        Return New OM_Report With {.ScrXmlSchema = Schema("report.xsd"), .ScrXmlCaption = "PDCRPT"}
    End Function

    ''' <summary>
    ''' evDateTime gets a fresh NewId so the row the assign test writes to dbo.SAM_tDBSet can be
    ''' found by it. evBusnsDt is the value the init tests expect back as ToDate.
    ''' </summary>
    Private Function EventVars(ByVal strMnuID As String) As String
        Return "<evScrId>PDCRPT</evScrId><evUsrId>U1</evUsrId><evLogTime>09:00</evLogTime><evDateTime>" & NewId() & "</evDateTime><evUsrBrwLang>en-US</evUsrBrwLang><evBrId>001</evBrId><evBusnsDt>15-12-2026</evBusnsDt><evMnuId>" & strMnuID & "</evMnuId>"
    End Function

    ''' <summary>
    ''' A screen message for branch, account and cheque strPKID, with two unprinted cheques on file.
    ''' </summary>
    Private Function ChequeMessage(ByRef strPKID As String) As String
        Dim strAcct As String = NewId()
        ' Both cheques go into a fresh account in one insert. ExecuteScalar reads only the first
        ' returned key, and the tests treat it as C1's, with C2 holding the next key.
        strPKID = Exec("INSERT INTO dbo.SAM_tPdcChequeDetls (BrID, PrdID, AcctID, BankID, ChqNo, ChqDate, Amount) VALUES ('001', 'PDC', @p0, 'B1', 'C1', '2027-01-10', 100), ('001', 'PDC', @p0, 'B1', 'C2', '2027-02-10', 200) RETURNING PK_ID", strAcct).ToString
        ' The detail carries the branch, the cheque row keyed by strPKID, and btnPrint as the
        ' invisible button in TBLCONTROLDEF.
        Return Message(EventVars("M1"), "<TBLCONTROL><BrID>001</BrID></TBLCONTROL><SAM_tPdcChequeDetls><PK_ID>" & strPKID & "</PK_ID><PrdID>PDC</PrdID><AcctID>" & strAcct & "</AcctID><BankID>B1</BankID></SAM_tPdcChequeDetls><TBLCONTROLDEF><Invisiblebtn>btnPrint</Invisiblebtn></TBLCONTROLDEF>")
    End Function

    <Fact>
    Public Sub FnInitPage_DefaultsAndProductFromMenu()
        ' The upsert keeps the menu's mapping to PDC and DPDC correct even when the row is left
        ' over from an earlier run.
        Exec("INSERT INTO dbo.SAM_tMenuProduct VALUES ('INSCusDDC1', 'PDC', 'DPDC') ON CONFLICT (MnuID) DO UPDATE SET PrdID = 'PDC', DPrdID = 'DPDC'")
        ' The screen's own PrdID, OWN, is expected to be replaced by the menu's product.
        Dim strResult() As String = NewScreen().FnInitPage(Message(EventVars("INSCusDDC1"), "<TBLCONTROL><PrdID>OWN</PrdID></TBLCONTROL>"))
        Assert.Equal("-1", strResult(0))
        ' Both branch fields come from evBrId and ToDate from evBusnsDt; FromDate is a fixed start
        ' when the menu has a product.
        For Each strPair As String() In {({"BrID", "001"}), ({"OprBrID", "001"}), ({"FromDate", "01-01-1900"}), ({"ToDate", "15-12-2026"}), ({"PrdID", "PDC"}), ({"DPrdID", "DPDC"})}
            Assert.Equal(strPair(1), Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/" & strPair(0)))
        Next
        Assert.Null(Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/AsOnDate"))
    End Sub

    <Fact>
    Public Sub FnInitPage_BlankProductKeepsScreensOwn()
        ' A fresh menu id has no product row, so OWN stays in PrdID and FromDate is expected to
        ' equal evBusnsDt instead of the fixed start.
        Dim strResult() As String = NewScreen().FnInitPage(Message(EventVars(NewId()), "<TBLCONTROL><PrdID>OWN</PrdID></TBLCONTROL>"))
        Assert.Equal("OWN", Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/PrdID"))
        Assert.Equal("15-12-2026", Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/FromDate"))
    End Sub

    <Fact>
    Public Sub FnCallFrmUIEvent_FetchFillsGrid()
        Dim strPKID As String = Nothing
        Dim strResult() As String = NewScreen().FnCallFrmUIEvent(ChequeMessage(strPKID), "btnFetch", "Click")
        Assert.Equal("-1", strResult(0))
        Assert.Equal("C|Y", Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROLDEF/DynTlBrChange"))
        ' DataGrid1 holds a whole XML document of the grid rows in attribute form, which Field
        ' parses again.
        Dim strGrid As String = Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROLDEF/DataGrid1")
        ' C1 is found by its key and C2 as the second Table element, so both cheques are expected,
        ' in insert order.
        Assert.Equal("C1", Field(strGrid, "/NewDataSet/Table[@PK_ID='" & strPKID & "']/@ChqNo"))
        Assert.Equal("C2", Field(strGrid, "/NewDataSet/Table[2]/@ChqNo"))
    End Sub

    <Fact>
    Public Sub FnCallFrmUIEvent_NoneFoundGivesV017()
        ' A fresh account with no cheques, and no PK_ID in the detail.
        Dim strMsg As String = Message(EventVars("M1"), "<TBLCONTROL><BrID>001</BrID></TBLCONTROL><SAM_tPdcChequeDetls><PrdID>PDC</PrdID><AcctID>" & NewId() & "</AcctID><BankID>B1</BankID></SAM_tPdcChequeDetls><TBLCONTROLDEF />")
        Dim strResult() As String = NewScreen().FnCallFrmUIEvent(strMsg, "btnFetch", "Click")
        Assert.Equal("0", strResult(0))
        Assert.Equal("V017", Field(strResult(1), "/MESSAGE/ERRMSG/MSG/CODE"))
        ' The code and text come from the message file, not the database.
        Assert.Equal("No records found.", Field(strResult(1), "/MESSAGE/ERRMSG/MSG/TEXT"))
    End Sub

    <Fact>
    Public Sub FnCallUpdateUIEvent_PrintMarksChequeUntilNoneLeft()
        Dim strPKID As String = Nothing
        Dim strMsg As String = ChequeMessage(strPKID)
        Dim strResult() As String = NewScreen().FnCallUpdateUIEvent(strMsg, "btnPrint", "Click")
        Assert.Equal("-1", strResult(0))
        ' After a print the flag of the printed cheque is "Y" in the database.
        Assert.Equal("Y", Exec("SELECT PrintFlg FROM dbo.SAM_tPdcChequeDetls WHERE PK_ID = @p0", CInt(strPKID)))
        ' Here the second result is the grid alone, not a whole screen message; only C2 is left
        ' unprinted.
        Dim dsGrid As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strResult(1), "")
        Assert.Equal({"C2"}, dsGrid.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ChqNo"))))
        Dim strLast As String = (CInt(strPKID) + 1).ToString
        ' Printing C2 leaves nothing unprinted, so "0" is expected and the second result is a bare
        ' ERRMSG block.
        strResult = NewScreen().FnCallUpdateUIEvent(strMsg.Replace("<PK_ID>" & strPKID & "<", "<PK_ID>" & strLast & "<"), "btnPrint", "Click")
        Assert.Equal("0", strResult(0))
        Assert.Equal("V017", Field(strResult(1), "/ERRMSG/MSG/CODE"))
        ' Without a PK_ID element the call is expected to throw rather than return a code.
        Assert.ThrowsAny(Of Exception)(Function() NewScreen().FnCallUpdateUIEvent(strMsg.Replace("<PK_ID>" & strPKID & "</PK_ID>", ""), "btnPrint", "Click"))
    End Sub

    <Fact>
    Public Sub FnCallAssignUIEvent_StoresInvisibleButton()
        Dim strPKID As String = Nothing
        Dim strMsg As String = ChequeMessage(strPKID)
        Dim strResult() As String = NewScreen().FnCallAssignUIEvent(strMsg, "btnFetch", "Click")
        Assert.Equal("-1", strResult(0))
        Assert.Equal("btnPrint", Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROLDEF/Invisiblebtn"))
        Dim strDtTime As String = Field(strMsg, "/MESSAGE/EVENTVAR/evDateTime")
        ' Found by the message's unique evDateTime: the stored row joins value, operation, task
        ' and user with "|".
        Assert.Equal("btnPrint|A|DDP|U1", Exec("SELECT Value || '|' || Oprtn || '|' || Task || '|' || UsrID FROM dbo.SAM_tDBSet WHERE DateTime = @p0", strDtTime))
    End Sub

    <Fact>
    Public Sub FnRtnListItem_ItemsOfPurpose()
        Dim strPurpose As String = NewId()
        Exec("INSERT INTO dbo.SAM_tListItem VALUES (@p0, 'A1', 'Savings')", strPurpose)
        Dim strXml As String = NewScreen().FnRtnListItem(strPurpose, Message(EventVars("M1"), ""))
        ' The list XML keeps values as child elements, so the XPath compares ItemValue as an
        ' element.
        Assert.Equal("Savings", Field(strXml, "/NewDataSet/Table[ItemValue='A1']/ItemText"))
    End Sub

    <Fact>
    Public Sub FetchAndHelpers()
        Dim strMsg As String = Message(EventVars("M1"), "<TBLCONTROL><BrID>001</BrID></TBLCONTROL>")
        ' A fetch is expected to give "-1", the message exactly as sent, and Nothing.
        Assert.Equal({"-1", strMsg, Nothing}, NewScreen().FnFetchFrmDB(strMsg))
        Dim objScreen As OM_Report = NewScreen()
        ' The list call reads the message's event variables; strUniID then joins user, screen id
        ' and evDateTime with its space removed: "U1" + "S2" + "1030".
        objScreen.FnRtnListItem(NewId(), Message("<evScrId>S2</evScrId><evUsrId>U1</evUsrId><evDateTime>10 30</evDateTime>", ""))
        Assert.Equal("U1S21030", objScreen.strUniID())
        Dim ds As New DataSet
        ds.Tables.Add("T").Columns.Add("F")
        ds.Tables(0).Rows.Add("  ")
        ' A value of only spaces comes back as "", and a table not in the DataSet gives Nothing.
        Assert.Equal("", objScreen.FnGetFldValues(ds, "T", "F"))
        Assert.Null(objScreen.FnGetFldValues(ds, "X", "F"))
    End Sub
End Class
