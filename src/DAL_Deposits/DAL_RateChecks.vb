Namespace DAL_Deposits
    ''' <summary>
    ''' Checks the rate and charge screens share: the product, the slab grid, and the rate stored
    ''' for a key by effective date. DAL_IntRateDetl, DAL_FRWIntRateDetl, DAL_SplRateDetl and
    ''' DAL_ProdCharges inherit them.
    ''' </summary>
    Public MustInherit Class DAL_RateChecks

        Protected objWELNONO As New DAL_WELNONO.clsWELNONO
        Private objTTDev As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBLVldn As New clsBLBusnValidation

        ' The grid's slab id columns and the slab type each must name.
        Private Shared ReadOnly arrSlabCols(,) As String = {{"DurSlabID", "Duration"}, {"AmtSlabID", "Amount"}, {"PercSlabID", "Percentage"}}

        ''' <summary>(0) "1" when the product exists, else "0".</summary>
        Public Function FnChkPrID(ByVal struniqueid As String, ByVal strPrdID As String) As String()
            Return New String() {If(objBLVldn.Fn_sSelProductName(struniqueid, strPrdID) <> "", "1", "0"), ""}
        End Function

        ''' <summary>
        ''' Checks the grid's rows in turn: a filled slab id (not blank, not "0") must be a stored
        ''' slab of its column's type. (0) "1" and (1) one error row (V025, the column, the id) an
        ''' unknown id; (0) "-1" when every id is known.
        ''' </summary>
        Public Function FuncIsValidslab(ByVal struniqueid As String, ByVal strGridXml As String) As String()
            Dim dtErr As DataTable = objWELNONO.FnNewErrTable()
            Dim dsGrid As DataSet = objTTDev.FnXMLToDS(strGridXml)
            If dsGrid.Tables.Count = 0 Then Return New String() {"-1", ""}
            Dim setSeen As New HashSet(Of String)
            For Each row As DataRow In dsGrid.Tables(0).Rows
                For intCol As Integer = 0 To arrSlabCols.GetLength(0) - 1
                    Dim strCol As String = arrSlabCols(intCol, 0)
                    If Not dsGrid.Tables(0).Columns.Contains(strCol) OrElse IsDBNull(row(strCol)) Then Continue For
                    Dim strSlabID As String = Trim(row(strCol))
                    If strSlabID = "" Or strSlabID = "0" Or Not setSeen.Add(strCol & "|" & strSlabID) Then Continue For
                    If objWELNONO.FnGetValue("SELECT 1 FROM SAM_tSlabInfo WHERE SlabID = @p0 AND SlabType = @p1", strSlabID, arrSlabCols(intCol, 1)) = "" Then
                        dtErr.Rows.Add("V025", strCol, strSlabID)
                    End If
                Next
            Next
            Return objWELNONO.FnAnswer(dtErr, "1", "-1")
        End Function

        ''' <summary>
        ''' The rates stored in strTable for the key (strKeyCols, comma separated, with their values
        ''' in order) from the effective date on, as one row of msg and EffDate: msg "1" when one is
        ''' stored at that date, "0" when only later ones are (EffDate the latest), "-1" when none.
        ''' </summary>
        Protected Function FnChkEffDate(ByVal strTable As String, ByVal strKeyCols As String, ByVal strEffDt As String, ByVal ParamArray arrKeys() As Object) As String()
            Dim arrCols() As String = strKeyCols.Split(","c)
            Dim strWhere As String = ""
            For intCnt As Integer = 0 To arrCols.Length - 1
                strWhere &= " AND " & arrCols(intCnt) & " = @p" & (intCnt + 1)
            Next
            Dim lstParams As New List(Of Object) From {objWELNONO.FnToISODate(strEffDt)}
            lstParams.AddRange(arrKeys)
            Dim dt As DataTable = objWELNONO.FnGetTable(strTable, "SELECT CASE WHEN SUM(EffDate = @p0) > 0 THEN '1' WHEN COUNT(*) > 0 THEN '0' ELSE '-1' END AS msg, " &
                "IFNULL(strftime('%d/%m/%Y', MAX(EffDate)), '') AS EffDate FROM " & strTable & " WHERE EffDate >= @p0" & strWhere, lstParams.ToArray())
            Return New String() {dt.Rows(0)("msg"), objWELNONO.FnToXML(dt)}
        End Function

    End Class
End Namespace
