' Validates a certificate request posted as XML before it is saved. Each public method parses the
' XML into the shared colResult collection and a DataSet, and reads the first row of the parsed
' data. It then runs branch, product, account, receipt and certificate checks through the
' data-access object, adding one message to strerrmsg for each failed check. A string flag starts
' at "-1" and drops to "0" on any failure. The returned array carries that status in element 0
' and, in element 1, the rebuilt XML with the messages; set ScrXmlSchema and ScrXmlCaption first,
' because the parse and the message captions read them.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Globalization
Imports WELNONOFRW.FRW
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DEPOSITS_DAL

Public Class BL_CertStatus
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objdal As New DEPOSITS_DAL.DAL_CertStatus
    Dim objWELNONOGEN As New clsWELNONOGEN
    ''' <summary>
    ''' Culture used to parse dates from the request and the database, so day and month positions
    ''' follow this culture rather than the server's; the True argument lets user overrides of that
    ''' culture apply.
    ''' </summary>
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As New TTDeveloper.StrManip
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader
    Private ObjDALComm As New DAL_SAMCommon
    Dim BlnResult As Boolean
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    Dim strerrmsg As String
    ''' <summary>
    ''' Schema string handed to every XML parse in this class; set through ScrXmlSchema.
    ''' </summary>
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' Caption source read by FnReadCaption to put field labels into messages; set through
    ''' ScrXmlCaption.
    ''' </summary>
    Dim _XMLSchema As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim stropBr As String
    Dim stracctid As String
    Dim strMnuID As String
    Dim strrec As String
    Dim mode As String
    Dim strLang As String
    Dim strBusnDt As String
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strerrmsg1 As String
   
    Dim StrMsg As String
    Dim StrMsgParam As String
    Dim Strappend As String
    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim GDate As Date
    Dim GDDate As Date
  
    ''' <summary>
    ''' Checks a request's key fields: branch access, product and account, and, outside mode "N",
    ''' certificate existence and approval. Every check runs even after an earlier one fails, so one
    ''' call can return several messages. Element 0 of the result is "-1" when all checks pass and
    ''' "0" otherwise.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim LclResult() As String
        Dim DSCertType As DataSet
        Dim ArrKeyFields(2) As String
        Dim strBrCode As String
        Dim ArrRecAval(2) As String
        Dim objdatacertstatus As DEPOSITS_DAL.DAL_CertStatus
        Dim strProdCode As String
        Dim ArrAcctid(2) As String
        Dim strAcctChk As String
        Dim strReceiptid As String
        Dim strRetValue As String
        Dim ArrReceiptid(2) As String
        Dim colReceiptid() As Collection
        Dim ArrValue(2) As String
        Try

            DSCertType = New DataSet
            ArrKeyFields = New String(2) {}
            ArrRecAval = New String(2) {}
            ArrAcctid = New String(2) {}

            strRetValue = "-1"
            ' Header values such as screen, mode and language land in colResult, the record fields
            ' in DSCertType, and any parse message in strerrmsg.
            objxml.FuncGetXMLString(strxml, colResult, DSCertType, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            stropBr = objWELNONOGEN.FnRtnEntColValue(colResult, "evBrId")
            ' Pass flag for this call; each failed check below sets it to "0", and nothing in this
            ' method sets it back.
            ArrRecAval(0) = "-1"

            ' Only the first row of the first table is read; a request with no row raises an
            ' exception, which the Catch rethrows to the caller.
            strBrCode = DSCertType.Tables(0).Rows(0)("BrID")
            strReceiptid = DSCertType.Tables(0).Rows(0)("ReceiptID")
            ' Confirms that the record's branch may be used from the operator's branch evBrId for
            ' this menu; a refusal adds V002 with the BrID caption filled into the message.
            BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, strBrCode, stropBr, strMnuID)
            If BlnResult = False Then
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tDupCertDetl", "BrID")
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                Strappend = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend, "")
                ArrKeyFields(1) = strerrmsg
                ArrRecAval(0) = "0"
                strRetValue = 0
            End If
            strProdCode = DSCertType.Tables(0).Rows(0)("PrdID")
            ' An empty result adds V009; a non-empty result stays in strRetValue.
            strRetValue = objdal.Fn_sSelPrID(struniqueid, strProdCode)
            If strRetValue = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                ArrKeyFields(1) = strerrmsg
                ArrRecAval(0) = "0"
                strRetValue = 0
            End If
            stracctid = DSCertType.Tables(0).Rows(0)("AcctID")
            ' The account lookup is keyed by branch, product and account together, so an account
            ' held under another product still returns empty and adds V015.
            strAcctChk = objdal.FnChkAcctid(struniqueid, strBrCode, strProdCode, stracctid)
            If strAcctChk = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                ArrKeyFields(1) = strerrmsg
                ArrRecAval(0) = "0"
                strRetValue = 0
            End If

            ' Mode "N" skips this existence check; any other mode adds V017 when element 0 of the
            ' lookup result is 0.
            If mode <> "N" Then
                ArrReceiptid = objdal.FnChkCertRecords(struniqueid, strBrCode, strProdCode, stracctid, strReceiptid)

                ' The string element is compared numerically, so "0" matches here.
                If ArrReceiptid(0) = 0 Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strLang, "MSG"), "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"

                End If
               

            End If

            ' Modes "N" and "V" skip this check; in any other mode, an element 0 of "1" from
            ' FnChkCertApprove adds V194.
            If mode <> "N" And mode <> "V" Then
                ArrValue = objdal.FnChkCertApprove(struniqueid, strBrCode, strProdCode, stracctid, strReceiptid)
                If ArrValue(0) = "1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V194", "VALIDATION", objttdev.FNReadResource("V194", strLang, "MSG"), "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"
                End If
            End If

            ' Maps the pass flag to the returned status: "0" if any check failed, otherwise "-1".
            If ArrRecAval(0) = 0 Then
                ArrKeyFields(0) = "0"
            Else
                ArrKeyFields(0) = "-1"
            End If
            ' Rebuilds the XML from colResult, the parsed DataSet and the accumulated messages;
            ' the caller reads this in element 1, so the messages travel inside the returned XML.
            ArrKeyFields(1) = objxml.FuncSetXMLString(colResult, DSCertType, strerrmsg)
            Return ArrKeyFields

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Validates a certificate record by its CertType. The values "origin", "Dup", "Renew" and
    ''' "Can" each run their own receipt checks, and any other value goes straight to the shared
    ''' checks. Receipt-number checks then follow for every type, plus an approval check for
    ''' operations "NC" and "GC". As in FnKeyvaldtn, a failure only adds a message and lowers the
    ''' flag, and the status and XML come back in elements 0 and 1.
    ''' </summary>
    Public Function FnRecordValidation(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim dsOutXMLDoc As DataSet
        Dim strBrCode As String
        Dim LclResult(2) As String
        Dim ArrKeyFields(2) As String
        Dim strProdCode As String
        Dim strAcctNo As String
        Dim strReceiptid As String
        Dim STRRetVal As String
        Dim strCertType As String
        Dim ArrRecAval(2) As String
        Dim strORRecpt As String
        Dim ArrOpeDat(2) As String
        Dim strAPprec As String
        Dim strRecVerf As String
        Dim StrReceiptno As String
        Dim ArrOrRecp(2) As String
        Dim StrCancParam As String
        Dim StrDateVerfy As String
        Dim StrOpeningDate As String
        Dim strOPenDat As String
        Dim StrCurrDetl As String
        Dim ArrReceCan(2) As String
        Dim StrOrgReceiptno As String
        Dim dsOrgRectn As DataSet
        Dim dsRecnt As DataSet
        Dim ArrReceiptno(2) As String
        Dim ArrRencee(2) As String
        Dim StrRecutorg As String
        Dim StrMsgParam As String
        Dim strPRMName1 As String
        Dim dsReceStat As DataSet
        Dim objConn As Data.OleDb.OleDbConnection
        Dim ToDt As Date
        Dim GDDate As Date
        Dim TypeCert As String
        Dim FlgVald As String
        Dim ArrStatus(2) As String
        Dim BlnResult As Boolean
        Try
            dsOutXMLDoc = New DataSet
            LclResult = New String(2) {}
            ArrKeyFields = New String(2) {}
            ArrRecAval = New String(2) {}
            dsReceStat = New DataSet
            ArrStatus = New String(2) {}
            ' TypeCert stays "Y" while a branch's first receipt lookup succeeds; a failure sets
            ' "N" and skips that branch's second check, so one missing receipt yields one V102
            ' message instead of two.
            TypeCert = "Y"
            dsOrgRectn = New DataSet
            dsRecnt = New DataSet
            objConn = New Data.OleDb.OleDbConnection
            objxml.FuncGetXMLString(strxml, colResult, dsOutXMLDoc, strerrmsg, _ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            ' Pass flag; each failed check below sets it to "0".
            ArrRecAval(0) = "-1"
            strBrCode = dsOutXMLDoc.Tables(0).Rows(0)("BrID")
            strProdCode = dsOutXMLDoc.Tables(0).Rows(0)("PrdID")
            strAcctNo = dsOutXMLDoc.Tables(0).Rows(0)("AcctID")
            strReceiptid = dsOutXMLDoc.Tables(0).Rows(0)("ReceiptID")
            strCertType = dsOutXMLDoc.Tables(0).Rows(0)("CertType")
            StrReceiptno = dsOutXMLDoc.Tables(0).Rows(0)("ReceiptNo")
            If strCertType = "origin" Then

                ' Operation "MC" skips this check; otherwise a result of "1" from FnChkRecptorigin
                ' adds V101.
                If strOPRTN <> "MC" Then
                    strORRecpt = objdal.FnChkRecptorigin(struniqueid, strBrCode, strProdCode, strAcctNo)
                    If strORRecpt = "1" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V101", "VALIDATION", objttdev.FNReadResource("V101", strLang, "MSG"), "")
                        ArrKeyFields(1) = strerrmsg
                        ArrRecAval(0) = "0"
                    End If
                End If

                ' An element 0 of "-1" means data was found, and element 1 holds it as XML whose
                ' first row gives DepEffDt.
                ArrOpeDat = objdal.FnSelopeningdate(struniqueid, strBrCode, strProdCode, strAcctNo)
                If ArrOpeDat(0) = "-1" Then
                    dsRecnt = objttdev.FnXMLToDS(ArrOpeDat(1), "")
                    StrOpeningDate = dsRecnt.Tables(0).Rows(0)("DepEffDt")
                End If
                ' If the lookup did not return "-1", StrOpeningDate is still Nothing and
                ' Convert.ToDateTime yields DateTime.MinValue, so the comparison below cannot add
                ' V005.
                GDate = Convert.ToDateTime(StrOpeningDate, Cinfo)
                GDDate = Convert.ToDateTime(dsOutXMLDoc.Tables("DEP_tDupCertDetl").Rows(0)("CertIssDt"), Cinfo)
                ' DateDiff counts days from the issue date to the opening date, so a positive
                ' value means the certificate is dated before the opening. For example, issue on 1
                ' April and opening on 5 April give 4, which adds V005 with the CertIssDt caption
                ' and "Account opening on" as its parameters.
                If DateDiff("d", GDDate, GDate) > 0 Then
                    StrtblNm = "DEP_tDupCertDetl"
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "CertIssDt")
                    StrMsgParam = StrMsgParam & "|Account opening on"
                    strPRMName1 = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V005", strLang, "MSG"))
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V005", "VALIDATION", strPRMName1, "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"

                End If

            ElseIf strCertType = "Dup" Then
                ' Each of "Dup", "Renew" and "Can" first needs FnChkRecptoriginCancel to return a
                ' value for this receipt id; an empty result adds V102.
                strORRecpt = objdal.FnChkRecptoriginCancel(struniqueid, strBrCode, strProdCode, strAcctNo, strReceiptid)
                If strORRecpt = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"), "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"
                    TypeCert = "N"
                End If
                If TypeCert = "Y" Then
                    ' Second check for "Dup": an empty result from FnChkOriginCancell adds V192.
                    strORRecpt = objdal.FnChkOriginCancell(struniqueid, strBrCode, strProdCode, strAcctNo)
                    If strORRecpt = "" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V192", "VALIDATION", objttdev.FNReadResource("V192", strLang, "MSG"), "")
                        ArrKeyFields(1) = strerrmsg
                        ArrRecAval(0) = "0"
                    End If
                End If

            ElseIf strCertType = "Renew" Then
                strORRecpt = objdal.FnChkRecptoriginCancel(struniqueid, strBrCode, strProdCode, strAcctNo, strReceiptid)
                If strORRecpt = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"), "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"
                    TypeCert = "N"
                End If
                If TypeCert = "Y" Then
                    ' When this lookup returns "-1", the receipt number comes from the first row
                    ' of the XML in element 1.
                    ArrReceiptno = objdal.FnChkRecptnoRenewal(struniqueid, strBrCode, strProdCode, strAcctNo)

                    If ArrReceiptno(0) = "-1" Then
                        dsRecnt = objttdev.FnXMLToDS(ArrReceiptno(1), "")
                        StrRecutorg = dsRecnt.Tables(0).Rows(0)("Receiptno")
                    End If
                    ' If nothing was found, StrRecutorg stays Nothing, which VB string comparison
                    ' treats as an empty string; any non-empty ReceiptNo then differs and adds
                    ' V102.
                    If StrRecutorg <> StrReceiptno Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"), "")
                        ArrKeyFields(1) = strerrmsg
                        ArrRecAval(0) = "0"
                    End If

                End If

               
            ElseIf strCertType = "Can" Then
                strORRecpt = objdal.FnChkRecptoriginCancel(struniqueid, strBrCode, strProdCode, strAcctNo, strReceiptid)
                If strORRecpt = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"), "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"
                    TypeCert = "N"
                End If
                If TypeCert = "Y" Then
                    ' The account's receipt number is compared with the request's ReceiptNo, and a
                    ' difference adds V193; a lookup that does not return "-1" leaves
                    ' StrOrgReceiptno as Nothing.
                    ArrOrRecp = objdal.FnGetOriginReceiptno(struniqueid, strBrCode, strProdCode, strAcctNo)
                    If ArrOrRecp(0) = "-1" Then
                        dsOrgRectn = objttdev.FnXMLToDS(ArrOrRecp(1), "")
                        StrOrgReceiptno = dsOrgRectn.Tables(0).Rows(0)("Receiptno")
                    End If
                    If StrOrgReceiptno <> StrReceiptno Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V193", "VALIDATION", objttdev.FNReadResource("V193", strLang, "MSG"), "")
                        ArrKeyFields(1) = strerrmsg
                        ArrRecAval(0) = "0"

                    End If
                End If
            End If

            ' Runs for every CertType: an element 0 of 0 from FnChkRecptno adds V002 with the
            ' ReceiptNo caption.
            ArrReceCan = objdal.FnChkRecptno(struniqueid, strBrCode, strProdCode, StrReceiptno)
            If ArrReceCan(0) = 0 Then
                StrtblNm = "DEP_tDupCertDetl"
                StrFldNm = "ReceiptNo"
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                ArrKeyFields(1) = strerrmsg
                ArrRecAval(0) = "0"
            End If
            
            ' Type "Can" and operation "MC" skip the duplicate receipt-number check; otherwise a
            ' "1" from FnChkRecptNoDup adds V023.
            If strCertType <> "Can" Then
                If strOPRTN <> "MC" Then
                    ' The returned flag replaces the receipt number in StrReceiptno; no later line
                    ' reads the number.
                    StrReceiptno = objdal.FnChkRecptNoDup(struniqueid, strBrCode, strProdCode, StrReceiptno)
                    If StrReceiptno = "1" Then
                        StrtblNm = "DEP_tDupCertDetl"
                        StrFldNm = "ReceiptNo"
                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                        strerrmsg1 = objttdev.FNReadResource("V023", strLang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                        ArrKeyFields(1) = strerrmsg
                        ArrRecAval(0) = "0"
                    End If
                End If

            End If

            ' Only operations "NC" and "GC" check approval; an element 0 of 0 from
            ' FnRecordApproval adds V195.
            If strOPRTN = "NC" Or strOPRTN = "GC" Then
                ArrStatus = objdal.FnRecordApproval(struniqueid, strBrCode, strProdCode, strAcctNo)
                If ArrStatus(0) = 0 Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V195", "VALIDATION", objttdev.FNReadResource("V195", strLang, "MSG"), "")
                    ArrKeyFields(1) = strerrmsg
                    ArrRecAval(0) = "0"

                End If
            End If
            ' The flag is compared as the string "-1" here, so only a flag no check has lowered
            ' gives status "-1".
            If ArrRecAval(0) = "-1" Then
                ArrKeyFields(0) = "-1"
            Else
                ArrKeyFields(0) = "0"
            End If
            ArrKeyFields(1) = objxml.FuncSetXMLString(colResult, dsOutXMLDoc, strerrmsg)
            Return ArrKeyFields
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema passed to both parses; set it before calling either validation method.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Caption source, kept in _XMLSchema and read by FnReadCaption when a message needs a field
    ''' label; set it before validation.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property
End Class
