' Runs the key-field checks for a DDC entity entry by reading the request XML into a collection of
' environment values and a DataSet, then returning a two-element result. The checks run only for
' operation tag "E": the branch must be valid for the operator's branch and screen, and the DDC
' number must pass the data-access check. Each failure appends a V025 validation message built
' from a field caption and a localized resource text. The caller must set ScrXmlSchema and
' ScrXmlCaption first, because parsing uses the schema and message captions come from the caption
' XML.
Imports WELNONO.DAL_Deposits
Imports WELNONOFRW.FRW.TTXMLMessage


Namespace BL_Deposits
Public Class BL_DDCTxtFleGen

    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    'Assign a Data Access object
    Private objDAL As New DAL_DDCTxtFleGen

    Private _ScrXmlSchema, _ScrXmlCaption As String

    ''' <summary>
    ''' StrRet(0) is "0" when any check failed and "-1" otherwise, and StrRet(1) holds the rebuilt
    ''' XML with any messages. For example, an invalid branch with a valid DDC number gives one V025
    ''' message and "0".
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim colnEntVar() As Microsoft.VisualBasic.Collection
            Dim dsUser As New DataSet
            Dim strerrmsg As String
            Dim StrRet(2), StrLclRet(2) As String, strerror_msg As String
            Dim strScreen, strbranch As String
            ' The reads that follow rely on this call having filled colnEntVar, dsUser and
            ' strerrmsg from the request XML.
            objxml.FuncGetXMLString(strxml, colnEntVar, dsUser, strerrmsg, _ScrXmlSchema)
            Dim strOprtrnTag, stcrtddt, strcrtdby, strCrtdDtTime, strlang As String
            Dim tblNm, err_msg, StrMsgParam, FinPrsnt As String
            Dim Result As Object
            strScreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            stcrtddt = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strOprtrnTag = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            If strOprtrnTag = "E" Then
                strbranch = CStr(dsUser.Tables("DEP_tDDCEntity").Rows(0).Item("BrID"))
                tblNm = "CUS_tCusMst" : FinPrsnt = "BrID"
                Dim objSamcom As New DAL_SAMCommon
                strScreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
                ' OprBrId comes from the control table of the same request, so validity is judged
                ' against the operator's branch as well as the entity's branch and menu.
                Dim strOprBrId As String = CStr(dsUser.Tables("TBLCONTROL").Rows(0).Item("OprBrId"))
                Dim blnValidBr As Boolean = objSamcom.FnIsValidBrId(struniqueid, strbranch, strOprBrId, strScreen)
                If blnValidBr = False Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblNm, FinPrsnt)
                    strerror_msg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                    ' The field caption is substituted into the resource text so the message names
                    ' the branch field.
                    err_msg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerror_msg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", err_msg, "")
                    StrLclRet(1) = strerrmsg : StrRet(0) = "0"
                End If
                ' Clears the message pieces so the DDC number check below starts from empty
                ' values.
                tblNm = "" : FinPrsnt = "" : StrMsgParam = "" : strerror_msg = ""
            End If
            If strOprtrnTag = "E" Then
                Result = dsUser.Tables("DEP_tDDCEntity").Rows(0).Item("DDCNo")
                ' An empty DDC number skips the data-access check, so no message is added for it.
                If Result <> "" Then
                    tblNm = "CUS_tCusMst" : FinPrsnt = "DDCNo"
                    '*Call the function for specific data validations
                    StrLclRet = objDAL.FunDDCNoChk(struniqueid, Result)
                    '*Construct error section, if error exists
                    If StrLclRet(0) = "0" Then
                        ' FunDDCNoChk signals failure with "0" in its first element; the caption
                        ' lookup then uses the DDCNo field so the message names that field.
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, tblNm, FinPrsnt)
                        strerror_msg = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                        err_msg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerror_msg)
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", err_msg, "")
                        StrLclRet(1) = strerrmsg : StrRet(0) = "0"
                    End If
                End If
            End If

            '*====================================================
            '*Construct the output string
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                ' Reached when no check set "0", including when StrRet(0) was never assigned and
                ' is still Nothing.
                StrRet(0) = "-1"
            End If
            ' strerrmsg holds every appended message in order, and the caller receives them only
            ' through this rebuilt XML.
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, dsUser, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal strXmlSchema As String)
            _ScrXmlSchema = strXmlSchema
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

End Class
End Namespace
