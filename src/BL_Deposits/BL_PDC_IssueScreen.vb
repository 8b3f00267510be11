' Validates the branch, product and account fields of one screen record. FnRecValdtn parses the
' screen XML into a dataset and an entity collection, then checks each non-empty field against the
' data layer. It runs a combined field check through FnchkFlds and folds both outcomes into a
' two-element answer. Each failed check appends a captioned validation message to one running
' message string. The ScrXmlSchema and ScrXmlCaption properties are read during that call, so set
' them first. Most working values are class fields, so an instance should serve one call at a
' time.
Imports WELNONO.DAL_Deposits
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Collections.ObjectModel
Imports System.Data
Imports WELNONOFRW.FRW.CBS_Constants.Master_Tables
Imports WELNONOFRW.FRW.CBS_Constants.MESSAGE_CONSTANT
Imports WELNONO.WELNONOGEN

Namespace BL_Deposits
    Public Class BL_PDC_IssueScreen
        Dim IntResult As Integer
        ''' <summary>
        ''' StrRet is the answer, with status in element 0 and message text in element 1; StrLclRet
        ''' is scratch that the data layer's result later replaces whole.
        ''' </summary>
        Dim StrRet(2), StrLclRet(2) As String
        Dim acctid, prdid, Brid, retval As String
        ''' <summary>
        ''' Status of the single-field checks: -1 while none has failed and 0 once any has.
        ''' </summary>
        Dim strretval As String = "-1"
        Dim intretval As Integer
        Dim dsOM, dshdr As DataSet
        Dim colParam As Collection
        Dim ColnEntVar() As Collection
        Dim objDAL As New WELNONO.DAL_Deposits.DAL_PDC_IssueScreen
        Private objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
        Dim strerrmsg, strLang As String
        Dim StrMsgParam As String
        Dim strerrmsg1 As String
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        Dim str As String
        ''' <summary>
        ''' Element 0 of the result is 1 when no field check failed and FnchkFlds returned 1; it is
        ''' -1 when no field check failed and FnchkFlds returned anything else. It is 0 whenever a
        ''' field check failed, whatever FnchkFlds said.
        ''' </summary>
        Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
            Dim LangCulture As String
            Try
                dsOM = New DataSet
                '-------------------------------------------XMLStarts-----------------------------------------
                objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
                ' The user's browser language picks the text of the branch message; the product
                ' and account messages are always read in en-US.
                LangCulture = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                ' strretval is a field, so it is reset here; otherwise a failure from an earlier
                ' call would carry into this one.
                strretval = "-1" : StrRet(1) = strerrmsg

                ' Only the first row of SAM_tPDC is validated, and its Object cells are converted
                ' to String on assignment.
                Brid = dsOM.Tables("SAM_tPDC").Rows(0).Item("BrID")
                prdid = dsOM.Tables("SAM_tPDC").Rows(0).Item("PrdId")
                acctid = dsOM.Tables("SAM_tPDC").Rows(0).Item("AcctID")
                '-------------------------------------------XMLEnds-----------------------------------------
                If dsOM.Tables("SAM_tPDC").Rows(0).Item("BrID") <> "" Then
                    Dim objDALComm As New DAL_SAMCommon
                    Dim strMnuID As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                    Dim strOprBrID1 As String = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                    'Validate Non-Key fields
                    Dim strTableNam As String = "SAM_tPDC"
                    Dim strFldName As String = "BrID"
                    Dim objBlBrId As Boolean = objDALComm.FnIsValidBrId(strunqid, Brid, strOprBrID1, strMnuID)
                    'Branch Invalid
                    If Not objBlBrId Then
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableNam, strFldName)
                        strerrmsg1 = objthedll.FNReadResource("V025", LangCulture, "MSG")
                        Dim strErrMsg4 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        ' FuncAppendMessage adds this V025 entry to the running message, so
                        ' several failures reach the caller together.
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strErrMsg4, "")
                        StrLclRet(1) = strerrmsg
                        StrRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        strretval = "0"
                    End If
                    ' These are shared fields; clearing them keeps the branch caption and text out
                    ' of later messages.
                    strTableNam = ""
                    strFldName = ""
                    StrMsgParam = ""
                    strerrmsg1 = ""
                End If
                ''prdid validation
                Dim strexists As String


                If dsOM.Tables("SAM_tPDC").Rows(0).Item("PrdId") <> "" Then

                    ' Any return other than -1 counts as a failed product check.
                    retval = objDAL.FnPrdIDchk(strunqid, prdid)
                    If retval <> "-1" Then

                        StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strErrMsg2 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strErrMsg2, "")

                        StrLclRet(1) = strerrmsg
                        StrRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        strretval = "0"
                        ' Marks the product as failed, so the account check below, which is run
                        ' with the product id, is skipped.
                        strexists = "1"
                    End If
                End If

                ' Example: the product fails, strexists is 1, and the account is never checked;
                ' otherwise the account is checked when it is non-empty.
                If strexists = "1" Then
                Else
                    If dsOM.Tables("SAM_tPDC").Rows(0).Item("AcctID") <> "" Then

                        retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID")
                            strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                            Dim strErrMsg3 As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strErrMsg3, "")

                            StrLclRet(1) = strerrmsg
                            StrLclRet(0) = "0"
                            StrRet(1) = strerrmsg
                            strretval = "0"
                        End If
                    End If
                End If
                ' Runs even after field failures and replaces the whole StrLclRet array; its rows go
                ' into the answer only when the field checks passed.
                StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
                ' StrLclRet(0) is a string compared with the number 1, so it is converted before
                ' the comparison.
                If StrLclRet(0) = 1 Then
                    ' The combined check's message is used only when no field check failed;
                    ' otherwise the accumulated validation messages stay.
                    If strretval = "-1" Then StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    intretval = "-1"
                End If

                ' Example: all three fields pass, so strretval is -1, and FnchkFlds returns 1 in
                ' element 0, so intretval is 1 and StrRet(0) becomes 1; any field failure gives 0.
                If intretval = "-1" And strretval = "-1" Then
                    StrRet(0) = "-1"
                ElseIf intretval = "1" And strretval = "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "0"
                End If
                Return StrRet

            Catch ex As Exception
                ' Rethrows the exception unchanged, keeping its stack trace for the caller.
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Caption source that names the failing field in each message.
        ''' </summary>
        Public Property ScrXmlCaption() As String

            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal Value As String)
                _ScrXmlCaption = Value
            End Set

        End Property

        ''' <summary>
        ''' Schema handed to FuncGetXMLString when the screen XML is parsed.
        ''' </summary>
        Public Property ScrXmlSchema() As String

            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set

        End Property

    End Class

End Namespace
