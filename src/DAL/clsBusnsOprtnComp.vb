''' <summary>
''' Builds the pieces of a business operation from its business XML.
''' </summary>
Public Class clsBusnsOprtnComp

    Private objWELNONO As New DAL_WELNONO.clsWELNONO
    Private objTTDev As New WELNONOFRW.FRW.TTDeveloper.StrManip

    ''' <summary>
    ''' The header: one row holding the fields strKeyList names (comma separated), taken from the first
    ''' row of the business XML's first table, under that table's name. A field the business XML lacks
    ''' is empty; a lacking or empty BrID is the operating branch. The last three arguments are not used.
    ''' </summary>
    Public Function FnGenHdrDetails(ByVal struniqueid As String, ByVal strBsnsXML As String, ByVal strKeyList As String, ByVal strOprBrID As String,
                                    ByVal strArg1 As String, ByVal strArg2 As String, ByVal strArg3 As String) As String
        Dim dsBsns As DataSet = objTTDev.FnXMLToDS(strBsnsXML)
        Dim rowBsns As DataRow = dsBsns.Tables(0).Rows(0)
        Dim dtHdr As New DataTable(dsBsns.Tables(0).TableName)
        Dim rowHdr As DataRow = dtHdr.NewRow()
        For Each strKey As String In strKeyList.Split(","c)
            dtHdr.Columns.Add(strKey)
            rowHdr(strKey) = If(rowBsns.Table.Columns.Contains(strKey) AndAlso Not IsDBNull(rowBsns(strKey)), CStr(rowBsns(strKey)), "")
        Next
        If dtHdr.Columns.Contains("BrID") AndAlso CStr(rowHdr("BrID")) = "" Then rowHdr("BrID") = strOprBrID
        dtHdr.Rows.Add(rowHdr)
        Return objWELNONO.FnToXML(dtHdr)
    End Function

End Class
