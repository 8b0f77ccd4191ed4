' Handles a report screen's server side by exchanging XML messages with the UI. Each public entry
' point parses the incoming message into the shared ColnEntVar entity variables and a DataSet,
' then works on the TBLCONTROL, TBLCONTROLDEF and SAM_tPdcChequeDetls tables. It serializes the
' DataSet back, with any accumulated error text, into a string array whose element 0 is a status
' and element 1 is the XML. FnInitPage fills in default filters and looks up the product. The
' event handlers call FnAssgnEvToStr first, which sets the user, time, language and the connection
' key that FnDBSet and the database calls reuse. State passes between methods through instance
' fields, so later steps read values that earlier calls set.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_Reports
Imports WELNONO.WELNONOGEN
Imports WELNONO.BRValidation
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTDeveloper


Namespace OM_Reports
Partial Public Class OM_Report

    Private XmlSchema As String
    Private strerrmsg As String
    ''' <summary>
    ''' Entity variables (evUsrId, evBrId, evBusnsDt and the like) filled by each FuncGetXMLString
    ''' call and read back through FnRtnEntColValue; methods that build a key or a reply rely on it
    ''' having been parsed from the current message first.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private StrlXmlMsg(2) As String
    Private ds As DataSet
    Private retval As Integer
    Private strConn As String
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String
    Private strTblName As String
    Private strScrID As String
    Private strUsrID As String
    Private strMnuID As String
    Private strLogTime As String
    Private strKeyID As String
    Private strKyFlds As String
    ''' <summary>
    ''' Connection key of user, screen and date-time set by FnAssgnEvToStr; FnDBSet and the event
    ''' handlers open and close their connections under it, so it must be set before they run.
    ''' </summary>
    Private strUnqID As String
    Private StrRecStatus As String
    Private StrTaskName As String
    Private StrJobRole As String
    Private StrLogDt As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Language used for resource lookups until FnAssgnEvToStr replaces it with evUsrBrwLang.
    ''' </summary>
    Private strLang As String = "en-US"
    Private StrTxnFlg As String = "N"
    Private StrRptCode As String
    Private StrOption As String
    Private StrCtdBy As String
    Private StrCtdDt As String

    Private Operation As String
    Private UniqueId As String
    Private ConStr As String
    Dim dsnew As New DataSet

    Dim objXMLMsg As New clsXMLMessage
    Dim objDB As New DAComCon

    Dim objReports As New DAL_Report
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objTDll As New StrManip
    Dim HeaderCol() As Collection
    Dim DetailDs As New DataSet
    Dim objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim ObjBR As New BRValidation.ClsBRValidation
    Dim strscreenxml As String
    Dim strDtTime As String
    Dim TxnFlag As Boolean
    Dim dsobj As New DataSet
    Dim objDATxn As New DAComCon
    Dim objTheDll As New StrManip

    Public Function FnInitPage(ByVal strXmlMsg As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            dsnew.DataSetName = "DETAIL"
            ' The schema-driven parse fills ColnEntVar and dsnew; the defaults below assume the
            ' parse produced TBLCONTROL with at least one row.
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColnEntVar, dsnew, strerrmsg, _ScrXmlSchema)
            ' Each default is written only when this screen's TBLCONTROL has that column, so one
            ' routine serves screens with different filters; every date field starts at the
            ' business date, so FromDate and ToDate both become evBusnsDt, a one-day range.
            If dsnew.Tables("TBLCONTROL").Columns.Contains("BrID") Then dsnew.Tables("TBLCONTROL").Rows(0)("BrID") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("OprBrID") Then dsnew.Tables("TBLCONTROL").Rows(0)("OprBrID") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("AsOnDate") Then dsnew.Tables("TBLCONTROL").Rows(0)("AsOnDate") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("ToDate") Then dsnew.Tables("TBLCONTROL").Rows(0)("ToDate") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("FromDate") Then dsnew.Tables("TBLCONTROL").Rows(0)("FromDate") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("FromDt") Then dsnew.Tables("TBLCONTROL").Rows(0)("FromDt") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("ToDt") Then dsnew.Tables("TBLCONTROL").Rows(0)("ToDt") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If dsnew.Tables("TBLCONTROL").Columns.Contains("LodgementDate") Then dsnew.Tables("TBLCONTROL").Rows(0)("LodgementDate") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            ' The product lookup needs the database; its connection key joins caption, user and
            ' date-time, so ScrXmlCaption should be set before this call.
            If dsnew.Tables("TBLCONTROL").Columns.Contains("PrdID") Then
                Dim StrOption(3) As String
                Dim DSPrdid As New DataSet
                strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                StrCtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                StrCtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                UniqueId = _ScrXmlCaption & StrCtdBy & StrCtdDt
                ConStr = objBbkConfig.GetCnStr
                objDB.FuncCreateConnection(UniqueId, ConStr)
                StrOption = objReports.FnGetPrdID(UniqueId, strMnuID)


                ' FnGetPrdID returns a status/XML pair; element 1 is converted and row 0 of its
                ' Table is read, so the lookup must return at least one row.
                DSPrdid = objTDll.FnXMLToDS(StrOption(1), "")
                ' For this menu the range is widened to everything up to the business date,
                ' overriding the one-day defaults set above.
                If strMnuID = "INSCusDDC1" Then
                    dsnew.Tables("TBLCONTROL").Rows(0)("FromDate") = "01-01-1900"
                    dsnew.Tables("TBLCONTROL").Rows(0)("ToDate") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
                End If

                ' A null or empty PrdID leaves the value the screen sent; only a real value
                ' overwrites it.
                If IsDBNull(DSPrdid.Tables("Table").Rows(0)("PrdID")) OrElse DSPrdid.Tables("Table").Rows(0)("PrdID") = "" Then
                Else
                    dsnew.Tables("TBLCONTROL").Rows(0)("PrdID") = DSPrdid.Tables("Table").Rows(0)("PrdID")
                End If
                ' DPrdID is copied only when both the screen and the lookup result carry that
                ' column, under the same null/empty rule.
                If dsnew.Tables("TBLCONTROL").Columns.Contains("DPrdID") And DSPrdid.Tables("Table").Columns.Contains("DPrdID") Then
                    If IsDBNull(DSPrdid.Tables("Table").Rows(0)("DPrdID")) OrElse DSPrdid.Tables("Table").Rows(0)("DPrdID") = "" Then
                    Else
                        dsnew.Tables("TBLCONTROL").Rows(0)("DPrdID") = DSPrdid.Tables("Table").Rows(0)("DPrdID")
                    End If
                End If
                ' Closed under the same UniqueId it was opened with.
                objDB.FuncCloseConnection(UniqueId)
            End If

            Dim StrscreenReturn(2) As String
            StrscreenReturn(0) = "-1"  'Return (success/Failure)
            ' Serializes dsnew together with the entity variables and any strerrmsg text into the
            ' reply XML.
            StrscreenReturn(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsnew, strerrmsg)
            Return StrscreenReturn

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds a user+screen+date-time key from ColnEntVar and strips spaces, e.g. user "U1", screen
    ''' "S2", time "T 9" give "U1S2T 9", returned as "U1S2T9".
    ''' </summary>
    Public Function strUniID() As String

        Try
            Dim strKeyID1, strKeyID2, strKeyID3, strKeyDtTime, strKeyID As String
            strKeyID1 = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strKeyID2 = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strKeyID3 = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strKeyDtTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strKeyID = strKeyID2 & strKeyID1 & strKeyDtTime
            strKeyID = Replace(strKeyID, " ", "")
            Return strKeyID
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Echoes the incoming XML unchanged with a "-1" status.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal strXml As String) As String()
        Try
            Dim StrsrReturn(2) As String
            StrsrReturn(0) = "-1" 'Return (success/Failure)
            StrsrReturn(1) = strXml 'Xml String
            Return StrsrReturn
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Scans the tables by name, reads row 0 of the first match, and turns a value that is blank
    ''' after trimming into ""; if no table matches, the result stays at the function default,
    ''' Nothing.
    ''' </summary>
    Function FnGetFldValues(ByVal Ds As DataSet, ByVal TableName As String, ByVal FieldName As String) As String
        Try
            Dim iCt As Integer
            Dim objFlds
            For iCt = 0 To Ds.Tables.Count - 1
                If Ds.Tables(iCt).TableName = TableName Then
                    objFlds = Ds.Tables(iCt).Rows(0).Item(FieldName)
                    If Len(Trim(objFlds)) = 0 Then
                        objFlds = ""
                    End If
                    FnGetFldValues = objFlds
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String) As String
        Dim DsList As DataSet
        Dim dscvt As New DataSet
        Dim dsPrd As New DataSet
        Dim coll As Collection
        Try
            DsList = New DataSet
            Dim BrDs As New DataSet
            Dim strValue As String
            coll = New Collection
            ObjWELNONO.FuncInitComp()
            ' Must run before the lookup because strUniID reads its key from the ColnEntVar filled
            ' here.
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, "")
            DsList = ObjWELNONO.FnRtnListItem(strUniID, strPurpose, Nothing, Nothing)
            ' The list for strPurpose comes back as a DataSet and is returned as XML.
            FnRtnListItem = objTDll.FnDSToXML(DsList)
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Parses the message twice: against the screen schema into DS and ColnEntVar, and into TempDs,
    ''' whose first table's row 0 supplies the ev* session values copied into fields. The event
    ''' handlers call it first so strUnqID, strConn, strUsrID, strDtTime and strLang are ready for
    ''' the database calls and messages that follow.
    ''' </summary>
    Private Function FnAssgnEvToStr(ByVal strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet)
        Dim TempDs As DataSet
        Dim FrmDt, ToDt As String
        Try
            ' DS is ByRef, so the caller's variable (dsobj) receives this fresh DataSet.
            DS = New DataSet
            TempDs = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, DS, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(strXML, TempDs, DS, strerrmsg)
            strScrID = TempDs.Tables(0).Rows(0)("evScrId")
            strUsrID = TempDs.Tables(0).Rows(0)("evUsrId")
            strLogTime = TempDs.Tables(0).Rows(0)("evLogTime")
            strDtTime = TempDs.Tables(0).Rows(0)("evDateTime")
            strLang = TempDs.Tables(0).Rows(0)("evUsrBrwLang")
            strTblName = DS.Tables(0).TableName
            ' Same parts and order as strUniID, but spaces are kept, so the two keys differ
            ' whenever any part contains a space.
            strUnqID = strUsrID & strScrID & strDtTime
            strConn = objBbkConfig.GetCnStr
        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Handles Fetch by loading grid rows for the chosen branch, product, account and bank into
    ''' TBLCONTROLDEF. Element 0 of the reply is "-1" on success or "0" when the grid lookup fails;
    ''' for any other control it stays Nothing.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal strXmlMsg As String, ByVal CtlID As String, ByVal EventName As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            Dim StrXmlMsgres(2) As String
            Dim AcctId As String
            Dim BrId As String
            Dim PrdId As String
            FnAssgnEvToStr(strXmlMsg, ColnEntVar, dsobj)
            ' Re-parses into the shared ds field, which the branch below reads and the reply
            ' serializes; dsobj from the previous call is kept separately.
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            Dim StrOption(3) As String
            Dim BankId As String
            If CtlID = "btnFetch" Then
                ' The branch comes from TBLCONTROL. Product, account and bank come from row 0 of
                ' SAM_tPdcChequeDetls.
                BrId = ds.Tables("TBLCONTROL").Rows(0)("BrID")
                PrdId = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("PrdID")
                AcctId = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("AcctID")
                BankId = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("BankID")
                strscreenxml = objTDll.FnDSToXML(ds)
                Dim DSGrid As New DataSet
                objDB.FuncCreateConnection(strUnqID, strConn)
                ' Element 0 of the result is the status, and element 1 holds the grid XML when the
                ' status is "-1".
                StrOption = objReports.FnGetSelectGridValues(BrId, PrdId, AcctId, BankId)
                If StrOption(0) = "-1" Then
                    DSGrid = objTDll.FnXMLToDS(StrOption(1), "")
                    dsobj.Tables(0).TableName = "ITEMDET"
                    dsobj.DataSetName = "NewDataSet"
                    ' The grid travels back as attribute-format XML in DataGrid1, with
                    ' DynTlBrChange set to "C|Y".
                    ds.Tables("TBLCONTROLDEF").Rows(0)("DataGrid1") = objTDll.FnXMLInAttrFrmt(DSGrid)
                    ds.Tables("TBLCONTROLDEF").Rows(0)("DynTlBrChange") = "C|Y"
                Else
                    ' The V017 text is read in the user's language and appended to strerrmsg;
                    ' because element 1 is overwritten below, the message reaches the UI only
                    ' inside the serialized XML.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objTDll.FNReadResource("V017", strLang, "MSG"), "")
                    StrOption(1) = strerrmsg
                    StrOption(0) = "0"
                End If
            End If
            ' Both outcomes return the serialized ds, so on success the grid sits inside
            ' TBLCONTROLDEF rather than in element 1 directly.
            StrOption(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            StrXmlMsgres(1) = StrOption(1)
            StrXmlMsgres(0) = StrOption(0)
            Return StrXmlMsgres

        Catch ex As Exception
            Throw
        Finally
            ' Runs on success and on exception; the rollback happens only when TxnFlag is True.
            If TxnFlag = True Then
                objDATxn.FuncRollbackTransaction(strUnqID)
            End If
            objDATxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
    ''' <summary>
    ''' Handles Fetch on this screen by storing the TBLCONTROLDEF Invisiblebtn value through FnDBSet
    ''' with operation "A" and task "DDP"; the status is "-1" only on that path.
    ''' </summary>
    Public Function FnCallAssignUIEvent(ByVal strXmlMsg As String, ByVal CtlID As String, ByVal EventName As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            FnAssgnEvToStr(strXmlMsg, ColnEntVar, dsobj)
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            Dim StrXmlMsgres(2) As String
            If CtlID = "btnFetch" Then
                Dim DsItem As New DataSet
                Dim StrOption(6) As String
                Dim Invisiblebtn As String
                Invisiblebtn = ds.Tables("TBLCONTROLDEF").Rows(0)("Invisiblebtn")
                FnDBSet(Invisiblebtn, "A", "DDP")
                StrXmlMsgres(0) = "-1"
            End If
            StrXmlMsgres(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return StrXmlMsgres
        Catch ex As Exception
            Throw
        Finally
            If TxnFlag = True Then
                objDATxn.FuncRollbackTransaction(strUnqID)
            End If
            objDATxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
    ''' <summary>
    ''' Handles Print by updating the record identified by PK_ID and then re-reading the grid;
    ''' unlike the other handlers it returns the grid call's own array rather than serialized screen
    ''' XML.
    ''' </summary>
    Public Function FnCallUpdateUIEvent(ByVal strXmlMsg As String, ByVal CtgId As String, ByVal EventName As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            Dim StrBrId As String
            Dim StrXmlMsgres(2) As String
            Dim AcctId As String
            Dim PrdId As String
            Dim PK_ID As String
            FnAssgnEvToStr(strXmlMsg, ColnEntVar, dsobj)
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            Dim StrOption(1) As String
            Dim StrItemOption(2) As String
            If CtgId = "btnPrint" Then
                StrBrId = ds.Tables("TBLCONTROL").Rows(0)("BrId")
                PrdId = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("PrdID")
                AcctId = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("AcctID")
                Dim BankId As String
                BankId = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("BankID")
                PK_ID = ds.Tables("SAM_tPdcChequeDetls").Rows(0)("PK_ID")
                strscreenxml = objTDll.FnDSToXML(ds)
                Dim DSGrid As New DataSet
                objDB.FuncCreateConnection(strUnqID, strConn)
                ' The update runs before the grid query, so the grid is read after the change.
                StrItemOption = objReports.FnUpdateNonPrintedValues(PK_ID)
                StrOption = objReports.FnGetSelectGridValues(StrBrId, PrdId, AcctId, BankId)
                ' On status "0", element 1 is replaced with the accumulated message text instead
                ' of grid XML.
                If StrOption(0) = "0" Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objTDll.FNReadResource("V017", strLang, "MSG"), "")
                    StrOption(1) = strerrmsg
                    StrOption(0) = "0"
                End If
            End If
            ' When CtgId is not btnPrint, this is the freshly declared array, whose elements are
            ' Nothing.
            FnCallUpdateUIEvent = StrOption
        Catch ex As Exception
            Throw
        Finally
            ' Closes the objDB connection opened under strUnqID.
            objDB.FuncCloseConnection(strUnqID)
        End Try
    End Function

    ''' <summary>
    ''' Stores strValue with its operation and task, and the message's user and time, on the
    ''' connection keyed strUnqID (committed when the caller's Finally closes it).
    ''' </summary>
    Private Sub FnDBSet(ByVal strValue As String, ByVal strOprtn As String, ByVal strTask As String)
        ' Relies on FnAssgnEvToStr having set strUnqID, strConn, strUsrID and strDtTime; the
        ' stored procedure gets the user and time along with the three arguments.
        Try
            objDB.FuncCreateConnection(strUnqID, strConn)
            objDB.FuncSPRtnDS(strUnqID, "dbo.SAM_SInsDBSet", strValue, strOprtn, strTask, strUsrID, strDtTime)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Part of the connection key built in FnInitPage, so set it before that call.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Schema passed to the schema-aware parses in this class; FnRtnListItem parses without it.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
End Class
End Namespace
