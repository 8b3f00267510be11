' Validates the branch, product and account keys of a stop-payment cheque entry.
' FnKeyFiledValdtion parses the XML and reads the language, menu and operating branch from the
' entity variables. It then runs all three checks independently, so every failure adds its own
' localized message and sets the status to "0". It returns the status and the serialized XML
' carrying the messages.
Imports WELNONOFRW
Imports TTDataAccess.FRW
Namespace BRS_BL
Public Class BL_StopPaymentChqDetls
    Dim dsOM, DsRes As DataSet
    Dim ColnEntVar() As Collection

    '******************************************Variables declaration for XML Conversions**************************
    Dim strLang As String = "en-US"
    Dim XMLSchema, StrErrMsg As String
    '******************************************declaration of variables used for function purpose*****************
    Dim strBusnDt, strOprBrID, strMnuID As String
    Dim StrRet(2), StrLclRet(2) As String

    Dim _ScrXmlSchema As String
    Dim ScrCaptnSchema As String   'this is used to store the caption schema in the page
    Dim objDAL As New WELNONO.BRS_DAL.DAL_IssuePaymentChqDetls
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsDALBusnValidation
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim Cinfo As New Globalization.CultureInfo("hi-IN", True)
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
        Try
            ' The status starts at "-1" and can only be lowered to "0" by a failing check.
            StrLclRet(0) = "-1"
            dsOM = New DataSet
            ' Parsed with an empty schema argument rather than the ScrXmlSchema property.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim stroprTag As String = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrID")
            Dim strXMLTbl As String = "Sam_tStopChqDetls"

            ' Only the first row is read; an empty table throws, and the exception is rethrown.
            Dim strBrID As String = CStr(dsOM.Tables(0).Rows(0).Item("BrID"))
            Dim stPrID As String = CStr(dsOM.Tables(0).Rows(0).Item("PrID"))
            Dim strAcct As String = CStr(dsOM.Tables(0).Rows(0).Item("AcctId"))

            Dim objSAMCommon As New DAL_SAMCommon
            ' The entered branch is checked against the operating branch and menu of the session.
            Dim bIsValid As Boolean = objSAMCommon.FnIsValidBrId(strUnqID, strBrID, strOprBrID, strMnuID)
            If bIsValid = True Then
            Else
                StrLclRet(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTTDepr.FNReadResource("V012", strLang, "MSG"), "")
            End If
            'STATEMENT FOR CHECKING FOR VALID PRODUCT ID
            If objBLVldn.Fn_SAM_sSelProductName(strUnqID, stPrID) = "" Then
                ' An empty product name means the product ID was not found.
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTTDepr.FNReadResource("V009", strLang, "MSG"), "")
                StrLclRet(0) = "0"
            End If

            'STATEMENT FOR CHECKING FOR VALID ACCOUNT ID
            If objBLVldn.Fn_SAM_sSelAcctID(strUnqID, strBrID, stPrID, strAcct) = "" Then
                ' An empty reply means the account was not found under that branch and product.
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTTDepr.FNReadResource("V015", strLang, "MSG"), "")
                StrLclRet(0) = "0"
            End If

            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            ' Slot 1 carries the dataset and the accumulated messages back as XML.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
