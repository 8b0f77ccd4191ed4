' Serves a report menu screen by turning XML messages from the screen into an entity collection
' array plus a detail DataSet, adjusting them, and packing them back into XML. Each of
' FnFetchFrmDB, FnDeleteFrmDB, FnSetToDB and FnInitPage unpacks with objXMLMsg.FuncGetXMLString
' using _ScrXmlSchema, repacks with FuncSetXMLString and returns a string array whose first
' element is a status flag. FnInitPage also reaches the database through GetXMLData when a menu id
' is present. FnGenWinID and FnRtnListItem return a sequence value and list items, and FnTaskGroup
' fills TBLOMTASK rows that describe control behaviour.
Imports System.Xml
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.CBS_Config
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTSeqCreator
Namespace OM_Reports


    Partial Public Class OM_ReportMenu

#Region "Class and Variables Declarations"
        Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private objBconfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config


        ''' <summary>
        ''' Shared by FnGenWinID and GetXMLData, each of which reloads it from objBconfg.GetCnStr
        ''' before opening a connection.
        ''' </summary>
        Private strConnString As String 'String varaible to hold the connection string

        ''' <summary>
        ''' Connections on this object are opened and closed by a key string: FnGenWinID uses the
        ''' caller's strUniqueID and GetXMLData uses "SQLXMLCORRES".
        ''' </summary>
        Private objEXN As New TTDataAccess.FRW.TTDataAccess.DAComCon 'Exec object

        Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
        Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim _ScrXmlSchema As String
        Dim _ScrXmlCaption As String
        ''' <summary>
        ''' Passed as the schema argument in every FuncGetXMLString call in this class, so it shapes
        ''' how incoming messages are unpacked.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                ScrXmlSchema = _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
        Public Property ScrXmlCaption() As String
            Get
                ScrXmlCaption = _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set
        End Property
        Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

        'Collection Declaration
        'Variable to hold the header information for a transaction
        Private HeaderCol() As Collection

        'Dataset to hold the detail information for a transaction
        Private DetailDs As New DataSet

#End Region

#Region "Unique Id Generation Function"

        ''' <summary>
        ''' Opens a connection under strUniqueID, asks the sequence creator for the next value for
        ''' strPurpose, then reads column "Value" from the first row of the first table parsed from
        ''' the returned XML.
        ''' </summary>
        Public Function FnGenWinID(ByVal strUniqueID As String, ByVal strPurpose As String) As String
            Dim dsID As New DataSet
            Dim objSeqCreator As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
            Dim strXMLMsg As String
            Try
                strConnString = objBconfg.GetCnStr
                objEXN.FuncCreateConnection(strUniqueID, strConnString)
                strXMLMsg = objSeqCreator.GetNextValue(strUniqueID, strPurpose, "")
                ' The connection is closed before the XML is parsed, so a parse failure below does
                ' not leave it open.
                objEXN.FuncCloseConnection(strUniqueID)
                dsID = objTDll.FnXMLToDS(strXMLMsg, "")
                ' An empty result has no Rows(0) and throws, which the Catch passes on to the
                ' caller.
                FnGenWinID = dsID.Tables(0).Rows(0).Item("Value")
            Catch ex As Exception
                Throw
            End Try
        End Function

#End Region


#Region "DB Interface Function Implementation to Fetch Records from Database"

        'Implementation for Form Based Retrieval
        Public Function FnFetchFrmDB(ByVal strXmlMsg As String) As String()

            Dim ColEntity() As Collection
            Dim dsData As DataSet

            Dim intCount As Integer

            Dim retValue(2) As String
            dsData = New DataSet
            Dim StrError As String


            ' Fills ColEntity, dsData and StrError from the incoming message according to
            ' _ScrXmlSchema.
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColEntity, dsData, StrError, _ScrXmlSchema)

            ' The entity value evRecStatus is forced to "Approved" before the message is echoed
            ' back, so the screen always receives that status from a fetch.
            objWELNONOGEN.FnChngEntColValues(ColEntity, "evRecStatus", "Approved")

            ' Element 2 of the result is left Nothing.
            retValue(0) = "-1"
            retValue(1) = objXMLMsg.FuncSetXMLString(ColEntity, dsData, StrError)
            Return retValue
        End Function

        ''' <summary>
        ''' Without IsNewDataRow the last existing row is overwritten; with it a row is appended.
        ''' Example: with 3 rows and IsNewDataRow False, index 2 is rewritten; with True, the index
        ''' becomes 3, 3 &lt;= 3 holds, and a fourth row is added and filled. An empty table with
        ''' IsNewDataRow False gives index -1, and Rows(-1) throws.
        ''' </summary>
        Public Function FnTaskGroup(ByRef dsTask As DataSet, _
                                  ByVal CtlID As String, _
                                  Optional ByVal yRnEnable As Char = Nothing, _
                                  Optional ByVal yRnVisible As Char = Nothing, _
                                  Optional ByVal yRnReadOnly As Char = Nothing, _
                                  Optional ByVal yRnRowHide As Char = Nothing, _
                                  Optional ByVal yRnClearCtl As Char = Nothing, _
                                  Optional ByVal FocusToCtlID As String = Nothing, _
                                  Optional ByVal IsNewDataRow As Boolean = False)

            Try
                Dim intDsIndex As Integer = dsTask.Tables("TBLOMTASK").Rows.Count - 1
                If IsNewDataRow Then
                    intDsIndex = intDsIndex + 1
                    If dsTask.Tables("TBLOMTASK").Rows.Count <= intDsIndex Then
                        Dim newRow As DataRow = dsTask.Tables("TBLOMTASK").NewRow()
                        dsTask.Tables("TBLOMTASK").Rows.Add(newRow)
                    End If
                End If
                dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("CTLID") = CtlID

                ' An omitted Char argument equals Nothing (Chr(0)), so the column gets an empty
                ' string; an explicit Chr(0) is treated the same way.
                If yRnEnable <> Nothing Then dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("ENABLE") = yRnEnable Else dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("ENABLE") = ""
                If yRnVisible <> Nothing Then dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("VISIBLE") = yRnVisible Else dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("VISIBLE") = ""
                If yRnReadOnly <> Nothing Then dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("READONLY") = yRnReadOnly Else dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("READONLY") = ""
                If yRnRowHide <> Nothing Then dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("ROWHIDE") = yRnRowHide Else dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("ROWHIDE") = ""
                If yRnClearCtl <> Nothing Then dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("CLEARCTL") = yRnClearCtl Else dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("CLEARCTL") = ""
                ' In Visual Basic an empty string compares equal to Nothing, so both an omitted
                ' and an empty FocusToCtlID store "".
                If FocusToCtlID <> Nothing Then dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("FOCUSTOCTRL") = FocusToCtlID Else dsTask.Tables("TBLOMTASK").Rows(intDsIndex)("FOCUSTOCTRL") = ""

            Catch
                Throw
            End Try
        End Function



#End Region

#Region "DB Interface Function Implementation to Delete Records from Database"

        'Implementation to Delete
        Public Function FnDeleteFrmDB(ByVal strXmlMsg As String) As String()
            Dim ColEntity() As Collection
            Dim dsData As DataSet

            Dim intCount As Integer
            Dim retValue(2) As String
            dsData = New DataSet
            Dim StrError As String

            ' Only unpacks and repacks the message with status "-1"; no database call is made
            ' here.
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColEntity, dsData, StrError, _ScrXmlSchema)

            retValue(0) = "-1"
            retValue(1) = objXMLMsg.FuncSetXMLString(ColEntity, dsData, StrError)
            Return retValue
        End Function

#End Region

#Region "DB Interface Function Implementation to Save (Update/Insert) Records to Database"
        ''' <summary>
        ''' The message is returned as unpacked, and the status flag carries the override choice:
        ''' True gives "-1", False gives "1".
        ''' </summary>
        Public Function FnSetToDB(ByVal strXmlMsg As String, ByVal blnAllowOverride As Boolean) As String()
            Dim ColEntity() As Collection
            Dim dsData As DataSet
            Dim intCount As Integer
            Dim retValue(2) As String
            dsData = New DataSet
            Dim StrError As String
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColEntity, dsData, StrError, _ScrXmlSchema)
            If blnAllowOverride Then
                retValue(0) = "-1"
            Else
                retValue(0) = "1"
            End If
            retValue(1) = objXMLMsg.FuncSetXMLString(ColEntity, dsData, StrError)
            Return retValue
        End Function

        ''' <summary>
        ''' Opens a connection under the key "SQLXMLCORRES", runs strProcName and returns its
        ''' DataSet serialised to XML.
        ''' </summary>
        Private Function GetXMLData(ByVal strXmlMsg As String, ByVal strProcName As String) As String
            Dim colIds As Collection
            Dim colNms As Collection
            Dim ds As DataSet

            colIds = New Collection
            colNms = New Collection

            Dim strId_Status As String
            ds = New DataSet

            strId_Status = "Reports"
            colIds.Add(strId_Status, "Reports", , )
            colNms.Add("@Root", , , )

            'Create Connection
            strConnString = objBconfg.GetCnStr
            'Call the Create connection with the connectionstring
            objEXN.FuncCreateConnection("SQLXMLCORRES", strConnString)

            ' The procedure is called with no parameters and its full result set is returned as XML.
            ds = objEXN.FuncSPRtnDS("SQLXMLCORRES", strProcName)
            Return objTDll.FnDSToXML(ds)

        End Function

#End Region

#Region "Function Implementations - Generated from the Screen - Add/Modify Menu Items"

        ''' <summary>
        ''' Unpacks the page message and, when the entity value evMnuId is not blank, loads tree
        ''' data from the stored procedure named in the control table.
        ''' </summary>
        Public Function FnInitPage(ByVal strXmlMsg As String) As String()
            Dim ColEntity() As Collection
            Dim dsData As DataSet
            Dim intCount As Integer
            Dim retValue(2) As String
            Dim strTreeValue, ControlSPNAme As String
            Dim StrError As String

            dsData = New DataSet
            ' The DataSet name is set before unpacking so that the repacked detail carries
            ' "DETAIL" as its root name.
            dsData.DataSetName = "DETAIL"
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColEntity, dsData, StrError, _ScrXmlSchema)
            strTreeValue = objWELNONOGEN.FnRtnEntColValue(ColEntity, "evMnuId")

            ' A menu id made only of spaces trims to "" and skips the database call, leaving the
            ' tree column as unpacked.
            If Not Trim(strTreeValue) = "" Then
                ' The procedure name comes from the first row of TBLCONTROL; if that table or row
                ' is missing this line throws.
                ControlSPNAme = dsData.Tables("TBLCONTROL").Rows(0)("StoredProcName")
                ' The XML from GetXMLData is stored in column TreeValue_TreeData of the first row
                ' of the first table.
                dsData.Tables(0).Rows(0)("TreeValue_TreeData") = GetXMLData(strXmlMsg, ControlSPNAme)
            End If

            retValue(0) = "-1"
            retValue(1) = objXMLMsg.FuncSetXMLString(ColEntity, dsData, StrError)
            Return retValue

        End Function
        ''' <summary>
        ''' Inserts a MSGBOXSET block before the closing ERRMSG tag by removing every
        ''' "&lt;/ERRMSG&gt;" and appending the block plus one closing tag. Example:
        ''' "&lt;ERRMSG&gt;x&lt;/ERRMSG&gt;" with button type "YN" becomes
        ''' "&lt;ERRMSG&gt;x&lt;MSGBOXSET&gt;&lt;BTNTYPE&gt;YN&lt;/BTNTYPE&gt;...&lt;/MSGBOXSET&gt;&lt;/ERRMSG&gt;".
        ''' An empty button type leaves StrXML unchanged, and the result reaches the caller only
        ''' through the ByRef argument.
        ''' </summary>
        Function FnAppenMsgSet(ByRef StrXML As String, ByVal StrBtnType As String, ByVal StrDefFocus As String, ByVal StrDefEvent As String)

            If Not StrBtnType = "" Then
                StrXML = Replace(StrXML, "</ERRMSG>", "")
                StrXML &= "<MSGBOXSET><BTNTYPE>" & StrBtnType & "</BTNTYPE><DEFFOCUS>" & StrDefFocus & "</DEFFOCUS><DEFEVENT>" & StrDefEvent & "</DEFEVENT></MSGBOXSET></ERRMSG>"
            End If
        End Function
        ''' <summary>
        ''' Initialises the data-access component before the list query and returns the resulting
        ''' DataSet as XML.
        ''' </summary>
        Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strXml As String) As String
            Dim dsTempList As New DataSet
            ObjWELNONO.FuncInitComp()
            ' The list is read under the menu's connection key; the two trailing arguments are Nothing.
            dsTempList = ObjWELNONO.FnRtnListItem("SQLXMLCORRES", strPurpose, Nothing, Nothing)
            Return objTDll.FnDSToXML(dsTempList)
        End Function
        Public Function FnCallFrmUIEvent(ByVal strXmlMsg As String _
                                            , ByVal CtlID As String _
                                            , ByVal EventName As String _
                                            , Optional ByVal strServerPath As String = "mydata.xml") As String()

        End Function 'FnCallFrmUIEvent

#End Region

    End Class
End Namespace
