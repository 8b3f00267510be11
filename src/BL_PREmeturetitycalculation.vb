' Validates a certificate entry request that arrives as an XML string, in two stages: a key-level
' check and a record-level check. Each method unpacks the request with the shared XML helper into
' a header collection and a dataset. It reads fields from the first row of the first table, runs
' data-access lookups and appends localized validation messages to the shared error string field.
' Each returns a string array whose first slot is "-1" when every check passed and "0" otherwise,
' and whose second slot is the request serialized again with the accumulated messages. Both schema
' properties should be set before either method is called, because parsing reads one and caption
' lookups read the other.
Imports System.Globalization

Imports System.Data.SqlClient
Imports System.Data.OleDb


Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DEPOSITS_DAL

Public Class BL_PREmeturetitycalculation

    '************************************************************************************************
    '   NAME            : Business Layer- Premature Maturity Entry'
    '************************************************************************************************

#Region "Declaration of variables "

    Private ObjWELNONO As New clsWELNONO
    Dim objxml As New clsXMLMessage
    Private objdal As New DAL_CertStatus
    Private objWELNONOGEN As New clsWELNONOGEN
    ''' <summary>
    ''' Culture used to parse the date strings compared in FnRecordValidation; the True argument
    ''' lets user-overridden settings for that culture apply.
    ''' </summary>
    Dim Cinfo As New CultureInfo("hi-IN", True)
    Private objttdev As New StrManip
    Private DSObj As DataSet
    Private objds As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader
    Dim ObjDALComm As New DAL_SAMCommon
    Dim BlnResult As Boolean
    Private colResult() As Collection
    Private colParam As Collection
    Private lngRows, lngCols, lngloop As Long
    ''' <summary>
    ''' _ScrXmlSchema is handed to the XML parser and _XMLSchema to caption lookups; both are set
    ''' only through the two public properties.
    ''' </summary>
    Private strerrmsg, _ScrXmlSchema As String, _XMLSchema As String, strscreen As String
    Private strcrtdby As String, strcrtddt As String
    Private intResult As Integer
    Private struniqueid As String, stropBr As String, stracctid As String, strMnuID As String, strrec As String
    Private mode As String
    Private strLang As String, strBusnDt As String, strOPRTN As String, strDatetime As String
    Private strerrmsg1 As String, StrMsg As String, StrMsgParam As String, Strappend As String
    Private StrtblNm As String, StrFldNm As String
    ''' <summary>
    ''' Hold the account opening date and the certificate issue date while FnRecordValidation
    ''' compares them.
    ''' </summary>
    Private GDate As Date, GDDate As Date

#End Region

#Region "Validations For Screen Validations"


#End Region

#Region "Additional Required validation"


    ''' <summary>
    ''' Key-level validation of branch rights, product, account and certificate records; every
    ''' failing check adds a message instead of stopping, so one call reports all failures together.
    ''' </summary>
    Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim colResult() As Collection
        Dim dsXml As New DataSet, myIntLcount As Integer, myStrSQL As String
        Dim StrBrid, strError As String, strdef As String, strsign As String
        Dim strProduct, strReceiptid, strFunction As String
        Dim StrarrAcct(2) As String
        Dim StrarrRecode(2) As String
        Dim strReturn(2) As String
        Dim Strresult As String

        Try
            ' Strresult records failures of the branch, product and account checks, while
            ' StrarrAcct(0) records the certificate checks; the final result combines both.
            Strresult = "-1"
            objxml.FuncGetXMLString(strxml, colResult, dsXml, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            stropBr = objWELNONOGEN.FnRtnEntColValue(colResult, "evBrId")

            StrarrAcct(0) = "-1"

            ' Only the first row of the first table is read, so a request with no rows throws and
            ' the Catch passes the exception on.
            StrBrid = dsXml.Tables(0).Rows(0).Item("BrID")
            strReceiptid = dsXml.Tables(0).Rows(0).Item("ReceiptID")
            'Checking The user Is having proper Branch Rights.
            BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, StrBrid, stropBr, strMnuID)
            ' The failure message is built by substituting the BrID field caption into resource
            ' message V002.
            If BlnResult = False Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tDupCertDetl", "BrID")
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                Strappend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend)
                strReturn(1) = strerrmsg
                StrarrAcct(0) = "0"
                Strresult = "0"
            End If

            strProduct = dsXml.Tables(0).Rows(0).Item("PrdID")
            'PRJ-502-Cash payment for certificate
            Dim Strres As String
            Strres = objdal.Fn_sSelPrID(struniqueid, strProduct)
            ' An empty result from the product lookup means the product is rejected.
            If Strres = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"))
                strReturn(1) = strerrmsg
                StrarrAcct(0) = "0"
                Strresult = "0"
            End If
            'END
            stracctid = dsXml.Tables(0).Rows(0).Item("AcctID")
            strsign = objdal.FnChkAcctid(struniqueid, StrBrid, strProduct, stracctid)
            If strsign = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"))
                strReturn(1) = strerrmsg
                StrarrAcct(0) = "0"
                Strresult = "0"
            End If
            ' FnChkCertRecords replaces the whole StrarrAcct array, so an earlier "0" in
            ' StrarrAcct(0) is overwritten here; earlier failures still survive in Strresult.
            If mode <> "N" Then
                StrarrAcct = objdal.FnChkCertRecords(struniqueid, StrBrid, strProduct, stracctid, strReceiptid)
                If StrarrAcct(0) = 0 Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strLang, "MSG"))
                    strReturn(1) = strerrmsg
                    StrarrAcct(0) = "0"
                End If
            End If

            'account status check -----5621
            If mode <> "N" And mode <> "V" Then
                ' The approval lookup runs only when the operation tag is neither "N" nor "V", and
                ' a first element of "1" adds message V194.
                StrarrRecode = objdal.FnChkCertApprove(struniqueid, StrBrid, strProduct, stracctid, strReceiptid)

                If StrarrRecode(0) = "1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V194", "VALIDATION", objttdev.FNReadResource("V194", strLang, "MSG"))
                    strReturn(1) = strerrmsg
                    StrarrAcct(0) = "0"
                End If
            End If
            'END 

            If StrarrAcct(0) = 0 Or Strresult = "0" Then
                strReturn(0) = "0"
            Else
                strReturn(0) = "-1"
            End If

            ' This replaces whatever message string earlier checks put in strReturn(1), so callers
            ' get the serialized XML carrying every appended message.
            strReturn(1) = objxml.FuncSetXMLString(colResult, dsXml, strerrmsg)

            Return strReturn

        Catch
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Record-level validation whose checks depend on the CertType field, followed by
    ''' receipt-number and approval checks that apply to most types; StrarrRes(0) is the overall
    ''' pass flag.
    ''' </summary>
    Public Function FnRecordValidation(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim colResult() As Collection
        Dim dsXml As New DataSet, myIntLcount As Integer, myStrSQL As String
        Dim StrBrid, strError, strdef As String
        Dim dtSetupLimit As New DataTable
        Dim strProduct, strReceiptid, strFunction As String
        Dim StrarrRes(2) As String
        Dim StrarrNoMoreRenewal(2) As String
        Dim StrarrReceiptcheck(2) As String
        Dim StrarrRecpt(2) As String
        Dim strReturn(2) As String
        Dim strOPRTN As String
        Dim strAcct As String
        Dim strRecode As String
        Dim Strresult As String
        Dim DSdata As New DataSet
        Dim StrGetorg(2) As String
        Dim DsOrgdate As New DataSet
        Dim dsRenewReceiptno As New DataSet
        Dim strchkreceipotstatus As String
        Dim StrChkorigincan As String
        Dim StrSelrecptonoRenewal(2) As String
        Dim Strgetrecptid As String

        Dim StrorginReceiptno As String
        Dim StrGetorgReceiptno(2) As String
        Dim DsGetReceiptno As New DataSet
        Dim strCanReceiptno As String
        Dim strDtAppend As String


        Dim Rpt As String
        ' FnRecordValidation - Function used for record level validation

        Try
            ' Strresult begins at "Y" and drops to "N" when the receipt lookup in the Dup, Renew
            ' or Can branch returns nothing, which skips that branch's second check.
            Strresult = "Y"
            objxml.FuncGetXMLString(strxml, colResult, dsXml, strerrmsg, _ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            StrarrRes(0) = "-1"
            StrBrid = dsXml.Tables(0).Rows(0).Item("BrID")

            strProduct = dsXml.Tables(0).Rows(0).Item("PrdID")
            strAcct = dsXml.Tables(0).Rows(0).Item("AcctID")
            strReceiptid = dsXml.Tables(0).Rows(0).Item("ReceiptID")
            strRecode = dsXml.Tables(0).Rows(0).Item("CertType")
            StrorginReceiptno = dsXml.Tables(0).Rows(0).Item("ReceiptNo")
            ' CertType picks one of four branches, and any other value goes straight to the
            ' receipt-number checks below.
            If strRecode = "origin" Then
                ' The origin receipt check is skipped for the "MC" operation tag.
                If strOPRTN <> "MC" Then
                    Rpt = objdal.FnChkRecptorigin(struniqueid, StrBrid, strProduct, strAcct)

                    If Rpt = "1" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V101", "VALIDATION", objttdev.FNReadResource("V101", strLang, "MSG"))
                        strReturn(1) = strerrmsg
                        StrarrRes(0) = "0"
                    End If
                End If

                ' The opening date is read only when the lookup returns "-1" in slot 0, in which
                ' case slot 1 holds XML that is turned into a dataset.
                StrGetorg = objdal.FnSelopeningdate(struniqueid, StrBrid, strProduct, strAcct)
                If StrGetorg(0) = "-1" Then
                    DsOrgdate = objttdev.FnXMLToDS(StrGetorg(1), "")
                    Strgetrecptid = DsOrgdate.Tables(0).Rows(0).Item("DepEffDt")
                End If
                GDate = Convert.ToDateTime(Strgetrecptid, Cinfo)
                GDDate = Convert.ToDateTime(dsXml.Tables("DEP_tDupCertDetl").Rows(0).Item("CertIssDt"), Cinfo)
                ' DateDiff returns days from the issue date to the opening date, so it is positive
                ' when the certificate was issued before the account opened; an issue date four
                ' days earlier gives 4 and raises V005.
                If DateDiff("d", GDDate, GDate) > 0 Then
                    StrtblNm = "DEP_tDupCertDetl"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "CertIssDt")
                    ' A second message parameter is added after a pipe separator, so both the
                    ' field caption and this text fill the message placeholders.
                    StrMsgParam &= "|Account opening on"
                    strDtAppend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V005", strLang, "MSG"))
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V005", "VALIDATION", strDtAppend)
                    StrarrRes(0) = "0"
                End If

            ElseIf strRecode = "Dup" Then

                ' For a duplicate, the receipt must pass the cancel lookup, and only then is the
                ' original certificate checked with FnChkOriginCancell.
                Rpt = objdal.FnChkRecptoriginCancel(struniqueid, StrBrid, strProduct, strAcct, strReceiptid)
                If Rpt = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"))
                    strReturn(1) = strerrmsg
                    StrarrRes(0) = "0"
                    Strresult = "N"
                End If
                If Strresult = "Y" Then
                    StrChkorigincan = objdal.FnChkOriginCancell(struniqueid, StrBrid, strProduct, strAcct)
                    If StrChkorigincan = "" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V192", "VALIDATION", objttdev.FNReadResource("V192", strLang, "MSG"))
                        strReturn(1) = strerrmsg
                        StrarrRes(0) = "0"
                    End If
                End If

            ElseIf strRecode = "Renew" Then


                Rpt = objdal.FnChkRecptoriginCancel(struniqueid, StrBrid, strProduct, strAcct, strReceiptid)
                If Rpt = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"))
                    strReturn(1) = strerrmsg
                    StrarrRes(0) = "0"
                    Strresult = "N"
                End If

                If Strresult = "Y" Then
                    ' For a renewal, the receipt number found by the renewal lookup must equal the
                    ' ReceiptNo submitted in the request, and a mismatch reuses message V102.
                    StrSelrecptonoRenewal = objdal.FnChkRecptnoRenewal(struniqueid, StrBrid, strProduct, strAcct)
                    If StrSelrecptonoRenewal(0) = "-1" Then
                        dsRenewReceiptno = objttdev.FnXMLToDS(StrSelrecptonoRenewal(1), "")
                        strchkreceipotstatus = dsRenewReceiptno.Tables(0).Rows(0).Item("Receiptno")
                    End If
                    If strchkreceipotstatus <> StrorginReceiptno Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"))
                        strReturn(1) = strerrmsg
                        StrarrRes(0) = "0"
                    End If
                End If

            ElseIf strRecode = "Can" Then


                Rpt = objdal.FnChkRecptoriginCancel(struniqueid, StrBrid, strProduct, strAcct, strReceiptid)
                If Rpt = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V102", "VALIDATION", objttdev.FNReadResource("V102", strLang, "MSG"))
                    strReturn(1) = strerrmsg
                    StrarrRes(0) = "0"
                    Strresult = "N"
                End If

                If Strresult = "Y" Then
                    ' For a cancellation, the original receipt number from the lookup must equal
                    ' the submitted ReceiptNo, otherwise message V193 is added.
                    StrGetorgReceiptno = objdal.FnGetOriginReceiptno(struniqueid, StrBrid, strProduct, strAcct)
                    If StrGetorgReceiptno(0) = "-1" Then
                        DsGetReceiptno = objttdev.FnXMLToDS(StrGetorgReceiptno(1), "")
                        strCanReceiptno = DsGetReceiptno.Tables(0).Rows(0).Item("Receiptno")
                    End If
                    If strCanReceiptno <> StrorginReceiptno Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V193", "VALIDATION", objttdev.FNReadResource("V193", strLang, "MSG"))
                        strReturn(1) = strerrmsg
                        StrarrRes(0) = "0"
                    End If
                End If

            End If

            'REceiptid check
            StrarrRecpt = objdal.FnChkRecptno(struniqueid, StrBrid, strProduct, StrorginReceiptno)
            ' The receipt-number lookup runs for every certificate type, and a first element equal
            ' to 0 adds V002 with the ReceiptNo caption.
            If StrarrRecpt(0) = 0 Then
                StrtblNm = "DEP_tDupCertDetl"
                StrFldNm = "ReceiptNo"
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                StrarrRes(1) = strerrmsg
                StrarrRes(0) = "0"
            End If
            If strRecode <> "Can" Then
                If strOPRTN <> "MC" Then
                    ' StrorginReceiptno is reused here to hold the duplicate-check result, so
                    ' after this line it no longer holds the receipt number; the check is skipped
                    ' for cancellations and for the "MC" tag.
                    StrorginReceiptno = objdal.FnChkRecptNoDup(struniqueid, StrBrid, strProduct, StrorginReceiptno)
                    If StrorginReceiptno = "1" Then
                        StrtblNm = "DEP_tDupCertDetl"
                        StrFldNm = "ReceiptNo"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                        strerrmsg1 = objttdev.FNReadResource("V023", strLang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                        StrarrRes(1) = strerrmsg
                        StrarrRes(0) = "0"
                    End If
                End If
            End If

            ' Only the "NC" and "GC" operation tags run the approval lookup, and a first element
            ' of 0 adds message V195.
            If strOPRTN = "NC" Or strOPRTN = "GC" Then
                StrarrNoMoreRenewal = objdal.FnRecordApproval(struniqueid, StrBrid, strProduct, strAcct)
                If StrarrNoMoreRenewal(0) = 0 Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V195", "VALIDATION", objttdev.FNReadResource("V195", strLang, "MSG"))
                    strReturn(1) = strerrmsg
                    StrarrRes(0) = "0"
                End If
            End If

            ' The flag stays "-1" only if no check above set it to "0".
            If StrarrRes(0) = "-1" Then
                strReturn(0) = "-1"
            Else
                strReturn(0) = "0"
            End If

            ' The final slot holds the request serialized again with all appended messages,
            ' replacing any message string stored there earlier.
            strReturn(1) = objxml.FuncSetXMLString(colResult, dsXml, strerrmsg)

            Return strReturn

        Catch
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Schema passed to the XML parser by both validation methods.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Schema used by FnReadCaption to find field captions for message parameters.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property

#End Region

End Class
