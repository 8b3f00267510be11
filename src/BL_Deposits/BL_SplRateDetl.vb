' Validates a special-rate record sent in as an XML message before it is saved. FnRecValdtn parses
' the message into a dataset and entity-variable collections, then asks the data-access object to
' check three things: the product, the special rate, and the product detail for the effective
' date. Each failure adds a localized message to the shared error string, and a status code is
' derived from the combined outcome. FnRecordValidation only parses the message and serializes it
' again. Callers set ScrXmlSchema, which is used for parsing, and ScrXmlCaption, which is used for
' field captions, before validating.
Imports TTDataAccess.FRW
Imports WELNONOFRW
Namespace BL_DEPOSITS
Public Class BL_SplRateDetl
    Private IntResult As Integer       'Variable to capture return values from functions / Stored Procedures
    ''' <summary>
    ''' Each array has three slots (0 to 2). Slot 0 holds the status code and slot 1 holds the
    ''' accumulated messages.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String 'Return of Functions
    Dim dsOM As DataSet                'Dataset that contains either input values or retrieved values from database
    Dim colParam As Collection         'Input Param to Function USED TO CALL FUNCtiON GETXMLSTRING
    Dim ColnEntVar() As Collection     'Contains Bus Entity Variable collection
    Dim objDAL As New DAL_DEPOSITS.DAL_SplRateDetl
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim intretval As Integer
    Dim str As String
    Dim dshdr As New DataSet
    Dim ds As New DataSet
    Dim strScrID As String
    Dim strUsrID As String
    Dim strUnqid As String
    Dim strLogdt As String
    Dim strmode As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim objbnksysgen As New WELNONOGEN.clsWELNONOGEN


    Dim _ScrXmlCaption As String


    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            IntResult = -1
            ' strvalid stays "-1" only while the product and special-rate checks both pass; either
            ' failure sets it to "0".
            Dim strvalid As String = "-1"
            ' strUniq records the detail check: "-1" means no conflict, "0" means an
            ' effective-date clash and "1" means any other result.
            Dim strUniq As String = "-1"


            StrLclRet(0) = "-1"
            dsOM = New DataSet
            ' Parses the incoming XML into dsOM and ColnEntVar, using the schema set through
            ' ScrXmlSchema.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Only the first row of the first table is read. If that table is empty, the access
            ' throws and the Catch rethrows it to the caller.
            Dim strSplRateID As String = CStr(dsOM.Tables(0).Rows(0).Item("SplRateID"))
            Dim strPrdID As String = CStr(dsOM.Tables(0).Rows(0).Item("PrdID"))
            Dim stEffDate As String = CStr(dsOM.Tables(0).Rows(0).Item("EffDate"))

            Dim strLang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim streVOprtnTag As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            'CHECK PRODUCT SPECIAL RATE EXISTS IN PRODUCT TABLE
            StrRet = objDAL.FnChkPrID(strunqid, strPrdID)
            ' Any reply other than "1" is treated as the product not being found.
            If StrRet(0) <> "1" Then
                ' The caption of the PrdID field becomes the parameter of message V025.
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdSPLRates", "PrdID")
                strerrmsg1 = objthedll.FNReadResource("V025", strLang, "MSG")
                Dim strErrMessage = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strErrMessage, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                strvalid = "0"
            End If

            ' StrRet is replaced here, so the earlier failure survives only in strerrmsg, which
            ' carries it into later appends.
            StrRet = objDAL.FnChkSplrate(strunqid, strSplRateID)
            If StrRet(0) <> "1" Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdSPLRates", "splrate")
                strerrmsg1 = objthedll.FNReadResource("V025", strLang, "MSG")
                Dim strErrMessage = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strErrMessage, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                strvalid = "0"
            End If
            StrRet = objDAL.FnChkPrdDetl(strunqid, strPrdID, stEffDate, strSplRateID, streVOprtnTag)
            Dim dsResult As New DataSet
            ' FnChkPrdDetl returns its result as XML in slot 1. The "msg" column of the first
            ' converted row drives the branch below.
            dsResult = objthedll.FnXMLToDS(StrRet(1), "")
            StrRet(0) = dsResult.Tables(0).Rows(0).Item("msg")
            If StrRet(0) = "-1" Then
                strUniq = "-1"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objthedll.FNReadResource("V017", strLang, "MSG"), "")
                StrRet(1) = strerrmsg
            ElseIf StrRet(0) = "0" Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdSPLRates", "EffDate")
                ' The caption is joined with itself by "|", so it is supplied twice as the
                ' parameters of message V004.
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam & "|" & StrMsgParam, objthedll.FNReadResource("V004", strLang, "MSG"))
                ' The effective date returned by the detail check is appended after the message
                ' text.
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V004", "PROCESS", StrMsgParam + " : " + dsResult.Tables(0).Rows(0).Item("EffDate"), "")
                StrRet(0) = "0"
                StrRet(1) = strerrmsg
                strUniq = "0"
            Else

                ' Any msg value other than "-1" or "0" falls here and reports V023 with the fixed
                ' parameter "RECORD".
                StrMsgParam = "RECORD"
                strerrmsg1 = objthedll.FNReadResource("V023", strLang, "MSG")
                Dim strErrMessage = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strErrMessage, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                strUniq = "1"
            End If
            ' Combines both outcomes. "-1" requires every check to pass, and "1" requires passing
            ' existence checks with an unrecognised detail reply. Anything else gives "0". For
            ' example, a missing product with detail "-1" yields "0".
            If strvalid = "-1" And strUniq = "-1" Then
                StrRet(0) = "-1"
            ElseIf strvalid = "-1" And strUniq = "1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            ' Slot 1 holds strerrmsg on every path, since each detail branch assigns it.
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the message and returns it serialized again with status "-1"; no business checks are
    ''' made. The local ColnEntVar hides the class field.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim dsVldtn As New DataSet
        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim StrError As String
        Dim dsChkUnq As New DataSet
        Dim strvalid As String = "-1"
        Dim dsPrdDt As New DataSet
        Try
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsVldtn, strerrmsg, _ScrXmlSchema)

            'For reading captions from the schema
            Dim strLang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strXMLTbl As String = "SAM_tPrdSPLRates"
            StrRet(0) = "-1"
            StrRet(1) = strerrmsg
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsVldtn, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

   

    'Function created to fetch values for the message ids.

    Private Function FnGetMsg(ByVal strMsgID As String, ByVal strLang As String, Optional ByVal strFldName As String = "", Optional ByVal strTblName As String = "", Optional ByVal strXMLCaption As String = "") As String

        ' Reads the message template. If pipe-separated field names are given, it concatenates
        ' their captions into the implicit return variable and substitutes them into the template.
        ' For example, "PrdID|EffDate" passes both captions joined with no separator.
        Try
            Dim strMsgField As String
            strMsgField = objthedll.FNReadResource(strMsgID, strLang, "MSG")
            If strFldName <> "" Then
                For intCnt As Integer = 0 To strFldName.Split("|"c).Length - 1
                    FnGetMsg += WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(strXMLCaption, strTblName, strFldName.Split("|"c)(intCnt))
                Next
                strMsgField = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(FnGetMsg, strMsgField)
            End If
            Return strMsgField
        Catch ex As Exception
            Throw
        End Try
    End Function

    

    ''' <summary>
    ''' Caption schema that FnRecValdtn reads field captions from.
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
    ''' Schema passed to FuncGetXMLString by both validation methods.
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
