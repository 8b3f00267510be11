' Validates a deposit instalment ledger request in two stages. FnKeyFieldValdtion parses the
' request, builds header rows from the business XML in TBLCONTROL, and checks branch, product and
' account, appending V012, V009 or V015. FnRecordValdtion checks the maturity date against today.
' Both keep parsed data, messages and results in instance fields, and FnBuildHdrXML reads the
' DataSet loaded by FnKeyFieldValdtion, so it must run after that parse. Each returns "0" in the
' first element when a check failed and "-1" otherwise, with the rebuilt XML in the second.
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace DEPOSITS_BL
Public Class BL_DepInstLdgr

    Dim IntResult As Integer
    ''' <summary>
    ''' strLang is fixed at "en-US" and never read from the request, so resource messages in this
    ''' class always come in that language.
    ''' </summary>
    Dim strMnuID, strOPRTN, strBusnDt As String, StrRet(2), StrLclRet(2), StrErrMsg As String, XMLSchema As String, strBsnsXML As String, strLang As String = "en-US"
    Dim dsHdrDet, dsDep As DataSet, colParam As Collection, ColnEntVar() As Collection
    Dim inti As Integer
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    ''' <summary>
    ''' Maturity dates are parsed with this hi-IN culture rather than the thread culture, so their
    ''' day and month order follows that culture.
    ''' </summary>
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal strXmlSchema As String)
            XMLSchema = strXmlSchema
        End Set
    End Property

    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try

            ' Resets the shared results so values from an earlier call on the same instance do not
            ' carry into this one.
            IntResult = -1 : StrLclRet(0) = "-1" : dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            ' BOXML carries the business XML from which the header rows are generated.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

            dsHdrDet = New DataSet : dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' The loop runs once per header row, and each pass reads the BrID, PrdID and AcctID of
            ' the first row.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                ' An empty branch name marks failure; V012 is sent as a PROCESS message, while the
                ' product and account checks send VALIDATION messages.
                If objBLVldn.Fn_sSelBrName(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(0).Item("BrID"))) = "" Then StrLclRet(0) = "0"
                If Not StrLclRet(0) = "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "PROCESS", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                ' This line sets StrLclRet(0) both ways, so this check's outcome does not depend
                ' on the branch check. For example, a known branch with an unknown product adds
                ' V009 and sets IntResult to 0.
                If objBLVldn.Fn_sSelProductName(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(0).Item("PrdID"))) = "" Then StrLclRet(0) = "0" Else StrLclRet(0) = "-1"
                If Not StrLclRet(0) = "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If

                ' The account is looked up under its branch and product together; an empty result
                ' adds V015.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(0).Item("BrID")), CStr(dsHdrDet.Tables(0).Rows(0).Item("PrdID")), CStr(dsHdrDet.Tables(0).Rows(0).Item("AcctID"))) = "" Then StrLclRet(0) = "0" Else StrLclRet(0) = "-1"
                If Not StrLclRet(0) = "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next


            ' IntResult stays -1 unless a check failed in some pass, in which case it is 0.
            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1" : dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            '*Read the important input parameters from the Collection
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            ' Only requests with no menu id get the maturity check; for DM14 nothing is checked
            ' and the result stays -1.
            If strMnuID = "" Then
                '* ======================================================================================
                '*       Check the Maturity Date against today's date.
                '*          If today is later than the Maturity Date
                '*                      IntResult = 0
                '* ======================================================================================
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' The comparison is strict, so a maturity date of today passes and only an
                    ' earlier date fails; an empty MatDt skips parsing entirely.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt"), Cinfo) < Date.Today Then StrLclRet(0) = "0"
                End If
                If StrLclRet(0) = "0" Then IntResult = 0
                '* ======================================================================================

            ElseIf strMnuID = "DM14" Then
            End If

            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw

        End Try
    End Function


    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try

            Dim HdrKeyList As String = "BrID,PrdID,AcctID", intHDRCnt As Integer
            ' CInt throws when HdrCnt is empty or not numeric, and the rethrow then aborts the
            ' key-field validation.
            intHDRCnt = CInt(dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt"))
            ' FnGenHdrDetails output is keyed by BrID, PrdID and AcctID, and FnXMLToDS turns it
            ' into the DataSet whose first table the caller loops over.
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, HdrKeyList, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
End Namespace
