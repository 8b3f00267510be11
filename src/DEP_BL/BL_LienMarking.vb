' Validates screen data in two ways: FnRecValdtn checks the branch, product and account header
' fields, and FnRecordValidation checks the rows of a details grid carried inside the screen XML.
' FnRecValdtn runs a key-field check as well, but only when all three header checks pass. Both
' methods parse the incoming XML into a dataset and an entity collection, and both turn data-layer
' failures into captioned messages appended to the shared StrErrMsg. Each returns a two-element
' array of status and message text, and the group id passed in goes to every data-layer check.
' ScrXmlCaption must be set before either call, and ScrXmlSchema before FnRecordValidation,
' because both are read during validation.
Imports System.Globalization
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DEP_DAL
Imports System.Data
Imports System.Xml
Imports System.Data.SqlClient
Imports TTDataAccess.BSData
Imports WELNONOFRW.FRW.CBS_Constants.MESSAGE_CONSTANT

Namespace DEP_BL
    Public Class BL_LienMarking
        Dim dsOM As DataSet
        Dim ColnEntVar() As Collection
        Dim strLang, XMLSchema, StrErrMsg As String
        Dim stracctid As String
        ''' <summary>
        ''' These answer arrays serve FnRecValdtn only; FnRecordValidation declares local arrays of
        ''' the same names, so it never touches these.
        ''' </summary>
        Dim StrRet(2), StrLclRet(2) As String
        Private strstat As String
        Private strlogdt As String
        Private strunqid As String
        Private strusrid As String
        Private strMnuID As String
        Private strbrid As String
        Private strprdid As String
        Private strScrID As String
        Private _ScrXmlSchema As String
        Private StrMsgParam As String
        Private strerrmsg1 As String
        Private _ScrXmlCaption As String
        Private stroprbrid As String
        Dim BlnResult As Boolean
        Dim objDAL As New DAL_LienMarking
        Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
        Dim objBLVldn As New clsDALBusnValidation
        Dim objTTDepr As New FRW.TTDeveloper.StrManip
        Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
        Dim objBConfg As New FRW.CBS_Config.CBS_Config
        Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
        Dim objthedll As New FRW.TTDeveloper.StrManip
        Dim ObjDALComm As New DAL_SAMCommon

        Public Property ScrXmlSchema() As String

            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set

        End Property

        Public Property ScrXmlCaption() As String

            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set

        End Property

        ''' <summary>
        ''' Element 0 of the result is 1 when no field check failed and FnChkKyFlds_DEP returned 1,
        ''' and -1 when none failed and it returned anything else. It is 0 when any field check
        ''' failed.
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal strXML As String, ByVal strgroupid As String) As String()

            Dim IntResult As Integer
            Try
                ' -1 means no field check has failed yet; any failure sets it to 0, which later
                ' stops the key-field check.
                Dim strasgnhld As String = "-1"
                dsOM = New DataSet
                'Call XMLParser.function to create dataset with XML data
                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")

                '-------------------------------------------XMLStarts-----------------------------------------
                strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strusrid = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
                strlogdt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
                stroprbrid = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")

                ' Reads the first row only; cells are converted to String on assignment, and an
                ' empty value skips that field's check.
                strbrid = dsOM.Tables(0).Rows(0).Item("BrID")
                strprdid = dsOM.Tables(0).Rows(0).Item("PrdID")
                stracctid = dsOM.Tables(0).Rows(0).Item("AcctID")

                If strbrid <> "" Then

                    'Check whether the branch value exists in branch table
                    BlnResult = ObjDALComm.FnIsValidBrId(strunqid, strbrid, stroprbrid, strMnuID)
                    If Not (BlnResult) Then

                        StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tLienRefDet", "BrID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")

                        Dim strErrMsg4 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strErrMsg4, "")
                        StrRet(1) = StrErrMsg
                        ' StrRet(0) is set to 0 at once, but the final mapping below sets it again
                        ' from strasgnhld and IntResult.
                        StrRet(0) = "0"
                        strasgnhld = "0"
                    End If
                End If

                If strprdid <> "" Then


                    'Check whether the product value exists
                    StrLclRet = objDAL.FnPrdIDchk(strunqid, strprdid, strgroupid)
                    If StrLclRet(0) <> "1" Then

                        StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tLienRefDet", "PrdID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")

                        Dim strErrMsg3 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strErrMsg3, "")
                        StrRet(1) = StrErrMsg
                        StrRet(0) = "0"
                        strasgnhld = "0"
                    End If
                End If

                ' The account check runs even after a branch or product failure, so one call can
                ' report all three fields.
                If stracctid <> "" Then

                    'Check whether the account value exists
                    StrLclRet = objDAL.FnAcctIDchk(strunqid, strbrid, strprdid, stracctid, strgroupid)
                    If StrLclRet(0) <> "1" Then

                        StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tLienRefDet", "AcctID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")

                        Dim strErrMsg5 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strErrMsg5, "")
                        StrRet(1) = StrErrMsg
                        StrRet(0) = "0"
                        strasgnhld = "0"
                    End If
                End If
                'CheckKey fields
                If strasgnhld <> "0" Then

                    ' Runs only when all three field checks passed or were skipped as empty.
                    StrLclRet = objDAL.FnChkKyFlds_DEP(strunqid, strbrid, strprdid, stracctid, strgroupid)
                    ' Element 0 is compared with the number 1 after conversion. On success the
                    ' data layer's own message becomes the answer text; otherwise the accumulated
                    ' StrErrMsg is returned.
                    If StrLclRet(0) = 1 Then
                        StrRet(1) = StrLclRet(1)
                        IntResult = 1
                    Else
                        StrRet(1) = StrErrMsg
                        IntResult = "-1"
                    End If
                Else
                    ' A field failure skips the key check, and an IntResult of 0 falls through to
                    ' a final status of 0.
                    IntResult = "0"
                End If

                ' Example: the product check fails, so strasgnhld is 0, the key check is skipped
                ' and StrRet(0) is 0. With all fields valid and FnChkKyFlds_DEP returning 1,
                ' IntResult is 1 and StrRet(0) is 1.
                If IntResult = "-1" And strasgnhld = "-1" Then
                    StrRet(0) = "-1"
                ElseIf IntResult = "1" And strasgnhld = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If

                Return StrRet

            Catch
                Throw
            Finally

            End Try

        End Function

        ''' <summary>
        ''' Checks every row of the details grid in one data-layer call. Element 0 of the result is
        ''' 0 when that call reported errors and -1 otherwise.
        ''' </summary>
        Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String, ByVal strgroupid As String) As String()

            Dim ColEntry() As Collection
            Try
                Dim dsmain As New DataSet
                Dim StrRet(2), StrLclRet(2) As String
                Dim dsCollCodeDetl As New DataSet
                Dim dsLoanDetail As New DataSet
                Dim GrdCollXml As String
                Dim strLang As String

                ' Parsed with the screen schema; ColEntry is local, so the language and screen id
                ' come from this call's XML only.
                objXMLMsg.FuncGetXMLString(strxml, ColEntry, dsmain, StrErrMsg, _ScrXmlSchema)
                strLang = objBSyGen.FnRtnEntColValue(ColEntry, "evUsrBrwLang")
                strScrID = objBSyGen.FnRtnEntColValue(ColEntry, "evScrId")

                Dim StrSrcTableName As String = "SAM_tLienRefDet"

                'Validating Details grid
                GrdCollXml = dsmain.Tables("TBLCONTROL").Rows(0).Item("GrdLienDetails_GrdXml")

                dsCollCodeDetl = objthedll.FnXMLToDS(GrdCollXml, "")
                Dim strGrd As String
                ' The data layer receives the grid as FnDSToXML writes it, so text in a cell
                ' stays escaped and is read back as text.
                strGrd = objthedll.FnDSToXML(dsCollCodeDetl)

                ' Here 1 in element 0 means errors were found, and element 1 holds them as XML
                ' with ERRORNO, CTRL and VALUE in each row.
                StrRet = objDAL.FNchkLienDetails(strunqid, strGrd, strgroupid)

                If StrRet(0) = "1" Then
                    Dim strErMsg1 As String
                    dsLoanDetail = objthedll.FnXMLToDS(StrRet(1), "")
                    ' Each error row becomes one message. FnGetMsg builds the text for the error
                    ' number in the user's language and names the control through the caption
                    ' source, then the row's value is appended.
                    For i As Integer = 0 To dsLoanDetail.Tables(0).Rows.Count - 1
                        strErMsg1 = objXMLMsg.FnGetMsg(dsLoanDetail.Tables(0).Rows(i).Item("ERRORNO"), strLang, dsLoanDetail.Tables(0).Rows(i).Item("CTRL"), StrSrcTableName, _ScrXmlCaption)
                        strErMsg1 = strErMsg1 + " " + dsLoanDetail.Tables(0).Rows(i).Item("VALUE")
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsLoanDetail.Tables(0).Rows(i).Item("ERRORNO"), "VALIDATION", strErMsg1, "")
                    Next

                    ' Example: the data layer returns 1 with two error rows, so two messages are
                    ' appended and the status becomes 0, the failure code.
                    StrRet(0) = "0"
                    StrRet(1) = StrErrMsg
                End If

                ' A status of 0, whether set above or returned directly by the data layer, stays
                ' 0; every other status becomes -1.
                If StrRet(0) = "0" Then
                    StrLclRet(0) = "0"
                Else
                    StrLclRet(0) = "-1"
                End If
                StrLclRet(1) = StrErrMsg
                ' The returned text is built by FuncSetXMLString from the entity collection, the
                ' parsed dataset and the accumulated messages.
                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColEntry, dsmain, StrErrMsg)

                Return StrLclRet

            Catch Ex As Exception

                ' Rethrows unchanged, so the caller sees the original exception and stack trace.
                Throw
            Finally

            End Try

        End Function

    End Class

End Namespace
