' Validates a submitted header record and its slab grid, and returns a status in element 0 and the
' accumulated message XML in element 1. FnRecValdtn parses the request into dsOM and ColnEntVar
' and checks the product through the data layer. The operation tag then routes NC and MC to a
' local slab scan followed by a data-layer slab check. Every other tag goes to a data-layer
' key-field check. Failed product or slab checks set strretval to "0". A final block combines
' strretval with intretval into the status, and each failure appends a coded message to strerrmsg.
Imports System.Data
Namespace BL_DEPOSITS
Public Class BL_IntRateDetail
    Private IntResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' This is the array returned to the caller. It is a field, so the caller receives the instance
    ''' that the next call on this object overwrites.
    ''' </summary>
    Private StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Stays "-1" until a product or slab check fails, when it becomes "0". The final status block
    ''' reads it together with intretval.
    ''' </summary>
    Private strretval As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private str As String
    Private strusrid As String
    Private strCrtdDt As String
    Private struniqueid As String
    Private strMnuID As String
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdal As New WELNONO.DAL_DEPOSITS.DAL_IntRateDetl
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            strretval = "-1"
            Dim intretval As Integer
            dsOM = New DataSet
            ' Everything below reads dsOM and ColnEntVar after this parse with _ScrXmlSchema. Each
            ' table indexed below needs at least one row, or Rows(0) throws.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            Dim PrdID As Object
            Dim CyID As Object
            Dim IRtype As Object
            Dim EffDt As Object
            ' PrdID is taken from the first table by position, not by name. The other keys come
            ' from row 0 of SAM_tPrdIRHdr, so only the first header row is validated.
            PrdID = dsOM.Tables(0).Rows(0)("PrdID")
            CyID = dsOM.Tables("SAM_tPrdIRHdr").Rows(0)("CyID")
            IRtype = dsOM.Tables("SAM_tPrdIRHdr").Rows(0)("IRType")
            EffDt = dsOM.Tables("SAM_tPrdIRHdr").Rows(0)("EffDate")

            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strusrid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            ' strOperTag chooses the validation path below, and strLang picks the resource
            ' language for most messages.
            Dim strOperTag As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim strLang As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            struniqueid = strusrid & strMnuID & strCrtdDt
            StrRet = objdal.FnChkPrID(strunqid, PrdID)
            ' Any status other than "1" fails. The V025 text is filled with the PrdID caption from
            ' SAM_tPrdSPLRates. Execution continues either way, so later checks can append further
            ' messages.
            If Not StrRet(0) = "1" Then
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdSPLRates", "PrdID")
                strerrmsg1 = objthedll.FNReadResource("V025", strLang, "MSG")
                str = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", str, "")
                StrLclRet(1) = strerrmsg
                StrLclRet(0) = "0"
                strretval = "0"
            End If

            If strOperTag = "NC" Or strOperTag = "MC" Then

                ' The scan is skipped only when elements 0 and 1 are both "0" or both empty.
                ' Nothing compares equal to "" here. With a known product, element 0 is still
                ' "-1", so the scan runs. After a product failure, element 0 is "0" and the scan
                ' still runs unless strerrmsg is "0".
                If Not ((StrLclRet(1) = "0" And StrLclRet(0) = "0") Or (StrLclRet(1) = "" And StrLclRet(0) = "")) Then

                    Dim dsslab As New DataSet
                    ' The grid XML is kept raw for FuncIsValidslab and also loaded into dsdur,
                    ' whose first table is scanned.
                    Dim strdurctrl As String = dsOM.Tables("TBLCONTROL").Rows(0)("GrdIRDET_GrdXml")
                    Dim dsdur As New DataSet
                    dsdur = objthedll.FnXMLToDS(strdurctrl)
                    Dim DurSlabType As Object
                    Dim AmtSlabType As Object
                    Dim PerSlabType As Object
                    DurSlabType = dsOM.Tables("SAM_tPrdIRHdr").Rows(0)("DurSlabType")
                    AmtSlabType = dsOM.Tables("SAM_tPrdIRHdr").Rows(0)("AmtSlabType")
                    PerSlabType = dsOM.Tables("SAM_tPrdIRHdr").Rows(0)("PerSlabType")
                    Dim blnFilled As Boolean
                    Dim i As Integer
                    ' Each row must fill an ID column exactly when the matching header slab type
                    ' is non-empty, and blank or "0" counts as unfilled. The first mismatch sets
                    ' blnFilled and stops the scan. Example: a non-empty PerSlabType with a blank
                    ' PercSlabID fails, and so does an empty DurSlabType with DurSlabID "3". An
                    ' empty grid never sets blnFilled.
                    For i = 0 To dsdur.Tables(0).Rows.Count - 1
                        If DurSlabType <> "" Then
                            If Trim(dsdur.Tables(0).Rows(i)("DurSlabID")) = "" Or dsdur.Tables(0).Rows(i)("DurSlabID") = "0" Then
                                blnFilled = True
                                Exit For
                            End If
                        Else
                            If Not Trim(dsdur.Tables(0).Rows(i)("DurSlabID")) = "" And dsdur.Tables(0).Rows(i)("DurSlabID") <> "0" Then
                                blnFilled = True
                                Exit For
                            End If
                        End If

                        If AmtSlabType <> "" Then
                            If Trim(dsdur.Tables(0).Rows(i)("AmtSlabID")) = "" Or dsdur.Tables(0).Rows(i)("AmtSlabID") = "0" Then
                                blnFilled = True
                                Exit For
                            End If
                        Else
                            If Not Trim(dsdur.Tables(0).Rows(i)("AmtSlabID")) = "" And dsdur.Tables(0).Rows(i)("AmtSlabID") <> "0" Then
                                blnFilled = True
                                Exit For
                            End If
                        End If

                        If PerSlabType <> "" Then
                            If Trim(dsdur.Tables(0).Rows(i)("PercSlabID")) = "" Or dsdur.Tables(0).Rows(i)("PercSlabID") = "0" Then
                                blnFilled = True
                                Exit For
                            End If
                        Else
                            If Not Trim(dsdur.Tables(0).Rows(i)("PercSlabID")) = "" And dsdur.Tables(0).Rows(i)("PercSlabID") <> "0" Then
                                blnFilled = True
                                Exit For
                            End If
                        End If
                    Next i

                    If blnFilled = True Then
                        ' V108 is always read in en-US whatever strLang holds, under the category
                        ' "VALIDATIONS".
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V108", "VALIDATIONS", objthedll.FNReadResource("V108", "en-US", "MSG"), "")
                        StrLclRet(1) = strerrmsg
                        strretval = "0"
                    Else
                        ' Only a grid that passed the local scan reaches this check, which
                        ' receives the raw grid XML. A status of "1" means the returned XML lists
                        ' the failing entries, and strretval "0" then forces the final status to
                        ' "0".
                        StrRet = objdal.FuncIsValidslab(strunqid, strdurctrl)
                        If StrRet(0) = "1" Then
                            dsslab = objthedll.FnXMLToDS(StrRet(1))
                            Dim strmsg As String
                            Dim k As Integer
                            ' Each result row becomes one message. Its ERRORNO and CTRL are
                            ' resolved in en-US against SAM_tPrdChrgDetl captions, and its VALUE
                            ' is appended. The message is added under that row's ERRORNO. Example:
                            ' three rows append three messages.
                            For k = 0 To dsslab.Tables(0).Rows.Count - 1
                                strmsg = objxml.FnGetMsg(dsslab.Tables(0).Rows(k)("ERRORNO"), "en-US", dsslab.Tables(0).Rows(k)("CTRL"), "SAM_tPrdChrgDetl", _ScrXmlCaption)
                                strmsg = strmsg + " " + dsslab.Tables(0).Rows(k)("VALUE")
                                strerrmsg = objxml.FuncAppendMessage(strerrmsg, dsslab.Tables(0).Rows(k)("ERRORNO"), "VALIDATION", strmsg, "")
                            Next k
                            StrLclRet(1) = strerrmsg
                            strretval = "0"
                        End If
                    End If
                End If
            End If

            Dim dsRO As New DataSet
            If Not strOperTag = "MC" And Not strOperTag = "NC" Then
                ' Only the msg column of the first result row drives the branch below, and it
                ' overwrites the data layer's status in StrRet(0). This check runs even after a
                ' product failure, but strretval "0" still forces status "0".
                StrRet = objdal.FncheckKyFlds(strunqid, PrdID, CyID, IRtype, EffDt, strOperTag)
                dsRO = objthedll.FnXMLToDS(StrRet(1))
                StrRet(0) = dsRO.Tables(0).Rows(0)("msg")
                ' msg "-1" gives intretval -1 with V017. "0" gives intretval 0 with V004 naming the
                ' stored effective date. Any other value gives intretval 1 with V023.
                If StrRet(0) = "-1" Then
                    intretval = -1
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objthedll.FNReadResource("V017", strLang, "MSG"), "")
                    StrLclRet(1) = strerrmsg
                ElseIf StrRet(0) = "0" Then
                    ' The EffDate caption is joined to itself with "|" and passed as the parameter
                    ' list of V004. The stored EffDate from the result row is then appended.
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPrdSPLRates", "EffDate")
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam & "|" & StrMsgParam, objthedll.FNReadResource("V004", strLang, "MSG"))
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V004", "PROCESS", StrMsgParam + " : " + dsRO.Tables(0).Rows(0)("EffDate"), "")
                    StrLclRet(0) = "0"
                    StrLclRet(1) = strerrmsg
                    intretval = 0
                Else
                    StrMsgParam = "RECORD"
                    strerrmsg1 = objthedll.FNReadResource("V023", strLang, "MSG")
                    str = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", str, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    intretval = 1
                End If
            End If

            ' NC and MC skip the key check, so their intretval is fixed here. NC behaves like msg "-1"
            ' and MC like any other msg value.
            If strOperTag = "NC" Then
                intretval = -1
            End If
            If strOperTag = "MC" Then
                intretval = 1
            End If

            ' Status is "-1" when strretval is still "-1" (no product or slab failure) and intretval is
            ' -1. It is "1" for the same case with intretval 1, and "0" otherwise. Example: a clean MC
            ' returns "1", while an NC with an unknown product returns "0".
            If strretval = "-1" And intretval = -1 Then
                StrLclRet(0) = "-1"
            ElseIf strretval = "-1" And intretval = 1 Then
                StrLclRet(0) = "1"
            Else
                StrLclRet(0) = "0"
            End If
            Return StrLclRet
        Catch ex As Exception
            ' Rethrows the original exception with its stack trace. No local handling is done.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' FnRecValdtn passes this schema to the XML parse at its start.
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
    ''' Supplies the captions used to fill the V025 and V004 messages and the per-row slab messages.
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
