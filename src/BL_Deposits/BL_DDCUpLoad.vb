' Checks an uploaded DDC record. FnChkExists passes the branch, DDC, serial number and business
' date to the data layer, and FnKeyvaldtn validates the branch and the DDC ID. Both parse the
' request XML with the schema in ScrXmlSchema into instance fields, so they share the parsed
' collection, DataSet, message text and result array rather than keeping per-call copies. Each
' returns a two-element array whose first entry is "0" on failure and "-1" otherwise, and whose
' second is the request XML rebuilt with any messages. ScrXmlSchema and ScrXmlCaption must be set
' before either call.
Imports WELNONO.DAL_Deposits
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace BL_Deposits
Public Class BL_DDCUpLoad

    '*================
    'Dclrtn. of Class
    '*================
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    'Assign a Data Access object
    Private objDAL As New DAL_DDCUpLoad

    '*=======================
    ' Dclrtn. of Private Properties
    '*=======================
    Private _ScrXmlSchema, _ScrXmlCaption As String

    ''' <summary>
    ''' These fields belong to the instance, not to a call. Both functions share them; each
    ''' function sets StrRet(0) afresh.
    ''' </summary>
    Dim colnEntVar() As Microsoft.VisualBasic.Collection
    Dim ds As New DataSet
    ''' <summary>
    ''' StrLclRet holds whatever the last data-layer call returned; Fn_schkExists and FunDDCNoChk
    ''' each replace it as a whole.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String, StrtblNm, StrFldNm, StrMsgParam, strerrmsg1 As String, StrScreen As String
    Dim strerrmsg, strcrtddt, strcrtdby, strCrtdDtTime, strlang, mode As String
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            Dim ibrid, iddcid, idate, islno As String
            ibrid = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("BrID")
            iddcid = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("DDCID")
            idate = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBusnsDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            islno = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("SLNo")
            ' Fn_schkExists receives the branch, DDC and serial number from the dataset and the
            ' business date from the environment values; a first element of "0" makes this call
            ' append V017 and return "0".
            StrLclRet = objDAL.Fn_schkExists(strUniqueid, ibrid, iddcid, islno, idate)
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
                ' V017 is sent as a PROCESS message, unlike the VALIDATION messages of key
                ' validation.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                StrLclRet(1) = strerrmsg : StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            End If
            ' Any other value from the data layer, such as "1" or an empty string, maps to "-1".
            If StrLclRet(0) = "0" Then StrRet(0) = "0" Else StrRet(0) = "-1"
            ' The XML is rebuilt here from the current message text, so StrRet(1) carries V017
            ' whenever it was appended above.
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function

    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            ' Starts as passed so that a "0" left in the shared StrRet by an earlier call does not
            ' turn this call into a failure.
            StrRet(0) = "-1"
            StrScreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            '*Call the function for specific data validations
            Dim strbranch As String = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("BrID")
            StrtblNm = "Dep_tDDCUpLoad" : StrFldNm = "BrID"
            Dim objSamcom As New DAL_SAMCommon
            StrScreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            ' The operator branch comes from TBLCONTROL of this request; FnIsValidBrId judges the
            ' uploaded BrID against it and the menu id.
            Dim strOprBrId As String = CStr(ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId"))
            Dim blnValidBr As Boolean = objSamcom.FnIsValidBrId(struniqueid, strbranch, strOprBrId, StrScreen)
            If blnValidBr = False Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                Dim err_msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", err_msg, "")
                StrLclRet(1) = strerrmsg : StrRet(0) = "0"
            End If
            ' Clears the message pieces before the DDC ID check reuses them.
            StrtblNm = "" : StrFldNm = "" : StrMsgParam = "" : strerrmsg1 = ""
            Dim iddcid As Object
            iddcid = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("DDCID")
            StrtblNm = "Dep_tDDCUpLoad" : StrFldNm = "DDCID"
            ' Both checks always run, so one request can carry two V025 messages, one captioned
            ' for BrID and one for DDCID. FunDDCNoChk also replaces StrLclRet, discarding the text
            ' the branch check stored there.
            StrLclRet = objDAL.FunDDCNoChk(struniqueid, iddcid)
            If StrLclRet(0) = "0" Then
                StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                Dim err_msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", err_msg, "")
                StrLclRet(1) = strerrmsg : StrRet(0) = "0"
            End If
            '*====================================================
            '*Construct the output string
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                ' Reached only when neither check set "0", since StrRet(0) was set to "-1" at
                ' entry.
                StrRet(0) = "-1"
            End If
            ' The caller sees the messages only through this XML.
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet
        Catch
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
