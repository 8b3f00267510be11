''' <summary>
''' Tests the validation methods of BL_SlabInfo by building slab request strings and checking the
''' message codes and task name each method returns. Slab lays out the slab fields for the given
''' type, then wraps them with Tbl and Req under an operation mode. Check asserts both the messages
''' and the evTaskName read from the reply XML. The theories feed one set of inputs to one or both
''' record methods, so the same expectations apply to each.
''' </summary>
Public Class SlabTests

    ' A slab row: bounds "y/m/d" for a Duration, else the amounts or percentages.
    Private Function Slab(ByVal strOp As String, ByVal strType As String, ByVal strLow As String, ByVal strHigh As String, Optional ByVal strID As String = "890") As String
        Dim lstF As New List(Of String) From {"SlabID=" & strID, "SlabType=" & strType}
        If strType = "Duration" Then
            ' Each bound is split on "/" into years, months and days, so "1/6/15" gives 1, 6 and
            ' 15; a bound with fewer than three parts fails at index 2.
            Dim arrL = strLow.Split("/"c), arrH = strHigh.Split("/"c)
            lstF.AddRange({"LowerLmtYrs=" & arrL(0), "LowerLmtMns=" & arrL(1), "LowerLmtDays=" & arrL(2), "UpperLmtYrs=" & arrH(0), "UpperLmtMns=" & arrH(1), "UpperLmtDays=" & arrH(2)})
        Else
            ' Any type other than "Amount", Percentage included, gets the Perc columns.
            Dim strCol As String = If(strType = "Amount", "Amt", "Perc")
            lstF.AddRange({"LowerLimit" & strCol & "=" & strLow, "UpperLimit" & strCol & "=" & strHigh})
        End If
        ' The slab ID defaults to 890 unless a test passes another.
        Return Req(strOp, Tbl("SAM_tSlabInfo", lstF.ToArray()))
    End Function

    Private Sub Check(ByVal r As String(), ByVal strMsgs As String, Optional ByVal strTask As String = "")
        AssertAnswer(strMsgs, r)
        ' The second element of the result must parse as XML with ENTITY/evTaskName; the default
        ' "" expects an empty task name.
        Assert.Equal(strTask, XElement.Parse(r(1)).Element("ENTITY").Element("evTaskName").Value)
    End Sub

    <Fact>
    Sub KeyFieldPassesStoredSlab()
        ' ID 802 in mode M with an empty message string expects no messages.
        Check(New BL_SlabInfo().FnKeyFiledValdtion("s1", Slab("M", "Amount", "1", "2", "802")), "")
    End Sub

    <Fact>
    Sub SlabValidationPassesOrderedBounds()
        Check(New BL_SlabInfo().FnSlabValdtion("s1", Slab("NC", "Duration", "0/0/1", "1/6/15")), "")
    End Sub

    <Fact>
    Sub RecordValidationPassesNewSlab()
        Check(New BL_SlabInfo().FnRecordValdtion("s1", Slab("NC", "Duration", "0/0/9", "1/8/28")), "")
    End Sub

    <Fact>
    Sub RecordAmtValidationPassesNewSlab()
        Check(New BL_SlabInfo().FnRecordAmtValdtion("s1", Slab("NC", "Duration", "0/0/9", "1/8/28")), "")
    End Sub

    <Fact>
    Sub UnknownSlabIsNotValid()
        ' Same request as the passing key test but with ID 899, which expects V002.
        Check(New BL_SlabInfo().FnKeyFiledValdtion("s1", Slab("M", "Amount", "1", "2", "899")), "V002")
    End Sub

    ' The lower bound must be below the upper bound: a duration by years, then months, then days.
    <Theory>
    <InlineData("Duration", "0/0/0", "0/0/0", "V008", "show duration")>
    <InlineData("Duration", "1/0/0", "2/0/0", "", "")>
    <InlineData("Amount", "10.2", "10.4", "", "")>
    <InlineData("Amount", "500", "500", "V008", "Show Amount")>
    <InlineData("Percentage", "20", "10", "V008", "Show percentage")>
    Sub SlabBoundsInOrder(ByVal strType As String, ByVal strLow As String, ByVal strHigh As String, ByVal strMsgs As String, ByVal strTask As String)
        ' Only the type and bounds vary; mode NC and ID 890 stay fixed, and the task text is
        ' compared with its exact casing.
        Check(New BL_SlabInfo().FnSlabValdtion("s1", Slab("NC", strType, strLow, strHigh)), strMsgs, strTask)
    End Sub

    ' Against the stored slabs (TestData.sql): bounds count as inside a slab, 803 has no upper
    ' amount; NC alone looks for overlap, every mode for equal bounds.
    <Theory>
    <InlineData("M", "Duration", "0/0/8", "1/8/28", "V026", "")>
    <InlineData("NC", "Amount", "8899", "8950", "V026", "Show Amount")>
    <InlineData("NC", "Amount", "8900", "8950", "", "")>
    <InlineData("NC", "Amount", "8700000", "8800000", "V026", "Show Amount")>
    <InlineData("NC", "Amount", "8800", "8899", "V026 V026", "Show Amount")>
    <InlineData("M", "Amount", "8800", "8899", "V026", "")>
    <InlineData("NC", "Percentage", "5", "8", "V026", "Show percentage")>
    <InlineData("M", "Amount", "-5", "100", "V004", "Show Amount")>
    <InlineData("M", "Amount", "3000000000", "4000000000", "", "")>
    <InlineData("M", "Percentage", "8.4", "17.6", "", "")>
    <InlineData("M", "Percentage", "90", "120", "V006", "Show percentage")>
    Sub RecordRulesOfBothMethods(ByVal strOp As String, ByVal strType As String, ByVal strLow As String, ByVal strHigh As String, ByVal strMsgs As String, ByVal strTask As String)
        ' One expected pair is checked against both record methods, so they must agree on every
        ' row.
        Check(New BL_SlabInfo().FnRecordValdtion("s1", Slab(strOp, strType, strLow, strHigh)), strMsgs, strTask)
        Check(New BL_SlabInfo().FnRecordAmtValdtion("s1", Slab(strOp, strType, strLow, strHigh)), strMsgs, strTask)
    End Sub

    ' Only FnRecordValdtion wants the upper amount above the lower, so only the other takes an
    ' open upper amount (0), which overlaps 803.
    <Theory>
    <InlineData("100", "50", "V004", "")>
    <InlineData("8900", "0", "V004 V026", "V026")>
    Sub AmountOrderOnlyInRecordValidation(ByVal strLow As String, ByVal strHigh As String, ByVal strRecMsgs As String, ByVal strAmtMsgs As String)
        ' For 8900 to 0, this method adds V004 for the upper amount being below the lower, ahead
        ' of V026.
        Check(New BL_SlabInfo().FnRecordValdtion("s1", Slab("NC", "Amount", strLow, strHigh)), strRecMsgs, "Show Amount")
        ' A task name is expected only when this method returns messages.
        Check(New BL_SlabInfo().FnRecordAmtValdtion("s1", Slab("NC", "Amount", strLow, strHigh)), strAmtMsgs, If(strAmtMsgs = "", "", "Show Amount"))
    End Sub

End Class
