' Validates the key fields of a screen request that arrives as XML. The request is unpacked into a
' DataSet and session values. The branch, product and account from its first row are then each
' checked against a lookup. Every failed check appends a localized message and marks the result as
' failed. FnKeyFiledValdtion returns an array whose slot 0 is "0" if any check failed and "-1"
' otherwise, and whose slot 1 is the request rebuilt as XML with the messages attached.
Imports System.Globalization
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTACTLIB
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Namespace BRS_BL

    Public Class BL_IssuePaymentChqDetls

        Dim dsOM, DsRes As DataSet
        Dim ColnEntVar() As Collection
        Dim strLang As String = "en-US"
        Dim XMLSchema As String
        Dim StrErrMsg As String
        Dim strBusnDt, strOprBrID, strMnuID As String
        ''' <summary>
        ''' Result array held at class level, so every call on the same instance reuses it.
        ''' </summary>
        Dim StrRet(2), StrLclRet(2) As String

        Dim _ScrXmlSchema, ScrCaptnSchema As String
        Dim objDAL As New WELNONO.BRS_DAL.DAL_IssuePaymentChqDetls
        Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Dim objBLVldn As New clsDALBusnValidation ' Bal layer Validation 
        Dim objTTDepr As New StrManip
        Dim objXMLMsg As New clsXMLMessage
        Dim objBConfg As New CBS_Config
        Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
        Dim objTxn As New DAComCon

        Public Property ScrXmlCaption() As String
            Get
                Return ScrCaptnSchema
            End Get
            Set(ByVal Value As String)
                ScrCaptnSchema = Value
            End Set
        End Property

        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property

        Public Function FnKeyFiledValdtion(ByVal strUnqID As String, ByVal strXML As String) As String()
            Try
                Dim blnexist As Boolean
                Dim objbrvldn As DAL_SAMCommon
                Dim strbrcode, strbrid, strPrID, stracctid, strMnuName, strOprTag As String
                ' Reset first because StrLclRet outlives the call; otherwise a "0" left by an
                ' earlier call on this instance would still decide the status at the end.
                StrLclRet(0) = "-1"
                dsOM = New DataSet
                'Call classes to get values 
                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsOM, StrErrMsg, "")

                strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                strOprTag = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrID")
                Dim strbrvalidty As String = "Sam_tStopChqDetls"
                ' Only row 0 of the first table is read, so the request must carry a row with
                ' BrID, PrID and AcctId columns.
                strbrcode = dsOM.Tables(0).Rows(0).Item("BrID")  'Getting Branch_Code Value


                ' Function to check the Branch code is valid for the existence of Branch ID

                strPrID = dsOM.Tables(0).Rows(0).Item("PrID") 'Getting Product ID
                stracctid = dsOM.Tables(0).Rows(0).Item("AcctId") 'Getting Account ID

                objbrvldn = New DAL_SAMCommon

                ' The branch check also receives the session branch and menu ID. A False result
                ' records V012, but the product and account checks still run, so all failures come
                ' back in one reply.
                blnexist = objbrvldn.FnIsValidBrId(strUnqID, strbrcode, strOprBrID, strMnuID)

                If blnexist = True Then
                Else
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTTDepr.FNReadResource("V012", strLang, "MSG"), "")
                End If

                'FUNCTION CALL TO CHECK VALID PRODUCT ID 
                If objBLVldn.Fn_SAM_sSelProductName(strUnqID, strPrID) = "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTTDepr.FNReadResource("V009", strLang, "MSG"), "")
                    StrLclRet(0) = "0"
                End If

                ' An empty lookup result counts as an unknown account for this branch and product,
                ' recorded as V015.
                If objBLVldn.Fn_SAM_sSelAcctID(strUnqID, strbrcode, strPrID, stracctid) = "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTTDepr.FNReadResource("V015", strLang, "MSG"), "")
                    StrLclRet(0) = "0"
                End If

                ' For example, a valid branch and product with an unknown account leaves slot 0 at
                ' "0" with one V015 message; with no failures it becomes "-1".
                If StrLclRet(0) = "0" Then


                    StrLclRet(0) = "0"

                Else
                    StrLclRet(0) = "-1"
                End If

                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
                Return StrLclRet
            Catch
                Throw
            End Try
        End Function
    End Class

End Namespace
