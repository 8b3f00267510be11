' Validates a product-charge request before it is saved. The incoming XML is parsed into a DataSet
' and an entity-variable collection, and the product and charge IDs are checked through the
' DAL_ProdCharges object. Depending on the operation tag, the code then checks either the
' charge-detail grid's slab IDs or the product/currency/charge key combination. Every failure is
' appended to one message string built from resource texts and screen captions. Set ScrXmlSchema
' and ScrXmlCaption before calling FnRecValdtn, because the first drives parsing and the second
' supplies field captions.
Namespace BL_DEPOSITS
Public Class BL_ProdCharges
    Private IntResult As Integer
    ''' <summary>
    ''' Three-element arrays: StrRet receives DAL results and is overwritten later depending on the
    ''' mode, while StrLclRet is returned, holding the status in element 0 and the messages in
    ''' element 1.
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Holds the accumulated messages. FnRecValdtn never clears it itself; it passes it to
    ''' FuncGetXMLString first and then keeps appending to it.
    ''' </summary>
    Private strerrmsg As String
    Private _ScrXmlSchema, _ScrXmlCaption, strretval, StrMsgParam, strerrmsg1, str, strusrid, strCrtdDt As String
    Private struniqueid, strMnuID As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN   'Variable For General Purpose Class

    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdal As New WELNONO.DAL_DEPOSITS.DAL_ProdCharges
    ''' <summary>
    ''' Element 0 comes back as "-1", "1" or "0". strretval stays "-1" only while no validation
    ''' error has been recorded, and the final branch combines it with StrRet(0), which holds the
    ''' key-field result or the value forced by the mode.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            IntResult = -1
            StrLclRet(0) = "-1"
            strretval = "-1"
            Dim intChID As Integer
            Dim strPrID, strChID, strCyID As Object
            Dim stroprtntag, strlang, strval1, strval2, strval3 As String
            Dim getxml As Object

            dsOM = New DataSet
            ' dsOM and ColnEntVar are read as the parsed message from here on. Table 0 and
            ' SAM_tPrdChrgHdr each need a row, or the item reads throw.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema) 'to get the XML values to dataset
            strPrID = dsOM.Tables(0).Rows(0).Item("PrdID") 'to get the Product ID
            strCyID = dsOM.Tables("SAM_tPrdChrgHdr").Rows(0).Item("CyID") 'Currency ID
            strChID = dsOM.Tables("SAM_tPrdChrgHdr").Rows(0).Item("ChrgID") 'Charge ID

            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strusrid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            stroprtntag = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Any result other than "1" leaves the product ID unconfirmed, so V025 is added with
            ' the PrdID caption as its parameter.
            StrRet = objdal.FnChkPrID(strunqid, strPrID) 'check with SAM_tProductMst to get the Pr ID
            If (StrRet(0) <> "1") Then

                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdChrgHdr", "PrdID")
                strerrmsg1 = objthedll.FNReadResource("V025", strlang, "MSG")
                strval1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strval1, "")
                StrLclRet(1) = strerrmsg ' appends in case of not to be present
                StrLclRet(0) = "0"
                strretval = "0"
            End If

            ' The charge lookup signals failure with -1, which produces the same V025 message,
            ' captioned with ChrgID.
            intChID = objdal.FnChkChrgID(strunqid, strChID) 'check with SAM_tPrdChrgHdr to get the Charge ID 
            If intChID = "-1" Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdChrgHdr", "ChrgID")
                strerrmsg1 = objthedll.FNReadResource("V025", strlang, "MSG")
                strval2 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strval2, "")
                StrLclRet(1) = strerrmsg ' appends in case of not to be present
                StrLclRet(0) = 0
                strretval = "0"
            End If
            ' For new (NC) and modify (MC) operations, the grid XML stored in TBLCONTROL is
            ' checked row by row against the header's slab types.
            If stroprtntag = "NC" Or stroprtntag = "MC" Then

                Dim ds As New DataSet, dsgrd As DataSet
                getxml = dsOM.Tables("TBLCONTROL").Rows(0).Item("ChargeDetails_GrdXml")
                dsgrd = New DataSet
                dsgrd = objthedll.FnXMLToDS(getxml, "")
                Dim durslb, amtslb, percslb As Object
                Dim blnVal As Boolean
                durslb = dsOM.Tables("SAM_tPrdChrgHdr").Rows(0).Item("DurSlabType")
                amtslb = dsOM.Tables("SAM_tPrdChrgHdr").Rows(0).Item("AmtSlabType")
                percslb = dsOM.Tables("SAM_tPrdChrgHdr").Rows(0).Item("PercSlabType")

                ' Each row must agree with the header. If a slab type is non-empty, the row's slab
                ' ID must be neither blank nor "0"; if the slab type is empty, the ID must be
                ' blank or "0". For example, a non-empty DurSlabType with a row DurSlabID of "0"
                ' sets blnVal, and the loop stops at that first mismatch.
                For i As Integer = 0 To dsgrd.Tables(0).Rows.Count - 1
                    If durslb <> "" Then
                        If Trim(dsgrd.Tables(0).Rows(i).Item("DurSlabID")) = "" Or dsgrd.Tables(0).Rows(i).Item("DurSlabID") = "0" Then
                            blnVal = True
                            Exit For
                        End If
                    Else
                        If Trim(dsgrd.Tables(0).Rows(i).Item("DurSlabID")) <> "" And dsgrd.Tables(0).Rows(i).Item("DurSlabID") <> "0" Then
                            blnVal = True
                            Exit For
                        End If
                    End If

                    If amtslb <> "" Then
                        If Trim(dsgrd.Tables(0).Rows(i).Item("AmtSlabID")) = "" Or dsgrd.Tables(0).Rows(i).Item("AmtSlabID") = "0" Then
                            blnVal = True
                            Exit For
                        End If
                    Else
                        If Trim(dsgrd.Tables(0).Rows(i).Item("AmtSlabID")) <> "" And dsgrd.Tables(0).Rows(i).Item("AmtSlabID") <> "0" Then
                            blnVal = True
                            Exit For
                        End If
                    End If

                    If percslb <> "" Then
                        If Trim(dsgrd.Tables(0).Rows(i).Item("PercSlabID")) = "" Or dsgrd.Tables(0).Rows(i).Item("PercSlabID") = "0" Then
                            blnVal = True
                            Exit For
                        End If
                    Else
                        If Trim(dsgrd.Tables(0).Rows(i).Item("PercSlabID")) <> "" And dsgrd.Tables(0).Rows(i).Item("PercSlabID") <> "0" Then
                            blnVal = True
                            Exit For
                        End If
                    End If
                Next

                ' A mismatch adds V108 and skips the database check; otherwise FuncIsValidslab
                ' validates the same grid XML.
                If blnVal = True Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V108", "VALIDATIONS", objthedll.FNReadResource("V108", "en-US", "MSG"), "")
                    StrLclRet(1) = strerrmsg
                    strretval = "0"
                Else

                    StrRet = objdal.FuncIsValidslab(strunqid, getxml)
                    ' On "1", StrRet(1) is XML of error rows. Each row's ERRORNO and CTRL give a
                    ' captioned SAM_tPrdChrgDetl message, followed by the row's VALUE.
                    If StrRet(0) = "1" Then
                        ds = objthedll.FnXMLToDS(StrRet(1), "")
                        Dim strval As String
                        For k As Integer = 0 To ds.Tables(0).Rows.Count - 1
                            strval = objxml.FnGetMsg(ds.Tables(0).Rows(k).Item("ERRORNO"), "en-US", ds.Tables(0).Rows(k).Item("CTRL"), "SAM_tPrdChrgDetl", ScrXmlCaption)
                            strval = strval + " " + ds.Tables(0).Rows(k).Item("VALUE")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, ds.Tables(0).Rows(k).Item("ERRORNO"), "VALIDATION", strval, "")
                        Next
                        StrLclRet(1) = strerrmsg
                        strretval = "0"
                    End If
                End If
            End If
            ' Other tags check the product, currency and charge combination. Both outcomes append
            ' a message (V017 for "-1", V023 otherwise), and neither changes strretval.
            If stroprtntag <> "MC" And stroprtntag <> "NC" Then
                StrRet = objdal.FncheckKyFlds(strunqid, strPrID, strCyID, strChID) 'to check the combination of three keyfields exist or not.
                If StrRet(0) = "-1" Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objthedll.FNReadResource("V017", strlang, "MSG"), "")
                    StrLclRet(1) = strerrmsg ' appends in case of not to be present
                Else

                    StrMsgParam = "RECORD"
                    strerrmsg1 = objthedll.FNReadResource("V023", strlang, "MSG")
                    strval3 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strval3, "")
                    StrLclRet(1) = strerrmsg ' appends in case of not to be present
                End If
            End If
            ' Forcing StrRet(0) here discards whatever the slab check left, so for MC and NC the
            ' final status depends only on strretval and the tag.
            If stroprtntag = "MC" Then
                StrRet(0) = "1" 'in case of modify, it wont check the key fields
            End If
            If stroprtntag = "NC" Then
                StrRet(0) = "-1" ' in case of new, it wont check the combination
            End If
            ' Traces: no errors with MC gives "1", and no errors with NC gives "-1". For other
            ' tags without errors, a key-field result of "-1" or "1" passes through and anything
            ' else gives "0". Any recorded error gives "0".
            If strretval = "-1" And StrRet(0) = "-1" Then
                StrLclRet(0) = "-1"
            ElseIf strretval = "-1" And StrRet(0) = "1" Then

                StrLclRet(0) = "1"

            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Caption source that turns table and field names into message parameters.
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
