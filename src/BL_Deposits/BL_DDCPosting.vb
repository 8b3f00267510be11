Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports TTDataAccess.FRW
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Namespace BL_Deposits
''' <summary>
''' Validates a DDC upload posting request. Each public function parses the incoming XML into the
''' shared colnEntVar collection and ds dataset, then runs its checks. It returns a string array
''' where index 0 is "0" when a check failed and "-1" otherwise. Index 1 holds the XML rebuilt by
''' FuncSetXMLString with any appended messages.
''' </summary>
Public Class BL_DDCPosting
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objDAL As New WELNONO.DAL_Deposits.DAL_DDCPosting
    ''' <summary>
    ''' _ScrXmlSchema is handed to FuncGetXMLString when parsing, and _ScrXmlCaption is the caption
    ''' source read by FnReadCaption when building validation messages. Both are set only through
    ''' the properties at the end of the class.
    ''' </summary>
    Private _ScrXmlSchema, _ScrXmlCaption As String
    ''' <summary>
    ''' These fields are shared by both functions and are overwritten from the parsed XML on every
    ''' call, so one instance holds the state of its most recent call.
    ''' </summary>
    Private colnEntVar() As Collection
    Private ds As New DataSet
    Private StrRet(2), StrLclRet(2), StrtblNm, StrFldNm, StrMsgParam, strerrmsg1, StrScreen, strerrmsg As String
    Private strcrtddt, strcrtdby, strCrtdDtTime, strlang, mode As String


    ''' <summary>
    ''' Reads branch, DDC ID and serial number from the first row of Dep_tDDCUpLoad, and the
    ''' business date from the environment collection. It asks Fn_DEP_sDDCPostExists whether a
    ''' posting exists and treats a first element of "0" as failure, appending message V017 in the
    ''' user's browser language.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            ' Rows(0) throws when the table has no rows, and the Catch below rethrows, so the
            ' caller sees the exception instead of a result array.
            Dim strBrID As String = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("BrID")
            Dim strDDC As String = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("DDCID")
            Dim StrPostData As String = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBusnsDt")
            Dim strSLno As String = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("SLNo")

            StrLclRet = objDAL.Fn_DEP_sDDCPostExists(strUniqueid, strBrID, strDDC, strSLno, StrPostData)
            ' For example, if the DAL returns {"0", ...}, V017 is appended and StrRet(0) becomes
            ' "0"; any other first element leaves StrRet(0) at "-1".
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"))
                StrLclRet(1) = strerrmsg
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' The result XML is rebuilt from the collection, dataset and accumulated message text
            ' whether or not the check failed.
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs a branch check and a DDC number check. Both always run, so messages for both can
    ''' accumulate in strerrmsg. StrRet(0) starts at "-1", and either failure sets it to "0".
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            StrRet(0) = "-1"
            StrScreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            ' User, dates, language and operation mode are copied into class fields from the
            ' environment collection.
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")

            Dim strBrID As String = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("BrID")
            StrtblNm = "Dep_tDDCUpLoad"
            StrFldNm = "BrID"
            Dim objBR As New DAL_SAMCommon
            Dim BlnVldn As Boolean
            StrScreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            ' The operating branch comes from the first row of TBLCONTROL and is checked against
            ' the record's branch, together with the menu ID, by FnIsValidBrId.
            Dim strOprBrID As String = ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
            BlnVldn = objBR.FnIsValidBrId(struniqueid, strBrID, strOprBrID, StrScreen)

            If BlnVldn = False Then
                ' Builds the message by merging the BrID field caption into the V025 resource
                ' text, then appends it as a VALIDATION message.
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", StrMsgParam)
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            ' Clears the message-building fields so that the DDC check starts from empty values.
            StrtblNm = "" : StrFldNm = "" : StrMsgParam = "" : strerrmsg1 = ""

            ' DDCID is kept as an Object and passed unchanged to FunDDCNoChk.
            Dim StrDDC As Object = ds.Tables("Dep_tDDCUpLoad").Rows(0).Item("DDCID")
            StrtblNm = "Dep_tDDCUpLoad"
            StrFldNm = "DDCID"

            StrLclRet = objDAL.FunDDCNoChk(struniqueid, StrDDC)

            ' A first element of "0" from FunDDCNoChk marks the DDC ID as invalid, and it gets the
            ' same V025 message built with the DDCID caption.
            If StrLclRet(0) = "0" Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                strerrmsg1 = ObjTTdll.FNReadResource("V025", strlang, "MSG")
                strerrmsg1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg1)
                StrLclRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            ' Only "0" survives here; any other value becomes "-1".
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return (_ScrXmlSchema)
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            Return (_ScrXmlCaption)
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
End Namespace
