' Checks the key fields of a screen request against the data layer and reports failures as
' localised messages. The request XML is parsed with the screen schema into an envelope collection
' and a DataSet. BrID and InvType come from the first table, and AcctId, ReceiptNo and ChqNo come
' from the named tables. The operation tag chooses which record check runs. ScrXmlSchema and
' ScrXmlCaption must be set before FnKeyvaldtn is called, because parsing and caption lookup read
' them.
Imports WELNONO.DEPOSITS_DAL
Imports System
Imports System.Data
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOGEN
Imports System.Data.SqlTypes
Imports for_report = WELNONO.DEPOSITS_DAL.DAL_CertCancel
Imports System.Globalization

Public Class BL_CertCancel

    Dim objbanksys As New DAL_WELNONO.clsWELNONO
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Dim objdal As New DAL_CertCancel
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As New FRW.TTDeveloper.StrManip

    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader

    Dim colResult() As Collection
    Dim colParam As Collection

    Dim lngRows, lngCols, lngloop As Long
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Private _XMLSchema As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim stracctid As String
    Dim strMnuID As String
    Dim strrec As String
    Dim mode As String
    Dim strLang As String
    Dim strBusnDt As String
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strerrmsg1 As String
    Dim StrMsg As String
    Dim StrMsgParam As String
    Dim Strappend As String
    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim GDate As Date
    Dim GDDate As Date

    ''' <summary>
    ''' Elements 0 and 1 of the returned array are used: a status and a message or reply XML. Status
    ''' "0" means at least one check failed, and "-1" means every check passed. For M and V, a
    ''' passing request gets the data layer's own array back. strvalresult(0) is only a failure
    ''' flag: it stays Nothing until some check sets it to "0".
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim strvalresult() As String = New String(2) {}
            Dim strerror() As String = New String(2) {}
            Dim objds As New DataSet
            Dim BrID As String
            Dim InvType As String
            Dim AcctId As String
            Dim ReceiptNo As String
            Dim ChqNo As String
            objxml.FuncGetXMLString(strxml, colResult, objds, strerrmsg, _ScrXmlSchema)

            strscreen = objWELNONOGEN.FnRtnEntColValue(colResult, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrId")
            mode = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colResult, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colResult, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colResult, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colResult, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colResult, "evOprtnTag")
            StrtblNm = "DEP_tInstrCancDetl"
            ' Tables(0) is whichever table the parse puts first. Each table read here needs a
            ' first row, or the row lookup throws and the Catch rethrows it.
            BrID = CStr(objds.Tables(0).Rows(0).Item("BrID"))
            InvType = CStr(objds.Tables(0).Rows(0).Item("InvType"))
            AcctId = CStr(objds.Tables("TBLCONTROL").Rows(0).Item("AcctId"))
            ReceiptNo = CStr(objds.Tables("DEP_tInstrCancDetl").Rows(0).Item("ReceiptNo"))
            ChqNo = CStr(objds.Tables("TBLCONTROL").Rows(0).Item("ChqNo"))

            Dim brname As String
            brname = objdal.Fn_sSelBrName(struniqueid, BrID)

            ' An empty branch name counts as an unknown branch. The V002 text is filled with the
            ' BrID caption from the caption schema.
            If brname = "" Then

                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "BrID")
                strerrmsg1 = (objttdev.FNReadResource("V002", strLang, "MSG"))
                Strappend = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Strappend, "")
                strerror(1) = strerrmsg
                strvalresult(0) = "0"
            End If
            ' For N the DAL array replaces strerror, so an earlier branch message reaches the
            ' reply only through strerrmsg. A non-numeric status makes CDbl throw.
            If strOPRTN = "N" Then
                strerror = objdal.FnChkRecptno(struniqueid, BrID, InvType, ReceiptNo)
                If CDbl(strerror(0)) = 0 Then
                    StrtblNm = "DEP_tInstrCancDetl"
                    StrFldNm = "ReceiptNo"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, StrFldNm)
                    strerrmsg1 = (objttdev.FNReadResource("V002", strLang, "MSG"))
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                    strerror(1) = strerrmsg
                    strvalresult(0) = "0"
                End If
            End If
            ' When the record is found and the branch passed, the DAL array is returned as it is.
            ' The reply XML is not rebuilt.
            If strOPRTN = "M" Then
                strerror = objdal.FnChkRecords(struniqueid, BrID, AcctId, ReceiptNo, ChqNo)
                ' M and V differ only in the DAL call. Example: branch found and FnChkRecords
                ' returns {"1", x}, so the array returns at once. If the branch name was empty,
                ' the same answer falls through and yields status "0".
                If strerror(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "Validation", objttdev.FNReadResource("V017", strLang, "MSG"), "")
                    strerror(1) = strerrmsg
                    strvalresult(0) = "0"
                ElseIf strvalresult(0) <> "0" Then
                    Return strerror
                End If
            ElseIf strOPRTN = "V" Then
                strerror = objdal.FnChkRecordss(struniqueid, BrID, AcctId, ReceiptNo, ChqNo)
                If strerror(0) = "0" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "Validation", objttdev.FNReadResource("V017", strLang, "MSG"), "")
                    strerror(1) = strerrmsg
                    strvalresult(0) = "0"
                ElseIf strvalresult(0) <> "0" Then
                    Return strerror
                End If
            End If
            ' Example: N with a known branch and a non-zero receipt check leaves the flag unset,
            ' which gives "-1". Element 1 is then overwritten with the reply XML, which carries
            ' every appended message.
            If strvalresult(0) = "0" Then
                strerror(0) = "0"
            Else
                strerror(0) = "-1"
            End If
            strerror(1) = objxml.FuncSetXMLString(colResult, objds, strerrmsg)
            Return strerror


        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Schema that FuncGetXMLString uses to parse the request.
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
    ''' Backs _XMLSchema, which FnReadCaption reads field captions from for message parameters.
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
