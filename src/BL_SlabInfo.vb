' Validates one slab record, taken from the first row of the SAM_tSlabInfo table in the incoming
' XML, according to its SlabType of Duration, Amount or Percentage. Each public function unpacks
' the XML into dsOM and ColnEntVar with FuncGetXMLString and reads the user language and operation
' tag from the entity collection. It then runs local range checks, DAL lookups or both, and
' appends coded, localised messages to StrErrMsg. It returns StrLclRet, where element 0 is "0"
' when any check failed and "-1" otherwise, and element 1 holds the XML rebuilt from the dataset,
' entity values and messages. The dataset, entity collection, message string and result array are
' instance fields reused by every call, so one instance should serve one call at a time.
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.WELNONOGEN

Public Class BL_SlabInfo
    ''' <summary>
    ''' dsOM is replaced with a new DataSet at the start of each validation call, then filled from
    ''' the request XML and written back into the returned XML.
    ''' </summary>
    Dim dsOM, DsRes As DataSet
    ''' <summary>
    ''' ColnEntVar is filled by FuncGetXMLString and carries the request's entity values, such as
    ''' evUsrBrwLang, evOprtnTag and evTaskName. It is read and changed in place by the validations.
    ''' </summary>
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' This default is overwritten at the start of every validation call with the request's
    ''' evUsrBrwLang value, which selects the language for the message resources.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim XMLSchema, StrErrMsg, strBusnDt As String
    ''' <summary>
    ''' Only elements 0 and 1 of StrLclRet are used. Each call returns this same array object, so a
    ''' later call on the same instance overwrites a result the caller may still hold.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' Every FnReadCaption call in this class reads this schema. It is assigned only through the
    ''' ScrXmlCaption property.
    ''' </summary>
    Dim ScrCaptnSchema As String
    Dim objDAL As New DAL_SlabInfo
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsDALBusnValidation
    Dim objTTDepr As New StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New CBS_Config
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objTxn As New DAComCon
#Region "Checkfieldvalidation"
    ''' <summary>
    ''' Asks the DAL, through FnChkSlabID, about the SlabID in the request. An empty reply marks the
    ''' call failed and appends a V002 message built from the SlabID caption.
    ''' </summary>
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try

            ' The status starts at "-1" and is moved to "0" by any failing check, so "-1" at the
            ' end means every check passed.
            StrLclRet(0) = "-1"
            dsOM = New DataSet

            ' This must run first, because the dataset, the entity collection and the message
            ' string used below are all filled here.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")

            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strCaption, strOprn, strSlabID As String

            strOprn = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            ' Only row 0 is read. A missing table, an empty table or a null SlabID raises an
            ' exception, which is rethrown to the caller.
            strSlabID = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            Dim SlabID1 As String
            SlabID1 = objDAL.FnChkSlabID(strUnqID, strSlabID)
            ' An empty string from FnChkSlabID is the only reply treated as a failure here. Any
            ' other value leaves the status at "-1".
            If SlabID1 = "" Then
                StrLclRet(0) = "0"
                strCaption = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "SlabID")
                strCaption = clsXMLMessage.FnAssgnMsgParam(strCaption, objTTDepr.FNReadResource("V002", strLang, "MSG"))
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "PROCESS", strCaption, "")
                StrLclRet(1) = StrErrMsg
            End If
            ' Leaves element 0 as "0" when a check failed and "-1" otherwise.
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            ' Element 1 always ends up as the rebuilt XML, including the appended messages,
            ' whatever was stored in it earlier in the call.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet

        Catch ex As Exception
            ' A plain Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function
#End Region
#Region "Validations"
    ''' <summary>
    ''' Runs the record checks for each slab type, mixing local bound checks with DAL lookups. Each
    ''' check that fails appends its own message, so a single call can report several errors. A
    ''' SlabType other than the three handled leaves the status at "-1".
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try

            StrLclRet(0) = "-1"
            dsOM = New DataSet

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")

            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strQry, strCaption, strOprn, strSlabID, strSlabType As String
            Dim SlabId, SlabId1, Reslt1 As String

            strOprn = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strSlabID = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
            ' The three type names are compared as exact strings, so only these spellings select a
            ' branch.
            If strSlabType = "Duration" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                Dim YLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtYrs"))
                Dim YHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtYrs"))
                Dim MLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtMns"))
                Dim MHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtMns"))
                Dim DHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtDays"))
                Dim DLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtDays"))
                ' The duration bounds are passed to the DAL as separate year, month and day parts,
                ' lower then upper. Any reply other than "-1" counts as a conflict and adds V026.
                SlabId1 = objDAL.FnSAM_sChkSlabDuration(strUnqID, YLowLimit, MLowLimit, DLowLimit, YHghLimit, MHghLimit, DHghLimit)
                If SlabId1 <> "-1" Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                End If
            ElseIf strSlabType = "Amount" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                ' LowLimit is read from the UpperLimitAmt column and HghLimit from LowerLimitAmt.
                ' The comparisons and DAL calls below depend on this mapping.
                Dim LowLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLimitAmt"))
                Dim HghLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLimitAmt"))
                ' With UpperLimitAmt 5000 and LowerLimitAmt 10000, 5000 <= 10000 holds and the
                ' values are not both zero, so V004 is appended under BRExceptions. Both at 0 is
                ' exempt. The two captions are joined with "|" before being merged into the
                ' resource text.
                If LowLimit <= HghLimit And (LowLimit <> 0 Or HghLimit <> 0) Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "UpperLimitAmt") & "|" & clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitAmt") & " If Upperlimit Amount=0 Then it is Nth Amount"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "BRExceptions", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                End If
                ' A negative LowerLimitAmt adds a separate V004, with "Zero" as the second
                ' parameter. This can stack with the message above.
                If HghLimit < 0 Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitAmt") & "|" & "Zero"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "BRExceptions", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                End If
                ' The overlap lookup runs only for the "NC" operation tag. The amount bounds go in
                ' the ninth and tenth positions as strings, lower then upper, and an empty reply
                ' adds V026.
                If strOprn = "NC" Then
                    SlabId1 = objDAL.FnChkSlabOverlapping(strUnqID, strSlabType, "", "", "", "", "", "", CStr(HghLimit), CStr(LowLimit), "", "")
                    If SlabId1 = "" Then
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                        objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                    End If
                End If
                ' The bounds go to the DAL as entered, fractions and large amounts alike.
                SlabId1 = objDAL.FnSAM_sChkSlabAmount(strUnqID, HghLimit, LowLimit)
                ' This DAL check runs for every operation tag, whatever the earlier checks found,
                ' so one call can append V026 twice.
                If SlabId1 <> "-1" Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                End If
            ElseIf strSlabType = "Percentage" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                ' As with amounts, LowLimit comes from UpperLimitPerc and HghLimit from
                ' LowerLimitPerc.
                Dim LowLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLimitPerc"))
                Dim HghLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLimitPerc"))
                If LowLimit <= HghLimit And (LowLimit <> 0 Or HghLimit <> 0) Then
                    StrLclRet(0) = "0"
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "UpperLimitPerc") & "|" & clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitPerc")
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "Validation", Reslt1, "")
                End If
                If HghLimit < 0 Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitPerc") & "|" & "Zero"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "Validation", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                End If
                ' The cap compares against 99.999, so an upper percentage of 100 is flagged with
                ' V006 while 99.999 passes. The parameter string ends with a trailing "|".
                If LowLimit > 99.999 Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "UpperLimitPerc") & "|" & "100" & "|"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V006", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V006", "Validation", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                End If
                If strOprn = "NC" Then
                    ' Percentage bounds take the eleventh and twelfth positions of the overlap
                    ' lookup, leaving the amount positions empty.
                    SlabId1 = objDAL.FnChkSlabOverlapping(strUnqID, strSlabType, "", "", "", "", "", "", "", "", CStr(HghLimit), CStr(LowLimit))
                    If SlabId1 = "" Then
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                        objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                    End If
                End If
                ' The bounds go to the DAL as entered, fractions included.
                SlabId1 = objDAL.FnSAM_sChkSlabPercentage(strUnqID, HghLimit, LowLimit)
                If SlabId1 <> "-1" Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                End If
            End If

            ' Gives the same final status rule as the other validations: "0" if any check failed,
            ' "-1" otherwise.
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks only that each slab's lower bound lies below its upper bound, using the values in the
    ''' request. No DAL call is made here, and every failure uses the V008 message.
    ''' </summary>
    Public Function FnSlabValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try

            StrLclRet(0) = "-1"

            dsOM = New DataSet

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")

            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strOprn, strSlabID, strSlabType As String
            strOprn = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")



            strSlabID = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))

            If strSlabType = "Duration" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                Dim YLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtYrs"))
                Dim YHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtYrs"))
                Dim MLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtMns"))
                Dim MHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtMns"))
                Dim DHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtDays"))
                Dim DLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtDays"))
                ' The lower bound must be strictly below the upper bound, years first, then months
                ' when the years are equal, then days. For example, 1 year to 2 years with 0 months
                ' and 0 days passes. An all-zero duration fails on the days line, with one V008.
                If YLowLimit > YHghLimit Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V008", "Validation", objTTDepr.FNReadResource("V008", strLang, "MSG"), "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                End If
                ' When the years are equal, the months decide. For example, 2 years 5 months to 2
                ' years 3 months fails here.
                If YLowLimit = YHghLimit And MLowLimit > MHghLimit Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V008", "Validation", objTTDepr.FNReadResource("V008", strLang, "MSG"), "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                End If
                ' Days are compared with >=, so equal lower and upper durations fail. For example,
                ' 2y 3m 10d to 2y 3m 10d adds V008.
                If YLowLimit = YHghLimit And MLowLimit = MHghLimit And DLowLimit >= DHghLimit Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V008", "Validation", objTTDepr.FNReadResource("V008", strLang, "MSG"), "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                End If

            ElseIf strSlabType = "Amount" Then
                ' As in FnRecordValdtion, the bounds are compared as entered, so an upper limit
                ' of 10.4 with a lower limit of 10.2 passes. There is no both-zero exemption
                ' here, so upper 0 with lower 0 is flagged.
                Dim LowLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLimitAmt"))
                Dim HghLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLimitAmt"))
                If LowLimit <= HghLimit Then

                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V008", "Validation", objTTDepr.FNReadResource("V008", strLang, "MSG"), "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                End If
            ElseIf strSlabType = "Percentage" Then
                Dim LowLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLimitPerc"))
                Dim HghLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLimitPerc"))
                ' Upper 50 with lower 50 fails, because 50 <= 50. Unlike FnRecordValdtion, this
                ' method has no 99.999 cap and no negative check for percentages.
                If LowLimit <= HghLimit Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V008", "Validation", objTTDepr.FNReadResource("V008", strLang, "MSG"), "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                End If
            End If

            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "RecordAmountvalidation"
    ''' <summary>
    ''' Follows FnRecordValdtion, except that the Amount branch skips the upper-versus-lower
    ''' comparison. Amounts get only the negative-lower check, the NC overlap lookup and the DAL
    ''' amount check. The Duration and Percentage branches run the same checks as in
    ''' FnRecordValdtion.
    ''' </summary>
    Public Function FnRecordAmtValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try

            StrLclRet(0) = "-1"
            dsOM = New DataSet

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")

            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strQry, strCaption, strOprn, strSlabID, strSlabType As String
            Dim SlabId, SlabId1, Reslt1 As String

            strOprn = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strSlabID = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
            If strSlabType = "Duration" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                Dim YLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtYrs"))
                Dim YHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtYrs"))
                Dim MLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtMns"))
                Dim MHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtMns"))
                Dim DHghLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLmtDays"))
                Dim DLowLimit As Integer = CInt(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLmtDays"))
                SlabId1 = objDAL.FnSAM_sChkSlabDuration(strUnqID, YLowLimit, MLowLimit, DLowLimit, YHghLimit, MHghLimit, DHghLimit)
                If SlabId1 <> "-1" Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                End If
            ElseIf strSlabType = "Amount" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                Dim LowLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLimitAmt"))
                Dim HghLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLimitAmt"))

                ' A negative LowerLimitAmt, such as -1, is flagged. Upper 100 with lower 500
                ' passes this method's local checks.
                If HghLimit < 0 Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitAmt") & "|" & "Zero"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "BRExceptions", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                End If
                ' As in FnRecordValdtion, only the "NC" tag triggers the overlap lookup, and an
                ' empty reply is the failing case.
                If strOprn = "NC" Then
                    SlabId1 = objDAL.FnChkSlabOverlapping(strUnqID, strSlabType, "", "", "", "", "", "", CStr(HghLimit), CStr(LowLimit), "", "")
                    If SlabId1 = "" Then
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                        objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                    End If
                End If
                ' The DAL amount check runs for every operation tag. Any reply other than "-1"
                ' adds V026.
                SlabId1 = objDAL.FnSAM_sChkSlabAmount(strUnqID, HghLimit, LowLimit)
                If SlabId1 <> "-1" Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                End If
            ElseIf strSlabType = "Percentage" Then
                strSlabType = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabType"))
                Dim LowLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("UpperLimitPerc"))
                Dim HghLimit As Double = CDbl(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("LowerLimitPerc"))
                ' Both percentage limits at 0 are exempt from this check. Upper 10 with lower 20
                ' is flagged with V004.
                If LowLimit <= HghLimit And (LowLimit <> 0 Or HghLimit <> 0) Then
                    StrLclRet(0) = "0"
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "UpperLimitPerc") & "|" & clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitPerc")
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "Validation", Reslt1, "")
                End If
                If HghLimit < 0 Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "LowerLimitPerc") & "|" & "Zero"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V004", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V004", "Validation", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                End If
                ' The same 99.999 cap applies as in FnRecordValdtion, so 100 is rejected with
                ' V006.
                If LowLimit > 99.999 Then
                    StrLclRet(0) = "0"
                    Reslt1 = clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "UpperLimitPerc") & "|" & "100" & "|"
                    Reslt1 = clsXMLMessage.FnAssgnMsgParam(Reslt1, objTTDepr.FNReadResource("V006", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V006", "Validation", Reslt1, "")
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                End If
                If strOprn = "NC" Then
                    SlabId1 = objDAL.FnChkSlabOverlapping(strUnqID, strSlabType, "", "", "", "", "", "", "", "", CStr(HghLimit), CStr(LowLimit))
                    If SlabId1 = "" Then
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                        objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                    End If
                End If
                ' The percentage DAL check runs after every local check, even when those checks
                ' have already failed.
                SlabId1 = objDAL.FnSAM_sChkSlabPercentage(strUnqID, HghLimit, LowLimit)
                If SlabId1 <> "-1" Then
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V026", "Validation", objTTDepr.FNReadResource("V026", strLang, "MSG"), "")
                End If
            End If

            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "PropertyXML"
    ''' <summary>
    ''' Exposes ScrCaptnSchema, the caption schema that every FnReadCaption call reads when building
    ''' messages. Set it before running validations that build captioned messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String


        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the schema in _ScrXmlSchema and returns it unchanged.
    ''' </summary>
    Public Property ScrXmlSchema() As String


        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
#End Region

End Class
