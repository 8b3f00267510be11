' Validates joint-holder maintenance requests for deposit accounts before they reach the data
' layer. Each public function parses the request XML with the schema in ScrXmlSchema into a
' DataSet and session collections. It reads its keys from the first row, runs lookups through
' DAL_Jointdetails or DAL_SAMCommon, and appends a localized message for each failed check.
' Results come back as string arrays whose slot 0 is "0" for a failure or "-1" for success. In
' FnKeyvaldtn and FnRecordValidation, slot 0 can also be "1" when joint-holder records already
' exist. The messages, strretval and intretval are fields shared by every call on an instance.
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO.clsWELNONO
Imports System.Data.SqlClient
Imports System.Data.OleDb 'added on 21-04-2012
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONO.DEPOSITS_DAL
Namespace DEPOSITS_BL
    Public Class BL_JointDetails
        Dim ObjWELNONO As DAL_WELNONO.clsWELNONO = New DAL_WELNONO.clsWELNONO()
        Dim objxml As New clsXMLMessage
        Dim objdal As New DAL_Jointdetails
        Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
        Dim objttdev As New StrManip

        Dim DSObj, objds As DataSet
        Dim DRSQL As SqlDataReader
        Dim DROLE As OleDbDataReader ' Added on 21-04-2012
        Dim colResult() As Collection
        Dim colParam As Collection
        Dim lngRows As Long
        Dim lngCols As Long
        Dim lngloop As Long
        Dim strerrmsg As String
        Private _ScrXmlSchema As String
        Dim strscreen As String
        Dim strcrtdby As String
        Dim strcrtddt As String
        Dim intResult As Integer
        Dim struniqueid, stracctid, strMenuID, strDatetime, strlang, strMnuID, mode, StrtblNm, StrFldNm As String
        Private _ScrXmlCaption As String
        Dim strerrmsg1, StrMsg, StrMsgParam As String
        Dim ObjDALComm As New DAL_SAMCommon
        Dim BlnResult As Boolean


        Dim strBrid As String
        ''' <summary>
        ''' Status shared by FnKeyvaldtn and FnRecordValidation. Both reset it to "-1" on entry and
        ''' set it to "0" when a check fails, so after a call it reflects only that call's checks.
        ''' </summary>
        Dim strretval As String = "-1"
        Dim strprid As String
        ''' <summary>
        ''' Set to 1 when the account already has joint-holder records and to -1 otherwise; it is
        ''' combined with strretval to form the final status.
        ''' </summary>
        Dim intretval As Integer
        Dim Strappend As String

        ''' <summary>
        ''' Checks the branch, product, account and account type, then whether joint-holder records
        ''' already exist. Unlike the other functions, it returns the raw message list in slot 1
        ''' rather than the rebuilt request XML.
        ''' </summary>
        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try

                Dim objDSCust As DataSet
                Dim colResult() As Collection
                Dim intResult As Integer
                Dim strappenderr As String
                objDSCust = New DataSet()
                Dim strretarr(2) As String
                Dim strvalretarr(2) As String
                objxml.FuncGetXMLString(strxml, colResult, objDSCust, strerrmsg, Me._ScrXmlSchema)
                strretval = "-1"
                strMenuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")

                strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
                strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
                strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
                strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
                Dim strBrCode As String = objWELNONOGEN.FnRtnEntColValue(colResult, "evBrId")
                strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")

                strBrid = objDSCust.Tables(0).Rows(0).Item("BrID") 'Getting Branch Primary Key Value

                ' Function to check the Branch code is valid for the existence of Branch ID
                BlnResult = ObjDALComm.FnIsValidBrId(struniqueid, strBrid, strBrCode, Me.strMenuID)
                ' A failed check records its message and sets strretval to "0" but does not stop,
                ' so the later checks still run and every failure is reported together.
                If BlnResult = False Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                    strretval = 0
                End If

                strprid = objDSCust.Tables(0).Rows(0).Item("PrdID") 'Getting Product Primary Key Value
                strretarr = objdal.Fn_sSelPrID(struniqueid, strprid)
                If strretarr(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                    strretval = 0
                End If
                'Function to check Account id is valid
                stracctid = objDSCust.Tables(0).Rows(0).Item("AcctID") 'Getting Account_ID 
                strretarr = objdal.FnChkAcctid(struniqueid, strBrid, strprid, stracctid)
                If strretarr(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                    strretval = 0
                End If

                'To check account type
                strvalretarr = objdal.FuncSelAcctype(struniqueid, strBrid, strprid, stracctid)

                ' The account-type lookup has just replaced strvalretarr, which drops the earlier
                ' "0" marks. Earlier failures survive only through strretval, and that field is
                ' what decides the final status.
                If strvalretarr(0) = 0 Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V033", "VALIDATION", objttdev.FNReadResource("V033", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                    strretval = 0
                End If

                'Function to check the record is already defined for the Account ID

                strretarr = objdal.FnChkJointRecords(struniqueid, strBrid, strprid, stracctid)
                ' This comparison is numeric, so the data layer's status must be numeric text. A
                ' value of 1 means joint-holder records already exist for this branch, product and
                ' account.
                If strretarr(0) = 1 Then
                    strvalretarr(1) = strretarr(1)
                    intretval = 1
                Else
                    intretval = "-1"
                End If
                ' For example, a fully valid account that already has joint holders gives
                ' intretval 1 and strretval "-1", so slot 0 becomes "1". With no records it
                ' becomes "-1", and any failed check gives "0" whether or not records exist.
                If intretval = "-1" And strretval = "-1" Then
                    strvalretarr(0) = "-1"
                ElseIf intretval = "1" And strretval = "-1" Then
                    strvalretarr(0) = "1"
                Else
                    strvalretarr(0) = "0"
                End If
                ' Slot 1 carries the raw message list, not XML rebuilt by FuncSetXMLString.
                strvalretarr(1) = strerrmsg
                Return strvalretarr
            Catch
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Validates the keys for viewing joint-holder details. The branch is checked by a name
        ''' lookup instead of FnIsValidBrId. The absence of joint-holder records is a failure here
        ''' (V017), whereas in FnKeyvaldtn existing records yield status "1".
        ''' </summary>
        Public Function Fnviewvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try

                Dim objDSCust As DataSet
                Dim colResult() As Collection
                Dim intResult As Integer
                Dim strappenderr As String
                objDSCust = New DataSet()
                Dim strretarr(2) As String
                Dim strvalretarr(2) As String
                objxml.FuncGetXMLString(strxml, colResult, objDSCust, strerrmsg, Me._ScrXmlSchema)
                strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
                mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
                ' Function to check the Branch code is valid for the existence of Branch ID

                strBrid = objDSCust.Tables(0).Rows(0).Item("BrID") 'Getting Branch Primary Key Value
                strretarr = objdal.Fn_sSelBrName(struniqueid, strBrid)
                If strretarr(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                End If

                strprid = objDSCust.Tables(0).Rows(0).Item("PrdID") 'Getting Product Primary Key Value
                strretarr = objdal.Fn_sSelPrID(struniqueid, strprid)
                If strretarr(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                End If

                'Function to check Account id is valid
                stracctid = objDSCust.Tables(0).Rows(0).Item("AcctID") 'Getting Account_ID 
                strretarr = objdal.FnChkAcctid(struniqueid, strBrid, strprid, stracctid)
                If strretarr(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                End If
                strretarr = objdal.FnChkJointRecords(struniqueid, strBrid, strprid, stracctid)
                ' A status of "0" means no joint-holder records exist for the account, which is an
                ' error when viewing.
                If strretarr(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", Me.strlang, "MSG"), "")
                    strvalretarr(1) = strerrmsg
                    strvalretarr(0) = "0"
                End If
                ' strretval plays no part here; slot 0 alone records whether any check failed.
                If strvalretarr(0) = "0" Then
                    strvalretarr(0) = "0"
                Else
                    strvalretarr(0) = "-1"
                End If
                ' Slot 1 is replaced by the request rebuilt as XML with the accumulated messages,
                ' so the raw messages assigned above are not returned separately.
                strvalretarr(1) = objxml.FuncSetXMLString(colResult, objDSCust, strerrmsg)
                Return strvalretarr
            Catch
                Throw
            End Try
        End Function


        ''' <summary>
        ''' Checks one joint-holder ID taken from row 0 of the DEP_tDepJointHldrDetl table; an
        ''' unknown ID yields V002 with the field's caption placed in the message.
        ''' </summary>
        Public Function FnJointIDValdn(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try


                Dim objDSCol As DataSet
                Dim colResult() As Collection
                Dim intResult As Integer
                Dim strMnuID As String
                Dim strappenderr As String
                Dim strJntID As String
                objDSCol = New DataSet()
                Dim strretarr(2) As String
                Dim strvalretarr(2) As String
                objxml.FuncGetXMLString(strxml, colResult, objDSCol, strerrmsg, Me._ScrXmlSchema)

                strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
                strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
                StrtblNm = "DEP_tDepJointHldrDetl"
                StrFldNm = "JntHldrID"
                ' Checks whether the Joint Holder ID entered is valid
                strJntID = objDSCol.Tables("DEP_tDepJointHldrDetl").Rows(0).Item("JntHldrID")
                strJntID = objdal.FnChkJointID(struniqueid, strJntID)

                ' An empty lookup result counts as an unknown ID. The caption for JntHldrID on
                ' DEP_tDepJointHldrDetl is read from ScrXmlCaption and substituted into the V002
                ' resource text before the message is appended.
                If strJntID = "" Then

                    StrMsgParam = clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objttdev.FNReadResource("V002", strlang, "MSG")
                    Strappend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V002", "VALIDATION", Strappend, "")
                    strvalretarr(0) = "0"
                End If


                ' strvalretarr serves only as a flag here; the returned array is strretarr,
                ' holding "0" or "-1" and the rebuilt XML.
                If strvalretarr(0) = "0" Then
                    strretarr(0) = "0"
                Else
                    strretarr(0) = "-1"
                End If
                strretarr(1) = objxml.FuncSetXMLString(colResult, objDSCol, strerrmsg)
                Return strretarr
            Catch
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Validates a full joint-holder submission in stages. It reads the account's type and
        ''' rejects more than one grid row for type "EOS". It then checks the grid's customer IDs in
        ''' one data-layer call and finally checks for existing joint-holder records, combining
        ''' results as FnKeyvaldtn does.
        ''' </summary>
        Public Function FnRecordValidation(ByVal struniqueid As String, ByVal strxml As String) As String()
            Try
                ' Objects to get the values for the column
                Dim objds As DataSet
                Dim colResult() As Collection
                Dim intResult As Integer
                Dim strappenderr As String
                Dim strCusID, strkeyvalue As String
                Dim strMnuID As String
                Dim strCustType As String
                objds = New DataSet()
                'variables to get the values
                Dim strretarr(2), strArray(2) As String
                Dim DSGridResult As New DataSet, DSXMLtoDS As New DataSet, DSCusID As New DataSet
                Dim intnewcount As Integer
                Dim strgridxml As String
                Dim intColnLoop As Integer

                objxml.FuncGetXMLString(strxml, colResult, objds, strerrmsg, Me._ScrXmlSchema)
                strretval = "-1"
                strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
                strlang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
                StrtblNm = "DEP_tDepJointHldrDetl"
                strBrid = objds.Tables(0).Rows(0).Item("BrID")
                strprid = objds.Tables(0).Rows(0).Item("PrdID")
                stracctid = objds.Tables(0).Rows(0).Item("AcctID")
                ' A slot 0 of "-1" means slot 1 holds XML with an Acctype column. On any other
                ' status, strCustType stays Nothing and the single-row rule below cannot trigger.
                strArray = objdal.FuncSelCusID(struniqueid, strBrid, strprid, stracctid)
                If strArray(0) = "-1" Then
                    DSCusID = objttdev.FnXMLToDS(strArray(1), "")
                    strCustType = DSCusID.Tables(0).Rows(0).Item("Acctype")
                End If

                '***********JOINTHOLDER DETAILS*************
                strgridxml = objds.Tables("TBLCONTROL").Rows(0).Item("GrdJointDet_GrdXml")
                ' The grid arrives as XML inside the GrdJointDet_GrdXml column of TBLCONTROL and
                ' becomes its own DataSet; the row count of its first table is the number of grid
                ' rows.
                DSGridResult = objttdev.FnXMLToDS(strgridxml, "")

                intnewcount = DSGridResult.Tables(0).Rows.Count

                ' An "EOS" account may have only one grid row; for example, two rows add V105 and
                ' set strretval to "0".
                If strCustType = "EOS" And intnewcount > 1 Then
                    strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, "V105", "VALIDATION", objttdev.FNReadResource("V105", Me.strlang, "MSG"), "")
                    strArray(0) = "0"
                    strArray(1) = strerrmsg
                    strretval = "0"
                End If

                ' Columns.Remove throws if the grid has no JNADD column, so the grid must always
                ' include it.
                DSGridResult.Tables(0).Columns.Remove("JNADD")
                ' From here on, objds holds a copy of the grid instead of the parsed request; this
                ' copy is serialized below and later returned inside the rebuilt XML.
                objds = DSGridResult.Copy
                ' FnChkCusID receives the grid as FnDSToXML writes it, so text in a cell stays
                ' escaped and is read back as text.
                strkeyvalue = objttdev.FnDSToXML(objds)

                ' A status of "0" marks failures, and slot 1 then holds XML whose rows give a
                ' control (CTRL), a message code (ERRORNO) and a value (VALUE).
                strretarr = objdal.FnChkCusID(struniqueid, strkeyvalue)
                If strretarr(0) = "0" Then
                    DSXMLtoDS = objttdev.FnXMLToDS(strretarr(1), "")
                    ' Each row becomes one message under its own code: the caption of its CTRL
                    ' field is substituted into the ERRORNO resource text, followed by a space and
                    ' the row's VALUE.
                    For intColnLoop = 0 To (DSXMLtoDS.Tables(0).Rows.Count() - 1)
                        StrMsgParam = clsXMLMessage.FnReadCaption(Me._ScrXmlCaption, Me.StrtblNm, DSXMLtoDS.Tables(0).Rows(intColnLoop).Item("CTRL"))
                        strerrmsg1 = objttdev.FNReadResource(DSXMLtoDS.Tables(0).Rows(intColnLoop).Item("ERRORNO"), Me.strlang, "MSG")
                        Dim Strmessage As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        Strmessage = Strmessage + " " + DSXMLtoDS.Tables(0).Rows(intColnLoop).Item("VALUE")
                        strerrmsg = objxml.FuncAppendMessage(Me.strerrmsg, DSXMLtoDS.Tables(0).Rows(intColnLoop).Item("ERRORNO"), "VALIDATION", Strmessage, "")
                    Next
                    strArray(0) = "0"
                    strArray(1) = strerrmsg
                    strretval = "0"
                End If

                'Check Joint Holder Records
                strretarr = objdal.FnChkJointRecords(struniqueid, strBrid, strprid, stracctid)
                ' Same existing-records check and status rule as in FnKeyvaldtn: "-1" means no
                ' failures and no records, "1" means no failures with records, and "0" means any
                ' failure.
                If strretarr(0) = 1 Then
                    strArray(1) = strretarr(1)
                    intretval = 1
                Else
                    intretval = "-1"

                End If
                If intretval = "-1" And strretval = "-1" Then
                    strArray(0) = "-1"
                ElseIf intretval = "1" And strretval = "-1" Then
                    strArray(0) = "1"
                Else
                    strArray(0) = "0"
                End If
                strArray(1) = strerrmsg
                ' The XML is rebuilt from the session collections and objds, which is now the grid
                ' copy without JNADD, together with all accumulated messages.
                strArray(1) = objxml.FuncSetXMLString(colResult, objds, strerrmsg)
                Return strArray

            Catch
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Schema that all four validation functions pass to FuncGetXMLString when parsing the
        ''' request XML.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
        ''' <summary>
        ''' Caption XML from which FnReadCaption takes field captions for the V002 message and the
        ''' per-row grid messages.
        ''' </summary>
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
