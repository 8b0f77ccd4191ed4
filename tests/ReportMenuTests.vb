Imports WELNONO.OM_Reports

''' <summary>
''' Tests of the report menu screen against the scratch database; each test keys its rows by a fresh
''' NewId, so reruns and other rows in the same tables do not change what it finds.
''' </summary>
Public Class ReportMenuTests
    ''' <summary>
    ''' The screen's detail, a TBLCONTROL row naming the menu procedure; several tests check that
    ''' this StoredProcName comes back unchanged.
    ''' </summary>
    Private Const Detail As String = "<TBLCONTROL><StoredProcName>dbo.SAM_SSelectReportMenu</StoredProcName></TBLCONTROL>"

    ''' <summary>
    ''' Each call gets a new screen with the menu schema and caption already set, so no test depends
    ''' on state left by an earlier call.
    ''' </summary>
    Private Function NewScreen() As OM_ReportMenu
        Return New OM_ReportMenu With {.ScrXmlSchema = Schema("menu.xsd"), .ScrXmlCaption = "RPTMENU"}
    End Function

    <Fact>
    Public Sub FnInitPage_TreeFromStoredProcWhenMenuIdSet()
        Dim strId As String = NewId()
        ' The fresh id lets the assertion pick out exactly this row among any others in the menu
        ' table.
        Exec("INSERT INTO dbo.SAM_tReportMenu (MnuID, MnuDesc) VALUES (@p0, 'Tree test')", strId)
        ' evMnuId is "RPT", not the inserted id, yet the new row is still expected in the tree.
        Dim strResult() As String = NewScreen().FnInitPage(Message("<evMnuId>RPT</evMnuId>", Detail))
        Assert.Equal("-1", strResult(0))
        ' TreeValue_TreeData holds the tree as escaped markup text, so Field's InnerText contains
        ' the literal MnuID element and Contains checks it as a string.
        Assert.Contains("<MnuID>" & strId & "</MnuID>", Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/TreeValue_TreeData"))
    End Sub

    <Fact>
    Public Sub FnInitPage_BlankMenuIdLeavesMessage()
        ' A menu id of one space counts as blank: no tree element is expected, and the detail
        ' comes back as sent.
        Dim strResult() As String = NewScreen().FnInitPage(Message("<evMnuId> </evMnuId>", Detail))
        Assert.Null(Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/TreeValue_TreeData"))
        Assert.Equal("dbo.SAM_SSelectReportMenu", Field(strResult(1), "/MESSAGE/DETAIL/TBLCONTROL/StoredProcName"))
    End Sub

    <Fact>
    Public Sub FnRtnListItem_ItemsOfPurpose()
        Dim strPurpose As String = NewId()
        Exec("INSERT INTO dbo.SAM_tListItem VALUES (@p0, 'B1', 'First Bank'), (@p0, 'B2', 'Second Bank')", strPurpose)
        ' The list comes back as DataSet XML and is read without a schema; the empty Message
        ' carries no event variables and no detail.
        Dim dsList As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(NewScreen().FnRtnListItem(strPurpose, Message("", "")), "")
        Assert.Equal({"First Bank", "Second Bank"}, dsList.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ItemText"))))
    End Sub

    <Fact>
    Public Sub FnGenWinID_SuccessiveNumbers()
        Dim strPurpose As String = NewId()
        ' Only the purpose is shared between the two calls. A fresh purpose is expected to start
        ' at 1 and give 2 on the next call, whatever the first argument is.
        Assert.Equal("1", NewScreen().FnGenWinID(NewId(), strPurpose))
        Assert.Equal("2", NewScreen().FnGenWinID(NewId(), strPurpose))
    End Sub

    <Fact>
    Public Sub FetchSetDelete_StatusAndMessage()
        ' The same message, with status New, goes to every step, so each assertion depends only on
        ' that one call.
        Dim strMsg As String = Message("<evUsrId>U1</evUsrId><evRecStatus>New</evRecStatus>", Detail)
        Dim strFetch() As String = NewScreen().FnFetchFrmDB(strMsg)
        Assert.Equal("-1", strFetch(0))
        Assert.Equal("Approved", Field(strFetch(1), "/MESSAGE/EVENTVAR/evRecStatus"))
        Assert.Equal("-1", NewScreen().FnSetToDB(strMsg, True)(0))
        ' The flag alone decides the first result: True gives "-1" and False gives "1".
        Assert.Equal("1", NewScreen().FnSetToDB(strMsg, False)(0))
        Dim strDelete() As String = NewScreen().FnDeleteFrmDB(strMsg)
        Assert.Equal("-1", strDelete(0))
        Assert.Equal("New", Field(strDelete(1), "/MESSAGE/EVENTVAR/evRecStatus"))
        Assert.Equal("dbo.SAM_SSelectReportMenu", Field(strDelete(1), "/MESSAGE/DETAIL/TBLCONTROL/StoredProcName"))
    End Sub

    <Fact>
    Public Sub FnTaskGroup_LastRowOrNewRow()
        Dim dsTask As New DataSet
        dsTask.Tables.Add("TBLOMTASK")
        For Each strColumn As String In {"CTLID", "ENABLE", "VISIBLE", "READONLY", "ROWHIDE", "CLEARCTL", "FOCUSTOCTRL"}
            dsTask.Tables(0).Columns.Add(strColumn)
        Next
        ' Row 0 starts out filled with old values, to show which of them a call without
        ' IsNewDataRow overwrites.
        dsTask.Tables(0).Rows.Add("old", "N", "N", "N", "N", "N", "old")
        NewScreen().FnTaskGroup(dsTask, "btnFetch", "Y"c, yRnReadOnly:="N"c, FocusToCtlID:="txtAcct")
        ' Row 0 is rewritten in place: given flags are set, focus becomes txtAcct, and the flags
        ' not passed come out as "" rather than keeping the old "N".
        Assert.Equal({"btnFetch", "Y", "", "N", "", "", "txtAcct"}, dsTask.Tables(0).Rows(0).ItemArray.Select(Function(o) CStr(o)))
        ' With IsNewDataRow the call appends a second row and leaves row 0 as it was.
        NewScreen().FnTaskGroup(dsTask, "btnPrint", yRnVisible:="Y"c, IsNewDataRow:=True)
        Assert.Equal(2, dsTask.Tables(0).Rows.Count)
        Assert.Equal({"btnPrint", "", "Y", "", "", "", ""}, dsTask.Tables(0).Rows(1).ItemArray.Select(Function(o) CStr(o)))
    End Sub

    <Fact>
    Public Sub FnAppenMsgSet_MsgBoxSetIsLastChildOfErrMsg()
        Dim strXml As String = "<ERRMSG><MSG><CODE>V017</CODE></MSG></ERRMSG>"
        ' strXml is updated by the call itself; an empty button type is expected to leave it
        ' untouched.
        NewScreen().FnAppenMsgSet(strXml, "", "btnOk", "Click")
        Assert.Equal("<ERRMSG><MSG><CODE>V017</CODE></MSG></ERRMSG>", strXml)
        NewScreen().FnAppenMsgSet(strXml, "OK", "btnOk", "Click")
        ' MSGBOXSET is added after the existing MSG, as the last child of ERRMSG.
        Assert.Equal("<ERRMSG><MSG><CODE>V017</CODE></MSG><MSGBOXSET><BTNTYPE>OK</BTNTYPE><DEFFOCUS>btnOk</DEFFOCUS><DEFEVENT>Click</DEFEVENT></MSGBOXSET></ERRMSG>", strXml)
    End Sub
End Class
