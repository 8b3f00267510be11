' Validates a request that changes a DDCID value on a DEP_tInstLdgrHdr record. FnKeyFiledValdtion
' checks branch access and, in modes "V" and "M", that the record exists. FnRecordValdtion runs a
' DDCID check keyed by the header's branch, product, account and InsGrpID. Both methods share the
' status field StrLclRet, the message field StrErrMsg and the result array StrRet, returning
' status in element 0 ("-1" pass, "0" fail) and the rebuilt XML with messages in element 1.
Imports WELNONO.WELNONOGEN
Imports WELNONO.DEPOSITS_BL
Imports WELNONO.DEPOSITS_DAL
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Globalization
Imports System.Data
Imports System

Namespace DEPOSITS_BL
Public Class BL_ChangeDDCID
    Private dsObj As DataSet
    Private DsRes As DataSet
    Private ColnEntVar() As Collection
    Private strLang As String
    Private XMLSchema As String
    Private ScrCaptnSchema As String
    Private StrErrMsg As String
    Private strBusnDt As String
    ''' <summary>
    ''' Both methods return this field directly, so every call hands back the same array instance
    ''' and overwrites what an earlier caller received.
    ''' </summary>
    Private StrRet(2) As String
    ''' <summary>
    ''' Pass flag, reset to "-1" at the start of each method and set to "0" by any failed check.
    ''' </summary>
    Private StrLclRet(2) As String
    Private StrMsgParam As String
    Private StrFldNm As String
    Private StrtblNm As String
    Private strDDCID As String
    Private strmode As String
    Private strerrmsg1 As String
    Private strrec As String


    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objBConfg As New CBS_Config
    Private objDAL As New DAL_ChangeDDCID
    Private objBSyGen As New clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTTDepr As New StrManip
    Private objXMLMsg As New clsXMLMessage
    Private Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Private ObjDALComm As New DAL_SAMCommon
    Dim BlnResult As Boolean
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Reads only the first row of DEP_tInstLdgrHdr, and parses the XML with an empty schema
    ''' string, unlike FnRecordValdtion.
    ''' </summary>
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Dim strErrText As String
        Dim stroBrId As String
        Dim stracctid As String
        Dim StrBrId As String
        Dim strProdcode As String
        Dim strInsgrpID As String
        Dim strMENU As String
        Dim strRecordPresent As String
        Dim strDDCID As String
        Dim StrLngle As String
        Try
            StrLclRet(0) = "-1"
            dsObj = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsObj, StrErrMsg, "")
            strMENU = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            StrBrId = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("BrID")
            strProdcode = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("PrdID")
            stracctid = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("AcctID")
            strBusnDt = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("BusnDt")
            strInsgrpID = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("InsGrpId")
            strmode = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            stroBrId = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strDDCID = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("DDCID")
            ' A branch that the operator may not use from evBrId for this menu adds V012 and marks
            ' the request as failed.
            BlnResult = ObjDALComm.FnIsValidBrId(strUnqID, StrBrId, stroBrId, strMENU)
            If BlnResult = False Then
                StrLclRet(0) = "0"
                StrMsgParam = objTTDepr.FNReadResource("V012", strLang, "MSG")
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "VALIDATION", StrMsgParam, "")
            End If
            ' Modes "V" and "M" also need the record to exist, but this lookup is skipped once the
            ' branch check has failed; an empty result from FnChkRecords adds V017.
            If strmode = "V" Or strmode = "M" Then
                If StrLclRet(0) <> "0" Then
                    strrec = objDAL.FnChkRecords(strUnqID, StrBrId, strDDCID)
                    If strrec = "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V017", "VALIDATION", objTTDepr.FNReadResource("V017", strLang, "MSG"), "")
                        StrLclRet(0) = "0"

                    End If
                End If
            End If

            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' Serializes colResult, the parsed DataSet and the accumulated messages into element
            ' 1.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsObj, StrErrMsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses with the schema from ScrXmlSchema and runs FnChkDDCID on the first header row; a
    ''' result of "0" adds V002. This method does not set strLang or StrMsgParam, so the message
    ''' language and parameter come from what this instance last stored, such as an earlier
    ''' FnKeyFiledValdtion call.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Dim StrCOABalDt As String
        Dim strBrCode As String
        Dim strAcctid As String
        Dim tblChangeddcid As DataTable
        Dim Strsql As String
        Dim OlDbDRChangeddcid As OleDb.OleDbDataReader
        Dim strprod As String
        Try
            Dim DErr(0) As String
            Dim strChkDdcid As String
            Dim strInsgrpID As String
            StrLclRet(0) = "-1"
            dsObj = New DataSet
            tblChangeddcid = New DataTable("DEP_tInstLdgrHdr")
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsObj, StrErrMsg, XMLSchema)
            tblChangeddcid = dsObj.Tables("DEP_tInstLdgrHdr").Copy
            strBrCode = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("BrID")
            strprod = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("PrdID")
            strAcctid = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("AcctID")
            strInsgrpID = dsObj.Tables("DEP_tInstLdgrHdr").Rows(0)("InsGrpID")
            strChkDdcid = objDAL.FnChkDDCID(strUnqID, strBrCode, strprod, strAcctid, strInsgrpID)
            If strChkDdcid = "0" Then
                StrLclRet(0) = "0"
                StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V002", strLang, "MSG"))
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", StrMsgParam, "")
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' Status and rebuilt XML go into the shared StrRet array, which is returned as is.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsObj, StrErrMsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
End Class
End Namespace
