''' <summary>
''' Lookups for the slab screen. A slab is a Duration, Amount or Percentage range; its bounds
''' count as inside it.
''' </summary>
Public Class DAL_SlabInfo

    Private objWELNONO As New DAL_WELNONO.clsWELNONO

    ''' <summary>The slab id when it is stored, else "".</summary>
    Public Function FnChkSlabID(ByVal struniqueid As String, ByVal strSlabID As String) As String
        Return objWELNONO.FnGetValue("SELECT SlabID FROM SAM_tSlabInfo WHERE SlabID = @p0", strSlabID)
    End Function

    ''' <summary>
    ''' "" when the new amount or percentage range overlaps a stored slab of the type, else "-1"
    ''' (the callers send no duration). An amount upper limit of 0 leaves the slab open above
    ''' (the Nth amount).
    ''' </summary>
    Public Function FnChkSlabOverlapping(ByVal struniqueid As String, ByVal strSlabType As String,
            ByVal strYLow As String, ByVal strMLow As String, ByVal strDLow As String,
            ByVal strYHigh As String, ByVal strMHigh As String, ByVal strDHigh As String,
            ByVal strAmtLow As String, ByVal strAmtHigh As String, ByVal strPercLow As String, ByVal strPercHigh As String) As String
        Dim strSQL As String = "SELECT SlabID FROM SAM_tSlabInfo WHERE SlabType = @p0 AND "
        Dim dblLow, dblHigh As Double
        Select Case strSlabType
            Case "Amount"
                strSQL &= "(@p2 = 0 OR LowerLimitAmt <= @p2) AND (UpperLimitAmt = 0 OR @p1 <= UpperLimitAmt)"
                dblLow = CDbl(strAmtLow)
                dblHigh = CDbl(strAmtHigh)
            Case Else
                strSQL &= "LowerLimitPerc <= @p2 AND @p1 <= UpperLimitPerc"
                dblLow = CDbl(strPercLow)
                dblHigh = CDbl(strPercHigh)
        End Select
        Return If(objWELNONO.FnGetValue(strSQL, strSlabType, dblLow, dblHigh) = "", "-1", "")
    End Function

    ''' <summary>The id of the stored duration slab with exactly these bounds, "-1" when none.</summary>
    Public Function FnSAM_sChkSlabDuration(ByVal struniqueid As String, ByVal intYLow As Integer, ByVal intMLow As Integer, ByVal intDLow As Integer,
            ByVal intYHigh As Integer, ByVal intMHigh As Integer, ByVal intDHigh As Integer) As String
        Return FnSlabOrNone(objWELNONO.FnGetValue("SELECT SlabID FROM SAM_tSlabInfo WHERE SlabType = 'Duration' AND LowerLmtYrs = @p0 AND LowerLmtMns = @p1 " &
            "AND LowerLmtDays = @p2 AND UpperLmtYrs = @p3 AND UpperLmtMns = @p4 AND UpperLmtDays = @p5", intYLow, intMLow, intDLow, intYHigh, intMHigh, intDHigh))
    End Function

    ''' <summary>The id of the stored amount slab with exactly these bounds, "-1" when none.</summary>
    Public Function FnSAM_sChkSlabAmount(ByVal struniqueid As String, ByVal dblLow As Double, ByVal dblHigh As Double) As String
        Return FnSlabOrNone(objWELNONO.FnGetValue("SELECT SlabID FROM SAM_tSlabInfo WHERE SlabType = 'Amount' AND LowerLimitAmt = @p0 AND UpperLimitAmt = @p1", dblLow, dblHigh))
    End Function

    ''' <summary>The id of the stored percentage slab with exactly these bounds, "-1" when none.</summary>
    Public Function FnSAM_sChkSlabPercentage(ByVal struniqueid As String, ByVal dblLow As Double, ByVal dblHigh As Double) As String
        Return FnSlabOrNone(objWELNONO.FnGetValue("SELECT SlabID FROM SAM_tSlabInfo WHERE SlabType = 'Percentage' AND LowerLimitPerc = @p0 AND UpperLimitPerc = @p1", dblLow, dblHigh))
    End Function

    Private Function FnSlabOrNone(ByVal strSlabID As String) As String
        Return If(strSlabID = "", "-1", strSlabID)
    End Function

End Class
