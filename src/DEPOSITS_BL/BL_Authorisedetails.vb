' Validates requests from one screen through four entry points. Each takes a unique id and a
' request XML and returns a status with reply XML. Each parses the request with the screen schema
' into an envelope collection and a DataSet, runs data-layer checks, and appends a localised
' message to a shared error string for every failure. Key and record validation combine the
' strretval failure flag with a record-existence check to give "-1", "1" or "0". The other two
' give "0" on failure and "-1" otherwise. ScrXmlSchema and ScrXmlCaption must be set before any
' call.
Imports WELNONO.DEPOSITS_DAL
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Data
Imports System.Data.SqlTypes
Imports for_report = WELNONO.DEPOSITS_DAL.DAL_AuthoriseDetails


Namespace DEPOSITS_BL
Public Class BL_Authorisedetails

    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO

    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage

    Dim objdal As New DAL_AuthoriseDetails
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objttdev As New FRW.TTDeveloper.StrManip

    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader
    Dim ObjDALComm As New DAL_SAMCommon

    Dim BlnResult As Boolean

    Dim colResult() As Collection
    Dim colParam As Collection

    Dim lngRows, lngCols, lngloop As Long
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim stracctid As String
    Dim strMenuID As String
    Dim strDatetime As String
    Dim strbrid As String
    Dim strprid As String
    Dim strlang As String
    Dim strMnuID As String
    Dim mode As String
    Dim StrtblNm As String
    Dim StrFldNm As String
    Private _ScrXmlCaption As String
    Dim strerrmsg1 As String
    Dim StrMsg As String
    Dim StrMsgParam As String
    Dim Strappend As String
    Dim intretval As Integer
    ''' <summary>
    ''' Failure flag shared across calls: "-1" while no check has failed, "0" after any failure.
    ''' FnKeyvaldtn and FnRecordValidation reset it on entry. FnViewvaldtn sets it but takes its
    ''' status from BrResult.
    ''' </summary>
    Dim strretval As String = "-1"
#Region " Function for ValidateKey"

    ''' <summary>
    ''' Runs the branch, product, account and FuncSelNoofAuthperson checks with no early exit, so
    ''' every failure message is collected. BrResult, AcctResult and NoofAcctResult only hold
    ''' intermediate arrays. The returned status comes from strretval and the record check.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            Dim objds As New DataSet
            Dim strvalresult() As String = New String(2) {}
            Dim BrResult() As String = New String(2) {}
            Dim AcctResult() As String = New String(2) {}

            objxml.FuncGetXMLString(strxml, colResult, objds, strerrmsg, _ScrXmlSchema)
            strretval = "-1"

            strMenuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            Dim strprdid As String
            Dim strbrids As String
            strbrids = objWELNONOGEN.FnRtnEntColValue(colResult, "evBrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strbrid = CStr(objds.Tables(0).Rows(0).Item("BrID"))
            ' Passes the request's BrID, the envelope's evBrId and the menu id to the common data
            ' layer. A False answer appends V012.
            BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, strbrid, strbrids, strMenuID)
            If BlnResult = False Then

                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"), "")
                BrResult(1) = strerrmsg
                BrResult(0) = "0"
                strretval = CStr(0)

            End If
            strprid = CStr(objds.Tables(0).Rows(0).Item("PrdID"))
            ' The product lookup's array replaces BrResult, so messages carry on only through
            ' strerrmsg.
            BrResult = objdal.Fn_sSelPrID(struniqueid, strprid)
            If BrResult(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strlang, "MSG"), "")
                BrResult(1) = strerrmsg
                BrResult(0) = "0"
                strretval = CStr(0)
            End If
            stracctid = CStr(objds.Tables(0).Rows(0).Item("AcctID"))
            AcctResult = objdal.FnChkAcctid(struniqueid, strbrid, strprid, stracctid)
            If AcctResult(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strlang, "MSG"), "")
                AcctResult(1) = strerrmsg
                AcctResult(0) = "0"
                strretval = CStr(0)

            End If

            Dim NoofAcctResult() As String = objdal.FuncSelNoofAuthperson(struniqueid, strbrid, strprid, stracctid)
            ' Element 0 is compared numerically with 0. "0" appends V085, and a non-numeric value
            ' throws on conversion.
            If NoofAcctResult(0) = 0 Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V085", "VALIDATION", objttdev.FNReadResource("V085", strlang, "MSG"), "")
                NoofAcctResult(1) = strerrmsg
                NoofAcctResult(0) = CStr(0)
                strretval = CStr(0)

            End If
            strbrid = CStr(objds.Tables(0).Rows(0).Item("BrID"))
            strprid = CStr(objds.Tables(0).Rows(0).Item("PrdID"))
            stracctid = CStr(objds.Tables(0).Rows(0).Item("AcctID"))
            ' Re-reads the same three key values. The record check only sets intretval and adds no
            ' message.
            strvalresult = objdal.FnChkRecords(struniqueid, strbrid, strprid, stracctid)
            If CDbl(strvalresult(0)) = 1 Then
                intretval = 1
            Else
                intretval = -1

            End If


            ' Example: all checks pass and FnChkRecords returns "1", so the status is "1". If it
            ' returns "0", the status is "-1". If the product check failed, strretval is "0" and
            ' the status is "0" whatever the record check said.
            If intretval = -1 And strretval = "-1" Then
                strvalresult(0) = "-1"
            ElseIf intretval = 1 And strretval = "-1" Then
                strvalresult(0) = "1"
            Else
                strvalresult(0) = "0"
            End If



            strvalresult(1) = objxml.FuncSetXMLString(colResult, objds, strerrmsg)

            Return strvalresult
        Catch
            Throw
        End Try


    End Function
#End Region
#Region "Function for Authorise ID validations"
    ''' <summary>
    ''' Looks up the AuthID in the first row of DEP_tAuthoriseDetl. An empty lookup result appends
    ''' V002, filled with the AuthID caption, and gives status "0"; otherwise the status is "-1".
    ''' Element 1 is always the reply XML.
    ''' </summary>
    Public Function FnAuthIDValdn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objds As New DataSet()
            Dim stroprtn As String
            Dim result() As String = New String(2) {}
            Dim strArrValues() As String, AuthID As String

            objxml.FuncGetXMLString(strxml, colResult, objds, strerrmsg, _ScrXmlSchema)
            ReDim strArrValues(2)

            stroprtn = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            StrtblNm = "DEP_tAuthoriseDetl"
            StrFldNm = "AuthID"
            Dim StrResult As String
            AuthID = CStr(objds.Tables("DEP_tAuthoriseDetl").Rows(0).Item("AuthID"))
            StrResult = objdal.FnChkAuthID(struniqueid, AuthID)
            If StrResult = "" Then

                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = (objttdev.FNReadResource("V002", strlang, "MSG"))
                Strappend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend, "")
                result(0) = "0"

            End If
            If result(0) = "0" Then
                strArrValues(0) = "0"
            Else
                strArrValues(0) = "-1"
            End If
            strArrValues(1) = objxml.FuncSetXMLString(colResult, objds, strerrmsg)

            Return strArrValues

        Catch
            Throw
        End Try

    End Function
#End Region
#Region "Function for RecordValidation"
    ''' <summary>
    ''' Checks the grid sent in TBLCONTROL's GrdAuthDet_GrdXml. Its row count must equal the allowed
    ''' count, every row must pass FnChkCusID, and the record check chooses between "1" and "-1"
    ''' when nothing failed.
    ''' </summary>
    Public Function FnRecordValidation(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objds As New DataSet()
            Dim stroprtn As String
            Dim result() As String = New String(2) {}
            Dim strArrValues() As String = New String(2) {}
            Dim NOofAuthperson As String
            Dim strsegvalue As String
            Dim dsValValue As New DataSet
            Dim xmlstr As String
            Dim AuthRes() As String = New String(2) {}
            Dim noofauth As Integer
            Dim dtdet As DataSet
            Dim strDSValues As String
            Dim arrStr() As String
            Dim dsinval As New DataSet
            Dim intRowCnt, intRowCount As Integer

            objxml.FuncGetXMLString(strxml, colResult, objds, strerrmsg, _ScrXmlSchema)
            strretval = "-1"

            stroprtn = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            StrtblNm = "DEP_tAuthoriseDetl"

            strbrid = CStr(objds.Tables(0).Rows(0).Item("BrID"))
            strprid = CStr(objds.Tables(0).Rows(0).Item("PrdID"))
            stracctid = CStr(objds.Tables(0).Rows(0).Item("AcctID"))

            NOofAuthperson = CStr(objds.Tables("TBLCONTROL").Rows(0)("GrdAuthDet_GrdXml"))

            strsegvalue = CStr(objds.Tables("TBLCONTROL").Rows(0)("GrdAuthDet_GrdXml"))
            ' The cell holds its own XML document, which becomes a separate DataSet whose first
            ' table is the grid.
            dsValValue = objttdev.FnXMLToDS(strsegvalue, "")

            ' Remove throws if the grid has no AuthAddress column. The trimmed copy replaces
            ' objds, so the FnChkCusID XML and the final reply both leave that column out.
            dsValValue.Tables(0).Columns.Remove("AuthAddress")
            objds = dsValValue.Copy()
            xmlstr = CStr(dsValValue.Tables(0).Rows.Count)
            AuthRes = objdal.FuncSelNoofAuthperson(struniqueid, strbrid, strprid, stracctid)
            ' Only a "-1" answer carries the allowed count, as XML in element 1, read from
            ' NoofAllowpersn in its first row. Otherwise noofauth stays 0.
            If AuthRes(0) = "-1" Then
                dtdet = objttdev.FnXMLToDS(CStr(AuthRes(1)), "")
                noofauth = dtdet.Tables(0).Rows(0).Item("NoofAllowpersn")
            End If
            ' The string row count is converted and compared with the integer. Example: 3 grid
            ' rows against NoofAllowpersn 2 appends V094. With noofauth left at 0, any non-empty
            ' grid fails here.
            If xmlstr <> noofauth Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V094", "VALIDATION", objttdev.FNReadResource("V094", strlang, "MSG"), "")
                AuthRes(0) = "0"
                AuthRes(1) = strerrmsg
                strretval = CStr(0)

            End If

            ' The grid goes to the data layer as FnDSToXML writes it, so text in a cell stays
            ' escaped and is read back as text.
            strDSValues = objttdev.FnDSToXML(objds)

            strArrValues = objdal.FnChkCusID(struniqueid, strDSValues)
            ' A "0" status means element 1 holds XML listing failing cells, one row each with
            ' CTRL, ERRORNO and VALUE columns.
            If strArrValues(0) = "0" Then

                dsinval = objttdev.FnXMLToDS(strArrValues(1), "")

                ' Each failing row gives one message. The caption of the column named in CTRL is
                ' filled into the resource text for ERRORNO, and VALUE is appended after a space.
                ' Example: CTRL AuthID with ERRORNO V002 yields the V002 text with the AuthID
                ' caption, followed by the value.
                For intRowCnt = 0 To dsinval.Tables(0).Rows.Count - 1

                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, CStr(dsinval.Tables(0).Rows(intRowCnt).Item("CTRL")))
                    strerrmsg1 = objttdev.FNReadResource(CStr(dsinval.Tables(0).Rows(intRowCnt).Item("ERRORNO")), strlang, "MSG")
                    StrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    StrMsg = StrMsg & " " & dsinval.Tables(0).Rows(intRowCnt).Item("VALUE")

                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsinval.Tables(0).Rows(intRowCnt).Item("ERRORNO"), "VALIDATION", StrMsg, "")

                Next
                AuthRes(0) = "0"
                AuthRes(1) = strerrmsg
                strretval = CStr(0)

            End If

            ' A "1" answer means the record exists. Element 1 copied here is replaced by the reply
            ' XML at the end.
            arrStr = objdal.FnChkRecords(struniqueid, strbrid, strprid, stracctid)
            If CDbl(arrStr(0)) = 1 Then
                AuthRes(1) = arrStr(1)
                intretval = 1
            Else
                intretval = -1
            End If

            If intretval = -1 And strretval = "-1" Then
                AuthRes(0) = "-1"
            ElseIf intretval = 1 And strretval = "-1" Then
                AuthRes(0) = "1"
            Else
                AuthRes(0) = "0"
            End If
            ' Status follows the same three-way rule as FnKeyvaldtn. The reply is built from the
            ' grid copy plus every appended message.
            AuthRes(1) = objxml.FuncSetXMLString(colResult, objds, strerrmsg)

            Return AuthRes

        Catch
            Throw
        End Try

    End Function
#End Region
#Region "Function for Validating Authorise details views "
    ''' <summary>
    ''' Runs branch (V012), product (V009) and account (V015) checks, then requires that the record
    ''' already exists; a missing record appends V017. Status is "0" if any check failed, else "-1".
    ''' </summary>
    Public Function FnViewvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim Objds As New DataSet
            Dim strvalresult() As String = New String(2) {}
            Dim BrResult() As String = New String(2) {}

            objxml.FuncGetXMLString(strxml, colResult, Objds, strerrmsg, _ScrXmlSchema)
            strMenuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strbrid = CStr(Objds.Tables(0).Rows(0).Item("BrID"))
            ' Here Fn_sSelBrName returns an array, and "0" means an unknown branch.
            strvalresult = objdal.Fn_sSelBrName(struniqueid, strbrid)
            If strvalresult(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strlang, "MSG"), "")
                BrResult(1) = strerrmsg
                BrResult(0) = "0"
                strretval = CStr(0)
            End If
            strprid = CStr(Objds.Tables(0).Rows(0).Item("PrdID"))
            strvalresult = objdal.Fn_sSelPrID(struniqueid, strprid)
            If strvalresult(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strlang, "MSG"), "")
                BrResult(1) = strerrmsg
                BrResult(0) = "0"
                strretval = CStr(0)
            End If

            stracctid = CStr(Objds.Tables(0).Rows(0).Item("AcctID"))
            strvalresult = objdal.FnChkAcctid(struniqueid, strbrid, strprid, stracctid)
            If strvalresult(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strlang, "MSG"), "")
                BrResult(1) = strerrmsg
                BrResult(0) = "0"
                strretval = CStr(0)
            End If

            strbrid = CStr(Objds.Tables(0).Rows(0).Item("BrID"))
            strprid = CStr(Objds.Tables(0).Rows(0).Item("PrdID"))
            stracctid = CStr(Objds.Tables(0).Rows(0).Item("AcctID"))
            strvalresult = objdal.FnChkRecords(struniqueid, strbrid, strprid, stracctid)
            ' Opposite sense to FnKeyvaldtn: a "0" record check is a failure. It marks BrResult
            ' but leaves strretval alone.
            If CDbl(strvalresult(0)) = 0 Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
                BrResult(1) = strerrmsg
                BrResult(0) = "0"
            End If

            ' BrResult(0) is "0" only if some check set it; otherwise it is still Nothing and
            ' becomes "-1".
            If BrResult(0) = "0" Then
                BrResult(0) = "0"
            Else
                BrResult(0) = "-1"
            End If
            BrResult(1) = objxml.FuncSetXMLString(colResult, Objds, strerrmsg)
            Return BrResult

        Catch
            Throw
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Schema that FuncGetXMLString uses to parse every request.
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
    ''' Source of the captions FnReadCaption fills into the V002 and FnChkCusID messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
