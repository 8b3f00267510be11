Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports WELNONO.DEPOSITS_DAL
Imports TTDataAccess.FRW.TTDataAccess
Imports System.String
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONO.clsBLBusnValidation
Imports System.Globalization
Imports WELNONO.DAL_SAMCommon
Namespace DEPOSITS_BL
Public Class BL_DDCEnty
    Private dsOM, DsRes As DataSet
    Private ColnEntVar() As Collection
    Private strLang, XMLSchema, ScrCaptnSchema, StrErrMsg, strBusnDt As String
    Private StrRet(2), StrLclRet(2), StrMsgParam, StrFldNm, StrtblNm, strDDCNo, StrcusBr, strVRDDDCNo, strmode, strerrmsg1, strrec As String
    Private strcust(2) As String
    Private strrelivedt As String
    Private objTxn As New DAComCon
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objDAL As New DAL_DDCEnty
    Private objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private Cinfo As New CultureInfo("hi-IN", True)
    Private ObjDALComm As New DAL_SAMCommon
    Private BlnResult As Boolean

    Property ScrXmlSchema() As String
        Get
            Return (XMLSchema)
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Property ScrXmlCaption() As String
        Get
            Return (ScrCaptnSchema)
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property

    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try
            Dim strOprBrID, strMnuID, strCusBrID As String
            ReDim FnKeyFiledValdtion(0)
            StrLclRet(0) = "-1"
            dsOM = New DataSet

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strCusBrID = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("BrID")
            strmode = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strDDCNo = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCNo")
            StrcusBr = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("BrID")

            BlnResult = ObjDALComm.FnIsValidBrId(strUnqID, strCusBrID, strOprBrID, strMnuID)
            If Not BlnResult Then
                StrLclRet(0) = "0"
                StrMsgParam = objTTDepr.FNReadResource("V012", strLang, "MSG")
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "VALIDATION", StrMsgParam)
            End If

            If strmode = "M" Or strmode = "V" Then
                FnKeyFiledValdtion = objDAL.FnChkDDCNo(strUnqID, strDDCNo, StrcusBr)
                If FnKeyFiledValdtion.GetValue(0) = "" Then
                    StrFldNm = "DDCNo"

                    StrMsgParam = objXMLMsg.FnReadCaption(ScrCaptnSchema, "DEP_tDDCEntity", StrFldNm)
                    strerrmsg1 = objTTDepr.FNReadResource("V002", strLang, "MSG")
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", objXMLMsg.FnAssgnMsgParam _
                      (StrMsgParam, strerrmsg1))
                    StrLclRet(0) = "0"

                End If
            End If

            If strmode = "V" Or strmode = "M" Then
                If StrLclRet(0) <> 0 Then
                    strrec = objDAL.FnChkRecords(strUnqID, strCusBrID, strDDCNo)
                    If strrec = "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V017", "VALIDATION", objTTDepr.FNReadResource("V017", strLang, "MSG"))
                        StrLclRet(0) = "0"
                    End If
                End If
            End If

            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try
            Dim datJoinDt, dtmLetdt As Date
            Dim strAsgnMsg As String
            ReDim FnRecordValdtion(2)
            StrLclRet(0) = "-1"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg)
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            StrtblNm = dsOM.Tables("DEP_tDDCEntity").TableName
            strmode = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strDDCNo = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCNo")
            strVRDDDCNo = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("VRDNo")

            If objDAL.FnChkCusID(strUnqID, dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("BrID"), _
             dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("CusID")) = "0" Then
                StrLclRet(0) = "0"
                StrMsgParam = objXMLMsg.FnReadCaption(ScrCaptnSchema, "DEP_tDDCEntity", "CusID")
                StrMsgParam = objXMLMsg.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V002", strLang, "MSG"))
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", StrMsgParam)
            End If

            strcust = objDAL.FnchkCustomer(strUnqID, dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("BrID"), _
                dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("CusID"), strmode)
           
            If strcust(0) = "1" Then
                StrMsgParam = objXMLMsg.FnReadCaption(ScrCaptnSchema, "DEP_tDDCEntity", "CusID")
                strerrmsg1 = objTTDepr.FNReadResource("V023", strLang, "MSG")

                strAsgnMsg = objXMLMsg.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strAsgnMsg)

                StrLclRet(0) = "0"
            End If

            'To Check Whether the Status is Alive & Letdate is Entered

            strrelivedt = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCLeftDt")
            Dim status As String = dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("Status")


            If strrelivedt <> "" And (status = "Live" Or status = "L") Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V158", "VALIDATION", objTTDepr.FNReadResource("V158", strLang, "MSG"))
                StrLclRet(0) = "0"
            End If


            FnRecordValdtion = objDAL.FnChkDDCNo(strUnqID, strVRDDDCNo, dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("BrID"))

            If FnRecordValdtion.GetValue(0) = "0" Then
                StrLclRet(0) = "0"
                StrMsgParam = objXMLMsg.FnReadCaption(ScrCaptnSchema, "DEP_tDDCEntity", "VRDNo")
                StrMsgParam = objXMLMsg.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V002", strLang, "MSG"))
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", StrMsgParam)
            End If

            If dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCLeftDt") <> "" And dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCJoinDt") <> "" Then
                dtmLetdt = Convert.ToDateTime(dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCLeftDt"), Cinfo)
                datJoinDt = Convert.ToDateTime(dsOM.Tables("DEP_tDDCEntity").Rows(0).Item("DDCJoinDt"), Cinfo)
                If DateDiff("d", datJoinDt, dtmLetdt) < 0 Then
                    StrLclRet(0) = "0"
                    StrFldNm = "DDCLeftDt"
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrCaptnSchema, StrtblNm, StrFldNm)
                    StrMsgParam = StrMsgParam & "|" & objXMLMsg.FnReadCaption(ScrCaptnSchema, StrtblNm, "DDCJoinDt")
                    StrMsgParam = objXMLMsg.FnAssgnMsgParam(StrMsgParam, objTTDepr.FNReadResource("V005", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V005", "VALIDATION", StrMsgParam)
                End If
            End If

            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
