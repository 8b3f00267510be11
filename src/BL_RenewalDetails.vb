' Validates the key fields of a deposit renewal screen. Each public function parses the incoming
' XML into a collection array and a DataSet, and reads header values such as user, menu, operation
' tag, language and business date. It then runs data-layer checks against the first row of the
' first table and the TBLCONTROL row. Every failed check appends a localized VALIDATION message.
' Each function returns a status ("0" on any failure, "-1" otherwise) and the rebuilt XML with
' those messages. The two properties supply the parsing schema and the caption source, so they are
' assigned before either function is called.
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.XMLHANDLING
Imports WELNONO.DEPOSITS_DAL

Public Class BL_RenewalDetails

    ''' <summary>
    ''' Instance-level state shared by both functions: the header values and strerrmsg are
    ''' overwritten on each call, and strerrmsg is handed to FuncGetXMLString before any message is
    ''' appended to it.
    ''' </summary>
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New clsXMLMessage
    Dim objdal As New DEPOSITS_DAL.DAL_RenewalDetails
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim Cinfo As CultureInfo = New CultureInfo("hi-IN", True)
    Dim objttdev As New StrManip
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDbDataReader
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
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
    Private ObjDALComm As New DAL_SAMCommon
    Dim BlnResult As Boolean
    Dim GDate As Date
    Dim GDDate As Date

    ''' <summary>
    ''' Runs up to five checks in a fixed order: branch and product checks always run, then the
    ''' checks for the operation tag. M adds an approval check. N adds a renewal check and a
    ''' maturity check. V and M add a record-existence check. The later checks run only while no
    ''' earlier one has failed.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            ' This local colResult shadows the field of the same name, so the parsed collections
            ' stay private to this call.
            Dim colResult() As Collection
            Dim arrXML() As String
            Dim arrErr() As String
            Dim ds As New DataSet
            Dim strbrid As String
            ' ReDim with upper bound 2 gives three slots. Only 0 (status) and 1 (XML) are filled.
            ReDim arrErr(2)
            ReDim arrXML(2)

            ' Fills colResult with the header entries and ds with the screen tables. Parse
            ' messages land in strerrmsg.
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, _ScrXmlSchema)

            'operation type,screen name,login name,date and time
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strbrid = objWELNONOGEN.FnRtnEntColValue(colResult, "evBrId")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(colResult, "evBusnsDt")

            ' "-1" means no check has failed yet. Any failure sets "0", and the gated checks below
            ' test this with CDbl.
            arrXML(0) = "-1" 'Rows is selected or not
            StrtblNm = "DEP_tDepAcctMst"
            StrFldNm = "BrID"
            ' Reading row 0 of table 0 throws if the DataSet has no table or row. The Catch below
            ' rethrows that exception unchanged.
            Dim stroldbrid As String = CType(ds.Tables(0).Rows(0)("BrID"), String)
            ' Passes both the stored branch from the screen data and the header branch (evBrId)
            ' for the current menu.
            BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, stroldbrid, strbrid, strMnuID)
            If Not BlnResult Then
                ' The V002 text gets the caption of the BrID field of DEP_tDepAcctMst inserted as
                ' its parameter.
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                Strappend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend, "")
                arrErr(1) = strerrmsg
                arrXML(0) = "0"
            End If

            Dim strprdid As String
            Dim strRResult As String
            Dim strAccountID As String
            strprdid = CType(ds.Tables(0).Rows(0)("PrdID"), String)
            ' An empty return from the product lookup raises V009. This check runs even if the
            ' branch check failed, so both messages can appear.
            strRResult = objdal.Fn_sSelPrID(struniqueid, strprdid)
            If strRResult = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                arrErr(1) = strerrmsg
                arrXML(0) = "0"
            End If
            If strOPRTN = "M" Then
                stracctid = CType(ds.Tables("TBLCONTROL").Rows(0)("OldAcctID"), String)
                strRResult = objdal.FnsModifyApproveChk(struniqueid, stroldbrid, strprdid, stracctid)
                ' A returned value of 1 raises V194 for the modify operation.
                If strRResult = 1 Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V194", "VALIDATION", objttdev.FNReadResource("V194", strLang, "MSG"), "")
                    arrErr(1) = strerrmsg
                    arrXML(0) = "0"
                End If
            End If
            If strOPRTN = "N" Then

                ' If the branch or product check already failed, both new-entry checks are
                ' skipped. For example, a bad product gives status "0" with only V009 (and maybe
                ' V002) reported.
                If Not CDbl(arrXML(0)) = 0 Then
                    stracctid = CType(ds.Tables("TBLCONTROL").Rows(0)("OldAcctID"), String)

                    strAccountID = objdal.FnChkAcctidRenewed(struniqueid, stroldbrid, strprdid, stracctid)
                    If strAccountID = "" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V249", "VALIDATION", objttdev.FNReadResource("V249", strLang, "MSG"), "")
                        arrErr(1) = strerrmsg
                        arrXML(0) = "0"
                    End If
                End If

                ' Runs only if the renewal check above succeeded. An empty result from the
                ' maturity lookup against the business date raises V260.
                If Not CDbl(arrXML(0)) = 0 Then
                    stracctid = CType(ds.Tables("TBLCONTROL").Rows(0)("OldAcctID"), String)
                    strAccountID = objdal.Fn_AcctNotMatured(struniqueid, stroldbrid, strprdid, stracctid, strBusnDt)
                    If strAccountID = "" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V260", "VALIDATION", objttdev.FNReadResource("V260", strLang, "MSG"), "")
                        arrErr(1) = strerrmsg
                        arrXML(0) = "0"
                    End If
                End If
            End If

            If strOPRTN = "V" Or strOPRTN = "M" Then
                If Not CDbl(arrXML(0)) = 0 Then
                    ' These lines re-read the same branch, product and account values from the
                    ' DataSet before the record lookup for V or M.
                    stroldbrid = CType(ds.Tables(0).Rows(0)("BrID"), String)
                    strprdid = CType(ds.Tables(0).Rows(0)("PrdID"), String)
                    stracctid = CType(ds.Tables("TBLCONTROL").Rows(0)("OldAcctID"), String)
                    strrec = objdal.FnChkRecords(struniqueid, stroldbrid, strprdid, stracctid, strMnuID)
                    If strrec = "" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strLang, "MSG"), "")
                        arrErr(1) = strerrmsg
                        arrXML(0) = "0"
                    End If
                End If
            End If


            ' The status is taken from the arrXML flag, not from whether strerrmsg has any
            ' content.
            If arrXML(0) = "0" Then
                arrErr(0) = "0"
            Else
                arrErr(0) = "-1"
            End If
            ' This line replaces the earlier arrErr(1) assignments with the rebuilt XML, which
            ' carries all appended messages.
            arrErr(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return arrErr
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Performs a single check: it looks up the old account for renewal using the branch, product
    ''' and business date. An empty result raises V002, with the caption of TBLCONTROL.OldAcctID
    ''' inserted as its parameter. It returns the same status and XML pair as FnKeyvaldtn.
    ''' </summary>
    Public Function FnKeyRenewalnovaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim colResult() As Collection
            Dim arrXML() As String
            Dim arrErr() As String
            Dim ds As New DataSet
            Dim stroldbrid As String
            Dim strpid As String
            Dim strResult As String
            ' This local strBusnDt shadows the field, so this function leaves the instance
            ' business date untouched.
            Dim strBusnDt As String
            ReDim arrErr(2)
            ReDim arrXML(2)
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, _ScrXmlSchema)

            'operation type,screen name,login name,date and time
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(colResult, "evBusnsDt")
            ' Reading row 0 of table 0 throws if the parsed DataSet is empty, as in FnKeyvaldtn.
            stroldbrid = CType(ds.Tables(0).Rows(0)("BrID"), String)


            arrXML(0) = "-1" 'Rows is selected or not

            StrtblNm = "TBLCONTROL"
            StrFldNm = "OldAcctID"
            strpid = CType(ds.Tables(0).Rows(0)("PrdID"), String)
            stracctid = CType(ds.Tables("TBLCONTROL").Rows(0)("OldAcctID"), String)
            strResult = objdal.FnChkRenewAcctid(struniqueid, stroldbrid, strpid, stracctid, strBusnDt)


            If strResult = "" Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                Strappend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend, "")
                arrErr(1) = strerrmsg
                arrXML(0) = "0"
            End If

            ' If the renewal lookup returned empty, the status is "0". Otherwise it is "-1".
            If CDbl(arrXML(0)) = 0 Then
                arrErr(0) = CType(0, String)
            Else
                arrErr(0) = "-1"
            End If
            arrErr(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return arrErr
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Schema passed to FuncGetXMLString when parsing the incoming XML in both functions.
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
    ''' Backs _XMLSchema, the caption source that FnReadCaption uses to name the field inside V002
    ''' messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property

End Class
