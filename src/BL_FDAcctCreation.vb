Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Exception
Imports System.DBNull
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW
Imports WELNONO.DEPOSITS_DAL
Imports WELNONO.WELNONOGEN
''' <summary>
''' Validates deposit account entry screens. Each public check takes the session id and the screen
''' XML and returns a two-element array. Element 0 is "-1" when every check passed and "0" when any
''' failed. Element 1 normally holds the screen XML rebuilt with all collected VALIDATION messages.
''' The parsed message, language and operation values are stored in fields shared by all methods, so
''' one instance should not run two validations at once.
''' </summary>
Public Class BL_FDAcctCreation
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO()
    ''' <summary>
    ''' Each validation method starts by parsing the screen XML through this object into colResult
    ''' and a DataSet, appends every failure to strerrmsg through FuncAppendMessage, and ends by
    ''' rebuilding the screen XML with FuncSetXMLString from the same colResult and DataSet.
    ''' </summary>
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Deposit lookups used by the checks. In most checks an empty string back means the entered
    ''' value was not found. The one exception is the "N" check in FnKeyvaldtn1, where a non-empty
    ''' FnChkAcctid answer is the failure.
    ''' </summary>
    Dim objdal As New WELNONO.DEPOSITS_DAL.DAL_DepAcctCreation
    ''' <summary>
    ''' Reads event values such as evOprtnTag and evUsrBrwLang out of colResult by key.
    ''' FnRecordValidation also uses it to write evTaskName back into colResult before the XML is
    ''' rebuilt.
    ''' </summary>
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Dates from the screen and the business date are parsed with this culture, so they are read
    ''' day-first (hi-IN). Passing month-first strings would misread or reject them.
    ''' </summary>
    Dim Cinfo As New CultureInfo("hi-IN", True)
    ''' <summary>
    ''' Supplies localized message text through FNReadResource(code, language, "MSG") and converts
    ''' between XML and DataSet for the grids and DAL answers.
    ''' </summary>
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader
    ''' <summary>
    ''' Used only by the two key validations, for the branch check against the operating branch.
    ''' </summary>
    Dim ObjDALComm As New DAL_SAMCommon
    Dim BlnResult As Boolean
    ''' <summary>
    ''' Filled by FuncGetXMLString at the start of each call and handed back to FuncSetXMLString at
    ''' the end. Any evTaskName change made in between therefore reaches the returned XML.
    ''' </summary>
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    ''' <summary>
    ''' Running message text. Each failed check replaces it with the value FuncAppendMessage
    ''' returns, and that value already carries the earlier messages. The final text is folded into
    ''' the rebuilt XML.
    ''' </summary>
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _XMLSchema As String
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
    ''' <summary>
    ''' Business date, set only by FnRecordValidation. It is the reference date for the nominee age
    ''' check and must parse under Cinfo.
    ''' </summary>
    Dim strBusnDt As String
    ''' <summary>
    ''' Operation tag from evOprtnTag. The methods compare it with "N", "M", "V" and "MC" to decide
    ''' which checks run. mode reads the same key but takes no part in any branch.
    ''' </summary>
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Operating branch taken from TBLCONTROL, used as the reference when FnIsValidBrId judges the
    ''' entered branch.
    ''' </summary>
    Dim stroprtnBr As String
    Dim StrMsg As String
    Dim StrMsgParam As String
    ''' <summary>
    ''' Table and field whose caption becomes the message parameter. FnRecordValidation reassigns
    ''' StrtblNm in some failure branches, so later uses see whichever table name was last assigned.
    ''' </summary>
    Dim Strappend, StrtblNm, StrFldNm As String
    ''' <summary>
    ''' Business date and nominee date of birth, both parsed with Cinfo inside the nominee loop of
    ''' FnRecordValidation.
    ''' </summary>
    Dim GDate, GDDate As DateTime
    '**********************

    Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Key-field check for the account screen. Branch and product are always checked. The
        ' account-level checks then depend on the operation tag, and each one runs only while
        ' every earlier check has passed.
        Try
            Dim ds As New DataSet
            ' VB array sizes are upper bounds, so each array has three slots. Only element 0 of
            ' okBranch and elements 0 and 1 of StrRet are ever assigned.
            Dim StrRet(2), okBranch(2) As String
            Dim RowsCount As Integer
            Dim strbrid, objstatusrtn, strprdid As String

            ' After parsing, the first table of ds must have a row with BrID, PrdID and, for tags
            ' other than "N", AcctID. A missing table or row throws and is rethrown to the caller.
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            ' TBLCONTROL must have a row with OprtnBranch, otherwise this throws. FnIsValidBrId
            ' uses it to validate the entered branch against the operating branch.
            stroprtnBr = ds.Tables("TBLCONTROL").Rows(0)("OprtnBranch")
            ' Pass flag: it starts as "-1" and any failure sets it to "0". The account-level
            ' checks below read it, so a failed branch or product check suppresses them.
            okBranch(0) = "-1"
            StrtblNm = "DEP_tDepAcctMst"
            StrFldNm = "BrID"
            ' The value is converted implicitly to String, so a DBNull BrID fails here with a cast
            ' exception rather than a validation message.
            strbrid = ds.Tables(0).Rows(0)("BrID")
            ' A False answer is reported as V002, with the BrID caption inserted into the message
            ' through FnAssgnMsgParam.
            BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, strbrid, stroprtnBr, strMnuID)
            If BlnResult = False Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")

                Strappend = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend)
                StrRet(1) = strerrmsg
                okBranch(0) = "0"
            End If
            ' The product is read and checked even when the branch check failed, so V002 and V009
            ' can both be reported in one call.
            strprdid = ds.Tables(0).Rows(0)("PrdID")

            ' An empty answer means the product was not found and yields V009.
            objstatusrtn = objdal.Fn_sSelPrID(struniqueid, strprdid)
            If objstatusrtn = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"))
                StrRet(1) = strerrmsg
                okBranch(0) = "0"
            End If
            ' A new account has no account id to look up yet, so every account-level check is
            ' skipped for "N".
            If strOPRTN <> "N" Then
                ' Here an empty result means the account does not exist, which is reported as
                ' V015.
                If Not (okBranch(0) = "0") And Not strOPRTN = "V" Then
                    ' This is reached only for tags other than "N" and "V", and only when branch
                    ' and product both passed. A "V" tag goes straight to FnChkRecords below.
                    stracctid = ds.Tables(0).Rows(0)("AcctID")
                    Dim StrValue As String = objdal.FnChkAcctid(struniqueid, strbrid, strprdid, stracctid)
                    If StrValue = "" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"))
                        StrRet(1) = strerrmsg
                        okBranch(0) = "0"
                    End If
                End If
                ' For "M" the freeze check follows the existence check. An empty answer gives
                ' V156.
                If strOPRTN = "M" Then
                    If Not okBranch(0) = "0" Then
                        stracctid = ds.Tables(0).Rows(0)("AcctID")
                        Dim StrValue As String = objdal.FnChkFreezeAcctid(struniqueid, strbrid, strprdid, stracctid)
                        If StrValue = "" Then
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V156", "VALIDATION", objttdev.FNReadResource("V156", strLang, "MSG"))
                            StrRet(1) = strerrmsg
                            okBranch(0) = "0"
                        End If
                    End If
                End If
                ' Because each step is gated on okBranch, at most one of V015, V156 and V017 can
                ' appear. For example, tag "M" with a valid branch and product and an existing
                ' account, but an empty FnChkFreezeAcctid answer, adds V156, skips FnChkRecords
                ' and returns "0".
                If strOPRTN = "V" Or strOPRTN = "M" Then
                    If Not okBranch(0) = "0" Then
                        ' The key fields are read again from ds. They hold the same row values as
                        ' strbrid and strprdid already do. The menu id is also passed so the
                        ' record check can depend on the menu.
                        strbrid = ds.Tables(0).Rows(0)("BrID")
                        strprdid = ds.Tables(0).Rows(0)("PrdID")
                        stracctid = ds.Tables(0).Rows(0)("AcctID")
                        strrec = objdal.FnChkRecords(struniqueid, strbrid, strprdid, stracctid, strMnuID)
                        If strrec = "" Then
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strLang, "MSG"))
                            StrRet(1) = strerrmsg
                            okBranch(0) = "0"
                        End If
                    End If
                End If
            End If
            ' Translates the flag into the return code: "0" for any failure, "-1" for a full pass.
            If okBranch(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' The final XML replaces any message string stored in element 1 earlier, so callers
            ' always receive XML.
            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return StrRet
        Catch
            ' Rethrows the original exception unchanged. No partial result is returned.
            Throw
        End Try
    End Function

    Function FnKeyvaldtn1(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Variant of the key check. For "N" the account id must not exist yet. For every other tag
        ' the freeze check runs. Neither account check is gated on earlier failures, so they can
        ' add messages alongside V002 and V009.
        Try
            Dim ds As New DataSet
            Dim StrRet(2), okBranch(2) As String
            Dim RowsCount As Integer
            Dim strbrid, objstatusrtn, strprdid As String

            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            ' The same TBLCONTROL requirement applies: a missing OprtnBranch row throws before any
            ' check runs.
            stroprtnBr = ds.Tables("TBLCONTROL").Rows(0)("OprtnBranch")
            okBranch(0) = "-1"
            StrtblNm = "DEP_tDepAcctMst"
            StrFldNm = "BrID"
            strbrid = ds.Tables(0).Rows(0)("BrID")
            BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, strbrid, stroprtnBr, strMnuID)
            If BlnResult = False Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")

                Strappend = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend)
                StrRet(1) = strerrmsg
                okBranch(0) = "0"
            End If
            strprdid = ds.Tables(0).Rows(0)("PrdID")

            objstatusrtn = objdal.Fn_sSelPrID(struniqueid, strprdid)
            If objstatusrtn = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"))
                StrRet(1) = strerrmsg
                okBranch(0) = "0"
            End If
            If strOPRTN = "N" Then
                ' A new account must still carry AcctID in the first table. A non-empty
                ' FnChkAcctid answer means the id is already taken and gives V023.
                stracctid = ds.Tables(0).Rows(0)("AcctID")
                Dim StrValue As String = objdal.FnChkAcctid(struniqueid, strbrid, strprdid, stracctid)
                If Not StrValue = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", objttdev.FNReadResource("V023", strLang, "MSG"))
                    StrRet(1) = strerrmsg
                    okBranch(0) = "0"
                End If
            End If
            ' This runs even when the branch or product check failed, so an invalid branch can
            ' appear together with V156 for the same account.
            If Not strOPRTN = "N" Then
                stracctid = ds.Tables(0).Rows(0)("AcctID")
                Dim StrValue As String = objdal.FnChkFreezeAcctid(struniqueid, strbrid, strprdid, stracctid)
                If StrValue = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V156", "VALIDATION", objttdev.FNReadResource("V156", strLang, "MSG"))
                    StrRet(1) = strerrmsg
                    okBranch(0) = "0"
                End If
            End If
            If okBranch(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' The rebuilt screen XML replaces any message text stored in element 1 above.
            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
    '*********************
    Function FnRecordValidation(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Whole-record check run after the key fields. In order, it covers the account branch, the
        ' customer, the guardian for minor accounts, the customer id, DDC rules by product group,
        ' the nominee grid and the interest deviation limits. Only the V150 customer failure stops
        ' early. Every other failure is collected and the checks continue.
        Try
            Dim ds As New DataSet()
            Dim dssn As New DataSet()
            Dim dssn1 As New DataSet()
            ' Despite the prefix these are Doubles. They are filled from MinIntSpread and
            ' MaxIntSpread by implicit conversion.
            Dim strMinIntDev, strMaxIntDev As Double
            Dim strIntDev As String
            Dim strIntDevPer As String, RowsCount, SnRowcnt, RowsCount1 As Integer
            Dim StrRet(2), okBranch(2), strOprtnTag, strBrid As String
            Dim strcusID, strAccTyp, strBrname, StrSnXml As String
            Dim strGuardID, strGDOB As String
            ' Gate flags that start as "Y". chkbox gates the nominee checks, strChk gates the
            ' customer lookups that need a valid account branch, and strChkGuard gates the
            ' guardian customer lookup.
            Dim chkbox As String = "Y"
            Dim dsXml As New DataSet
            Dim dsRs As New DataSet
            Dim strChk As String = "Y"
            Dim strChkGuard As String = "Y"
            Dim dsinputXml As New DataSet
            Dim strPrdId As String
            Dim strGpIDRes(2) As String
            Dim groupid As String
            Dim gstrAcctCtdCusID_Rs(2) As String
            Dim dsnom_add As New DataSet
            Dim strInputSpl As String
            Dim strReslReln(2), strIntDevRes(2) As String
            Dim structXMl As String
            Dim structXMlNomMin As String
            Dim strGetMsg As String
            Dim dsNomGrd As DataSet
            Dim strgrdXMl As String

            ' ds must contain DEP_tDepAcctMst and TBLCONTROL, each with at least one row. Every
            ' Rows(0) read below throws otherwise.
            objxml.FuncGetXMLString(strxml, colResult, ds, strerrmsg, _ScrXmlSchema)
            strOprtnTag = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            Dim strScrId As String = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(colResult, "evBusnsDt")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            StrtblNm = "DEP_tDepAcctMst"
            strPrdId = ds.Tables("DEP_tDepAcctMst").Rows(0)("prdID")
            strcusID = ds.Tables("DEP_tDepAcctMst").Rows(0)("CusID")
            Dim dsGpId As New DataSet
            ' groupid is set only when FnGetGroupID answers "-1". Otherwise it stays Nothing,
            ' which compares unequal to every group code below. That means the customer check runs
            ' and the DDC block is skipped.
            strGpIDRes = objdal.FnGetGroupID(struniqueid, strScrId)
            If (strGpIDRes(0) = "-1") Then
                dsGpId = objttdev.FnXMLToDS(strGpIDRes(1))
                ' Only the first row of the group answer is used.
                groupid = dsGpId.Tables(0).Rows(0)("GroupID")
            End If

            ' The account branch is judged by whether Fn_sSelBrName returns a name. An empty name
            ' is the failure.
            strBrid = ds.Tables("DEP_tDepAcctMst").Rows(0)("AcctBrID")
            strBrname = objdal.Fn_sSelBrName(struniqueid, strBrid)
            If strBrname = "" Then

                ' StrtblNm is still DEP_tDepAcctMst at this point, so the caption comes from the
                ' account table.
                StrFldNm = "AcctBrID"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                Strappend = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend)

                okBranch(0) = "0"
                ' strChk "N" marks the branch as invalid, so the customer lookups that depend on
                ' it are skipped rather than reported a second time.
                strChk = "N"
            End If


            ' The customer check is skipped for "MC" and for the SB and NOSB groups. A "-1" answer
            ' from FnchkCustomer ends validation here with V150.
            If strOPRTN <> "MC" Then
                If Not groupid = "SB" And Not groupid = "NOSB" Then
                    If strChk = "Y" Then
                        ' The early return below still includes any branch message collected
                        ' above, because strerrmsg already holds it. The guardian, DDC, nominee
                        ' and interest checks never run in that case.
                        gstrAcctCtdCusID_Rs = objdal.FnchkCustomer(struniqueid, strBrid, strPrdId, strcusID)
                        If gstrAcctCtdCusID_Rs(0) = "-1" Then
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V150", "VALIDATION", objttdev.FNReadResource("V150", strLang, "MSG"))
                            StrRet(0) = "0"
                            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
                            Return StrRet
                        End If
                    End If

                End If

            End If

            ' Minor accounts need a DEP_tAcctGuardLnk row, since Rows(0) throws without one. When
            ' the guardian branch is invalid, the guardian customer lookup is skipped. The
            ' guardian relation is still checked.
            If UCase(ds.Tables("DEP_tDepAcctMst").Rows(0)("AccType")) = "MINACCT" Then
                Dim strGuardBrID As String
                Dim strGuardnReln_resp As String
                strGuardBrID = ds.Tables("DEP_tAcctGuardLnk").Rows(0)("GuardBrID")
                strBrname = objdal.Fn_sSelBrName(struniqueid, strGuardBrID)
                If strBrname = "" Then
                    StrtblNm = "DEP_tAcctGuardLnk"
                    StrFldNm = "GuardBrID"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                    Strappend = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend)

                    okBranch(0) = "0"
                    strChkGuard = "N"
                End If
                ' The guardian id read here is replaced by the lookup result when the lookup runs,
                ' and an empty result gives V002 on the guardian id caption.
                strGuardID = ds.Tables("DEP_tAcctGuardLnk").Rows(0)("GuardID_DEP_tAcctGuardLnk")

                If strChkGuard <> "N" Then
                    strGuardID = objdal.FnChkGuardCusID(struniqueid, strGuardBrID, strGuardID)
                    If strGuardID = "" Then
                        StrtblNm = "DEP_tAcctGuardLnk"
                        StrFldNm = "GuardID_DEP_tAcctGuardLnk"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                        strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))

                        okBranch(0) = "0"

                    End If
                End If
                ' The relation code is checked by FnChkRelnID even when the guardian branch
                ' failed. An empty answer gives V002 on GuardnReln.
                strGuardnReln_resp = ds.Tables("DEP_tAcctGuardLnk").Rows(0)("GuardnReln")
                strGuardnReln_resp = objdal.FnChkRelnID(struniqueid, strGuardnReln_resp)
                If strGuardnReln_resp = "" Then
                    StrtblNm = "DEP_tAcctGuardLnk"
                    StrFldNm = "GuardnReln"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                    Strappend = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend)
                    okBranch(0) = "0"
                End If
            End If

            ' AccType, AcctBrID and CusID are read again because strcusID and strBrid may have
            ' been overwritten above. FnChkCusID also receives the account type.
            strAccTyp = ds.Tables("DEP_tDepAcctMst").Rows(0)("AccType")
            strBrid = ds.Tables("DEP_tDepAcctMst").Rows(0)("AcctBrID")
            strcusID = ds.Tables("DEP_tDepAcctMst").Rows(0)("CusID")
            If strChk = "Y" Then
                ' A blank customer id is not looked up here and adds no message. FnCusIDValdn, by
                ' contrast, looks it up regardless.
                If Not strcusID = "" Then
                    strcusID = objdal.FnChkCusID(struniqueid, strBrid, strcusID, strAccTyp)
                    If strcusID = "" Then
                        StrtblNm = "DEP_tDepAcctMst"
                        StrFldNm = "CusID"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                        strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                        okBranch(0) = "0"
                    End If

                End If
            End If
            ' DDC number rules for the RD, FD, SB and NOSB groups. If FnGetDDCNo answers "-1", a
            ' blank DDCNo is reported as required (V001). StrRet is replaced by that answer here,
            ' but element 0 is set again before the method returns.
            If groupid = "RD" Or groupid = "FD" Or groupid = "SB" Or groupid = "NOSB" Then
                Dim gstrDDCNo As String

                ' The DDCNo column must exist for these groups. Its raw value drives both the
                ' required check and the lookup below.
                gstrDDCNo = ds.Tables("DEP_tDepAcctMst").Rows(0)("DDCNo")
                StrRet = objdal.FnGetDDCNo(struniqueid, strPrdId)

                ' For example, a product for which FnGetDDCNo answers "-1", with DDCNo left blank,
                ' adds V001 on the DDCNo caption.
                If (StrRet(0) = "-1" And gstrDDCNo = "") Then
                    StrFldNm = "DDCNo"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tDepAcctMst", StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V001", strLang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                    okBranch(0) = "0"
                End If

                Dim gstrODAllowedXML(2) As String
                Dim gdsODAllowed As New DataSet
                Dim gstrODAllowed As String

                ' The overdraft flag comes from the first row of the Fn_sSelOdAllowed answer,
                ' converted to a DataSet.
                gstrODAllowedXML = objdal.Fn_sSelOdAllowed(struniqueid, strPrdId)
                ' Fn_sSelOdAllowed must return at least one row, otherwise reading IsODAllowed
                ' throws.
                gdsODAllowed = objttdev.FnXMLToDS(gstrODAllowedXML(1))
                gstrODAllowed = gdsODAllowed.Tables(0).Rows(0)("IsODAllowed")
                ' The DDC number is looked up only when it is non-blank, not "0", and the product
                ' does not allow overdraft. Any of those three conditions skips the lookup.
                If Not (Trim(gstrDDCNo) = "" Or gstrDDCNo = "0" Or gstrODAllowed = "Y") Then
                    ' A non-empty answer means the DDC number was found. Empty gives V002 on
                    ' DDCNo.
                    gstrDDCNo = objdal.FnChkDDCNo(struniqueid, gstrDDCNo)
                    If (gstrDDCNo = "") Then
                        StrFldNm = "DDCNo"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tDepAcctMst", StrFldNm)
                        strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                        okBranch(0) = "0"
                    End If
                End If
            End If

            ' A nominee grid with more than 100 rows is rejected with V152. chkbox "N" then skips
            ' the per-nominee relation and age checks below.
            If ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml") <> "" Then
                dsNomGrd = New DataSet
                ' The grid XML is parsed once to see whether it holds any table. A grid with no
                ' tables skips the count check entirely.
                dsNomGrd = objttdev.FnXMLToDS(ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml"))
                If dsNomGrd.Tables.Count > 0 Then
                    strgrdXMl = ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml")
                    dsnom_add = objttdev.FnXMLToDS(strgrdXMl)
                    RowsCount1 = dsnom_add.Tables(0).Rows.Count()
                    ' The limit is inclusive: exactly 100 rows pass and 101 rows fail.
                    If RowsCount1 > 100 Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V152", "VALIDATION", objttdev.FNReadResource("V152", strLang, "MSG"))
                        okBranch(0) = "0"
                        chkbox = "N"
                    End If
                End If
            End If
            ' The same grid XML is parsed again here, and the per-nominee checks run only when the
            ' grid passed the count check.
            If chkbox = "Y" Then
                If ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml") <> "" Then
                    dsNomGrd = New DataSet
                    dsNomGrd = objttdev.FnXMLToDS(ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml"))
                    If dsNomGrd.Tables.Count > 0 Then
                        StrSnXml = ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml")
                        structXMlNomMin = ds.Tables("TBLCONTROL").Rows(0)("NominDtls_GrdXml")
                        ' dssn is the nominee grid. Its first table feeds both the relation check
                        ' and the age loop.
                        dssn = objttdev.FnXMLToDS(structXMlNomMin)

                        ' The address column is left out of what is sent to FnChkReln. The other
                        ' nominee columns are still included.
                        If dssn.Tables(0).Columns.Contains("NomAddr") Then
                            dssn.Tables(0).Columns.Remove("NomAddr")
                        End If
                        ' The copy of ds is immediately replaced, so only the nominee grid,
                        ' without NomAddr, is serialized.
                        dsXml = ds.Copy
                        dsXml = dssn.Copy
                        ' The grid goes as FnDSToXML writes it, so text in a cell stays escaped
                        ' and is read back as text.
                        structXMl = objttdev.FnDSToXML(dsXml)

                        ' FnChkReln answers with a result code and an XML row set. Only "0" is
                        ' acted on here, and every other code adds nothing.
                        strReslReln = objdal.FnChkReln(struniqueid, structXMl)
                        ' An answer of "0" comes with one row per problem. Each row adds its
                        ' ERRORNO message followed by the offending VALUE, and sets evTaskName so
                        ' the screen shows the minor flag.
                        If strReslReln(0) = "0" Then
                            dsRs = objttdev.FnXMLToDS(strReslReln(1))

                            For intloop As Integer = 0 To dsRs.Tables(0).Rows.Count - 1
                                ' FnGetMsg is given the row's ERRORNO and CTRL together with
                                ' StrtblNm, which holds the table name last assigned above,
                                ' normally DEP_tDepAcctMst.
                                strGetMsg = objxml.FnGetMsg(dsRs.Tables(0).Rows(intloop)("ERRORNO"), strLang, dsRs.Tables(0).Rows(intloop)("CTRL"), StrtblNm, _XMLSchema)
                                strGetMsg = strGetMsg + " " + dsRs.Tables(0).Rows(intloop)("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsRs.Tables(0).Rows(intloop)("ERRORNO"), "VALIDATION", strGetMsg)
                                okBranch(0) = "0"
                                ' Setting evTaskName inside colResult is what carries the flag
                                ' into the XML rebuilt at the end. Repeating it for each row
                                ' leaves the same value.
                                objWELNONOGEN.FnChngEntColValues(colResult, "evTaskName", "Show IsMinor")
                            Next
                        End If
                        ' Nominees with a blank DOB are not age-checked.
                        For Snvar_resp As Integer = 0 To dssn.Tables(0).Rows.Count - 1
                            ' The business date is parsed with Cinfo on every pass. A value that
                            ' does not parse as a day-first date throws FormatException, which is
                            ' rethrown.
                            GDate = Convert.ToDateTime(strBusnDt, Cinfo)

                            ' Each grid row must have the DOB_DEP_tApplntNomneeDetl column.
                            ' Reading a row without it throws.
                            strGDOB = dssn.Tables(0).Rows(Snvar_resp)("DOB_DEP_tApplntNomneeDetl")

                            If Trim(strGDOB) <> "" Then
                                GDDate = Convert.ToDateTime(dssn.Tables(0).Rows(Snvar_resp)("DOB_DEP_tApplntNomneeDetl"), Cinfo)
                                ' DateDiff with "YYYY" counts calendar-year boundaries, not full
                                ' years of age. A DOB of 31-12-2005 against a business date of
                                ' 01-01-2025 gives 20 and is flagged. A DOB of 01-01-2007 against
                                ' the same date gives 18 and passes. A nominee is flagged only
                                ' when the difference exceeds 18.
                                If DateDiff("YYYY", GDDate, GDate) > 18 Then

                                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tApplntNomneeDetl", "DOB_DEP_tApplntNomneeDetl")
                                    strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                                    ' The message parameter is the DOB caption, and the text is
                                    ' the V002 message followed by ": " and the entered date.
                                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1 & " : " & strGDOB))
                                    objWELNONOGEN.FnChngEntColValues(colResult, "evTaskName", "Show IsMinor")
                                    okBranch(0) = "0"

                                End If
                            End If
                        Next
                    End If

                End If
            End If
            ' strIntDevPer holds IntDevPerc as entered, blank when there is no deviation. The
            ' comparisons below read the field again through CDbl, so fractions such as 1.5 count.
            strIntDev = ds.Tables("DEP_tDepAcctMst").Rows(0)("IntDev")
            strIntDevPer = ds.Tables("DEP_tDepAcctMst").Rows(0)("IntDevPerc")
            ' FnGetIntdev decides whether the product has interest deviation limits at all.
            strIntDevRes = objdal.FnGetIntdev(struniqueid, strPrdId)
            ' Interest deviation limits apply only when FnGetIntdev answers "-1" and FnIntDivVal
            ' also answers "-1".
            If strIntDevRes(0) = "-1" Then
                ' StrRet is replaced by the FnIntDivVal answer. Both elements are set again before
                ' the method returns.
                StrRet = objdal.FnIntDivVal(struniqueid, strPrdId)
                If StrRet(0) = "-1" Then
                    dsinputXml = objttdev.FnXMLToDS(StrRet(1))
                    ' The spreads are converted implicitly to Double, so a non-numeric or DBNull
                    ' value throws here.
                    strMinIntDev = dsinputXml.Tables(0).Rows(0)("MinIntSpread")
                    strMaxIntDev = dsinputXml.Tables(0).Rows(0)("MaxIntSpread")
                    ' "LT" is compared against MinIntSpread and "GT" against MaxIntSpread. For
                    ' example, GT with MaxIntSpread 2 and IntDevPerc 2.5 fails with V007, and the
                    ' message parameter is the caption plus "|2". Any other IntDev value is not
                    ' range-checked.
                    If ds.Tables("DEP_tDepAcctMst").Rows(0)("IntDev") = "LT" Then
                        ' For example, LT with MinIntSpread 1 and IntDevPerc 1.5 gives 1.5 > 1,
                        ' which fails with V007 and the parameter caption plus "|1". An IntDevPerc
                        ' of exactly 1 passes.
                        If CDbl(ds.Tables("DEP_tDepAcctMst").Rows(0)("IntDevPerc")) > strMinIntDev Then
                            okBranch(0) = "0"
                            StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tDepAcctMst", "IntDevPerc")
                            StrMsgParam = StrMsgParam + ("|" + dsinputXml.Tables(0).Rows(0)("MinIntSpread"))
                            strInputSpl = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", strInputSpl)

                        End If

                    Else
                        If ds.Tables("DEP_tDepAcctMst").Rows(0)("IntDev") = "GT" Then
                            If CDbl(ds.Tables("DEP_tDepAcctMst").Rows(0)("IntDevPerc")) > strMaxIntDev Then
                                okBranch(0) = "0"
                                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, "DEP_tDepAcctMst", "IntDevPerc")
                                StrMsgParam = StrMsgParam + ("|" + dsinputXml.Tables(0).Rows(0)("MaxIntSpread"))
                                strInputSpl = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", strInputSpl)
                            End If
                        End If
                    End If

                End If
            End If
            ' Any failure recorded above, including the interest checks, produces "0". Only a run
            ' with no failure returns "-1".
            If okBranch(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' The rebuilt XML carries every collected message and any evTaskName change made
            ' above.
            StrRet(1) = objxml.FuncSetXMLString(colResult, ds, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
    '******************
    Public Function FnNomineeIDValdn(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Single-field check of the nominee id. Only the language is read from colResult, so the
        ' other shared fields keep whatever an earlier call left in them.
        Try
            Dim dsXml As New DataSet
            Dim StrRet(2), okBranch(2) As String
            Dim RowsCount As Integer
            Dim nomineeid As String
            ' okBranch(0) starts as Nothing, so if no check fails, the result falls through to
            ' "-1", the pass value.
            objxml.FuncGetXMLString(strxml, colResult, dsXml, strerrmsg, _ScrXmlSchema)
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            ' The id is read from DEP_tApplntNomneeDetl, while the failure caption is read from
            ' DEP_tAcctNominLnk.NominID.
            nomineeid = dsXml.Tables("DEP_tApplntNomneeDetl").Rows(0)("NominID")
            ' An empty answer from FnChkNominID means the nominee id was not found.
            nomineeid = objdal.FnChkNominID(struniqueid, nomineeid)
            If nomineeid = "" Then
                StrtblNm = "DEP_tAcctNominLnk"
                StrFldNm = "NominID"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))

                okBranch(0) = "0"
            End If
            If okBranch(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' As in the other checks, the rebuilt XML is returned in element 1 with the V002
            ' message included when the id failed.
            StrRet(1) = objxml.FuncSetXMLString(colResult, dsXml, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function


    '****************
    Public Function FnCusIDValdn(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Single-field check of the customer id against the account branch and account type. It
        ' uses the same FnChkCusID lookup as FnRecordValidation, but without the blank-id skip.
        Try
            Dim dsXml As New DataSet
            Dim StrRet(2), okBranch(2) As String
            Dim RowsCount As Integer
            Dim cusid, branchid, acctcde As String

            objxml.FuncGetXMLString(strxml, colResult, dsXml, strerrmsg, _ScrXmlSchema)
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")

            ' All three values come from the first DEP_tDepAcctMst row. A missing table or row
            ' throws and is rethrown.
            acctcde = dsXml.Tables("DEP_tDepAcctMst").Rows(0)("AccType")
            branchid = dsXml.Tables("DEP_tDepAcctMst").Rows(0)("AcctBrID")
            cusid = dsXml.Tables("DEP_tDepAcctMst").Rows(0)("CusID")
            cusid = objdal.FnChkCusID(struniqueid, branchid, cusid, acctcde)
            If cusid = "" Then
                StrtblNm = "DEP_tDepAcctMst"
                StrFldNm = "CusID"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                okBranch(0) = "0"
            End If
            If okBranch(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            ' Element 1 ends up holding the rebuilt XML from the next line, not this message text.
            StrRet(1) = strerrmsg
            StrRet(1) = objxml.FuncSetXMLString(colResult, dsXml, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function


    '**********************
    Public Function FnGuardIDValdn(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Single-field check that the guardian customer id exists at the guardian branch. An empty
        ' FnChkGuardCusID answer is reported as V002 on the guardian id caption.
        Try
            Dim dsXml As New DataSet
            Dim StrRet(2), okBranch(2) As String
            Dim RowsCount As Integer
            Dim GuardBrID As String
            Dim GuardCustID As String

            objxml.FuncGetXMLString(strxml, colResult, dsXml, strerrmsg, _ScrXmlSchema)
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            ' Both values come from the first DEP_tAcctGuardLnk row, so the screen XML must
            ' include that table.
            GuardBrID = dsXml.Tables("DEP_tAcctGuardLnk").Rows(0)("GuardBrID")
            GuardCustID = dsXml.Tables("DEP_tAcctGuardLnk").Rows(0)("GuardID_DEP_tAcctGuardLnk")
            GuardCustID = objdal.FnChkGuardCusID(struniqueid, GuardBrID, GuardCustID)
            If GuardCustID = "" Then
                StrtblNm = "DEP_tAcctGuardLnk"
                StrFldNm = "GuardID_DEP_tAcctGuardLnk"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1))
                okBranch(0) = "0"
            End If

            If okBranch(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            ' Element 1 ends up holding the rebuilt XML from the next line, not this message text.
            StrRet(1) = strerrmsg
            StrRet(1) = objxml.FuncSetXMLString(colResult, dsXml, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function



#Region "Page Grid XML"
    ''' <summary>
    ''' Schema used to parse the incoming screen XML. Set it before calling any validation method.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Caption source used for message parameters. It backs _XMLSchema, which FnReadCaption reads,
    ''' so it must be set before any check that reports a field caption.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(Value As String)
            _XMLSchema = Value
        End Set
    End Property
#End Region
End Class
