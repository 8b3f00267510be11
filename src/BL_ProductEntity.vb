' Validates product master records in two stages. Each stage parses the request XML into a DataSet
' and an entity-variable collection, then reads the operation tag and user language from that
' collection. FnKeyvaldtn checks the product ID against the data layer for modes N, M and V, while
' FnRecordValidation checks the short description, top level, interest parameters and interest
' spread. Both append resource-text messages to the strerrmsg field and return a status in element
' 0 and the re-serialized message XML in element 1. ScrXmlSchema drives parsing and ScrXmlCaption
' supplies the captions.
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Public Class BL_ProductEntity
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private objdal As New DAL_ProductEntity
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim CnobjSQL As New SqlClient.SqlConnection
    Dim DSObj, objds As DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim colResult() As Collection
    Dim StrMsgParam As String
    Dim colParam As Collection
    ''' <summary>
    ''' _XMLSchema backs ScrXmlCaption and is the caption source passed to every FnReadCaption call.
    ''' </summary>
    Dim strxmlschema, strscreen, strprid, StrFldNm, strCrtdBy, _XMLSchema, strCrtdDt, struniqueid As String
    Dim strDatetime As String
    Dim strerrmsg1, strmode, StrtblNm, strLang As String

    ''' <summary>
    ''' Element 0 is "0" when the key check failed and "-1" when it passed.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            Dim ds As New DataSet
            Dim vRes2(2), vRes(2) As String
            Dim colnEbizEntColln() As Collection
            ' Parsing uses the schema set through ScrXmlSchema; the PrdID read below needs a row
            ' in table 0.
            objxml.FuncGetXMLString(strxml, colnEbizEntColln, ds, strerrmsg, Me._ScrXmlSchema)
            strLang = objWELNONOGEN.FnRtnEntColValue(colnEbizEntColln, "evUsrBrwLang")
            strmode = objWELNONOGEN.FnRtnEntColValue(colnEbizEntColln, "evOprtnTag")
            strprid = ds.Tables(0).Rows(0).Item("PrdID")

            ' In mode N, strprid is overwritten with the lookup result, and a result of "1" adds
            ' V023 with the PrdID caption.
            If strmode = "N" Then
                strprid = objdal.Fn_sSelPrID(struniqueid, strprid)
                If strprid = "1" Then
                    StrtblNm = "SAM_tProductMst"
                    StrFldNm = "PrdID"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V023", strLang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", _
                                                     WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    vRes(1) = strerrmsg
                    vRes(0) = "0"
                Else
                    vRes(0) = "-1"
                End If
            End If
            ' In modes M and V, an empty lookup result adds V002 instead.
            If strmode = "M" Or strmode = "V" Then
                strprid = objdal.Fn_sSelPrID(struniqueid, strprid)
                If strprid = "" Then
                    StrtblNm = "SAM_tProductMst"
                    StrFldNm = "PrdID"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strLang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", _
                                                     WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    vRes(1) = strerrmsg
                    vRes(0) = "0"
                Else
                    vRes(0) = "-1"
                    vRes(1) = objxml.FuncSetXMLString(colnEbizEntColln, ds, strerrmsg)
                End If
            End If

            ' This runs for every mode and replaces whatever the branches stored in vRes(1), so
            ' the caller always gets the collection and dataset serialized together with the
            ' accumulated messages.
            vRes(1) = objxml.FuncSetXMLString(colnEbizEntColln, ds, strerrmsg)
            Return vRes
        Catch ex As Exception
            Throw


        End Try
    End Function
    ''' <summary>
    ''' Each check below sets vRes(0) to "0" on failure. The final mapping turns that into "0" and
    ''' turns everything else, including an unset status, into "-1".
    ''' </summary>
    Public Function FnRecordValidation(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            Dim strmde, toplvl As String
            Dim dt As New DataTable
            Dim ds As New DataSet
            Dim vRes2(2), vRes(2) As String
            Dim colnEbizEntColln() As Collection
            objxml.FuncGetXMLString(strxml, colnEbizEntColln, ds, strerrmsg, Me._ScrXmlSchema)
            strmde = objWELNONOGEN.FnRtnEntColValue(colnEbizEntColln, "evOprtnTag")
            strLang = objWELNONOGEN.FnRtnEntColValue(colnEbizEntColln, "evUsrBrwLang")
            strprid = ds.Tables(0).Rows(0).Item("PrdID")

            ' Mode GC repeats the mode N product ID check from FnKeyvaldtn.
            If strmde = "GC" Then
                strprid = objdal.Fn_sSelPrID(struniqueid, strprid)
                If strprid = "1" Then
                    StrtblNm = "SAM_tProductMst"
                    StrFldNm = "PrdID"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V023", strLang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", _
                                                     WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    vRes(1) = strerrmsg
                    vRes(0) = "0"
                Else
                    vRes(0) = "-1"
                End If

            End If
            Dim sht As String
            sht = ds.Tables(0).Rows(0).Item("PrdShrtDesc")
            ' The operation tag is passed along with the description, and a result of "1" adds
            ' V008.
            sht = objdal.FnChkShortDesc(struniqueid, sht, strmde)
            If sht = "1" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V008", "VALIDATION", objttdev.FNReadResource("V008", strLang, "MSG"), "")
                vRes(0) = "0"
            End If
            ' The remaining checks run only when a top level is given; an empty FnChkToplvl result
            ' adds V010.
            If ds.Tables(0).Rows(0).Item("PrdTopLvl") <> "" Then
                toplvl = ds.Tables(0).Rows(0).Item("PrdTopLvl")
                toplvl = objdal.FnChkToplvl(struniqueid, toplvl)
                If toplvl = "" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V010", "VALIDATION", objttdev.FNReadResource("V010", strLang, "MSG"), "")
                    vRes(0) = "0"
                End If
                ' strxml is reused to hold TBLCONTROL.intparam. An empty value adds V001,
                ' captioned with TBLCONTROL's IntParameters field.
                strxml = ds.Tables("TBLCONTROL").Rows(0).Item("intparam")
                If strxml = "" Then
                    StrtblNm = "TBLCONTROL"
                    StrFldNm = "IntParameters"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V001", strLang, "MSG")
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V001", "VALIDATION", _
                                                     WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    vRes(0) = "0"
                End If
                Dim min, max As Integer
                min = ds.Tables("SAM_tPrdParams").Rows(0).Item("MinIntSpread")
                max = ds.Tables("SAM_tPrdParams").Rows(0).Item("MaxIntSpread")
                ' Example: MinIntSpread 5 and MaxIntSpread 3 fail, while equal values pass. Both
                ' captions are joined with "|" and handed to FnAssgnMsgParam for the V006 text.
                If min > max Then
                    vRes(0) = "0"
                    StrtblNm = "SAM_tPrdParams"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "MinIntSpread")
                    StrMsgParam = StrMsgParam & "|" & WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "MaxIntSpread")
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V006", strLang, "MSG"))
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V006", "VALIDATION", StrMsgParam, "")
                End If

            End If
            If vRes(0) = "0" Then
                vRes2(0) = "0"
            Else
                vRes2(0) = "-1"
            End If
            ' Element 1 is always the serialized message, whatever the status.
            vRes2(1) = objxml.FuncSetXMLString(colnEbizEntColln, ds, strerrmsg)
            Return vRes2
        Catch ex As Exception
            ' Rethrown unchanged, so the caller sees the original exception.
            Throw


        End Try
    End Function
   
    ''' <summary>
    ''' Schema used by both validation methods when parsing request XML.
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
    ''' Stored in _XMLSchema, which feeds every caption lookup in this class.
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
