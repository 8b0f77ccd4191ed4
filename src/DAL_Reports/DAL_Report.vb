Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace DAL_Reports
    ''' <summary>
    ''' The report module's data layer. A String() result holds "-1" (rows found) or "0" (none) in
    ''' element 0 and the rows' DataSet XML in element 1.
    ''' </summary>
    Public Class DAL_Report
        Private objDB As New DAComCon
        Private objTDll As New StrManip

        Private Function FnRtnStatus(ByVal ds As DataSet) As String()
            Dim strReturn(1) As String
            strReturn(0) = If(ds.Tables(0).Rows.Count > 0, "-1", "0")
            strReturn(1) = objTDll.FnDSToXML(ds)
            Return strReturn
        End Function

        ''' <summary>
        ''' Runs a procedure on a connection of its own, committed when done.
        ''' </summary>
        Private Function FnRunOwn(ByVal strProcName As String, ByVal ParamArray objValues() As Object) As DataSet
            Dim strKey As String = Guid.NewGuid.ToString
            Try
                objDB.FuncCreateConnection(strKey, objDB.FuncGetConnString)
                Return objDB.FuncSPRtnDS(strKey, strProcName, objValues)
            Catch ex As Exception
                Throw
            Finally
                objDB.FuncCloseConnection(strKey)
            End Try
        End Function

        ''' <summary>
        ''' The menu's product: table "Table", one row with PrdID and DPrdID ("" when none).
        ''' </summary>
        Public Function FnGetPrdID(ByVal strKey As String, ByVal strMnuID As String) As String()
            Return FnRtnStatus(objDB.FuncSPRtnDS(strKey, "dbo.SAM_SGetPrdID", strMnuID))
        End Function

        ''' <summary>
        ''' The post-dated cheques of a branch, product, account and bank not yet printed.
        ''' </summary>
        Public Function FnGetSelectGridValues(ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBankID As String) As String()
            Return FnRtnStatus(FnRunOwn("dbo.SAM_SGetNonPrintedPdc", strBrID, strPrdID, strAcctID, strBankID))
        End Function

        ''' <summary>
        ''' Marks cheque strPKID printed; "-1" when it was found.
        ''' </summary>
        Public Function FnUpdateNonPrintedValues(ByVal strPKID As String) As String()
            Return FnRtnStatus(FnRunOwn("dbo.SAM_SUpdNonPrintedPdc", strPKID))
        End Function

        ''' <summary>
        ''' The report's format (PDF, WORD, CSV or another), "" for an unknown report.
        ''' </summary>
        Public Function FnGetRptFrmt(ByVal strKey As String, ByVal strRptCode As String) As String
            Dim ds As DataSet = objDB.FuncSPRtnDS(strKey, "dbo.SAM_SGetRptFrmt", strRptCode)
            If ds.Tables(0).Rows.Count = 0 Then Return ""
            Return ds.Tables(0).Rows(0)("RptFormat")
        End Function

        ''' <summary>
        ''' Whether the report needs its data source passed (isDSreq Y or N).
        ''' </summary>
        Public Function Fn_Rpt_sGetIsDSRequired(ByVal strKey As String, ByVal strRptCode As String, ByVal strOption As String) As String()
            Return FnRtnStatus(objDB.FuncSPRtnDS(strKey, "dbo.SAM_SGetIsDSReq", strRptCode))
        End Function

        ''' <summary>
        ''' Records the generation request (strParamXml) and gives the report's ReportTitle and ReportFile.
        ''' </summary>
        Public Function FnGetdataForRpt_Input(ByVal strKey As String, ByVal strRptCode As String, ByVal strOption As String, ByVal strParamXml As String) As String()
            Return FnRtnStatus(objDB.FuncSPRtnDS(strKey, "dbo.SAM_SGetRptInput", strKey, strRptCode, strOption, strParamXml))
        End Function

        ''' <summary>
        ''' The report's ReportFile.
        ''' </summary>
        Public Function FnGetdataForRptCode(ByVal strKey As String, ByVal strRptCode As String) As String()
            Return FnRtnStatus(objDB.FuncSPRtnDS(strKey, "dbo.SAM_SGetRptFile", strRptCode))
        End Function
    End Class
End Namespace
