Imports TTDataAccess.FRW.TTDataAccess
Imports System.xml
Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports TTDataAccess
Imports WELNONOFRW
Imports WELNONO.DEPOSITS_DAL
Imports System.DateTime
Imports System.Exception
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONO.WELNONOGEN
Imports System.Data.SqlClient
Namespace DEPOSITS_BL
''' <summary>
''' Validates an account status change request. FnRecValdtn checks branch, product and account in
''' that order, then a field-level check, and stops at the first failure. The ScrXmlCaption and
''' ScrXmlSchema properties supply the caption source and the parse schema.
''' </summary>
Public Class BL_ChgAcctStat
    Private IntResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private str As String
    Private acctid As String
    Private prdid As String
    Private Brid As String
    Private retval As String
    Private strretval As String = "-1"
    Private intretval As Integer
   
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objDAL As New DAL_ChgAcctStat

    ''' <summary>
    ''' Returns {"0", message} on the first failed check and {"-1", message} when all checks pass.
    ''' In both cases index 1 is the accumulated message text, not rebuilt XML. The struserrole
    ''' argument is replaced by the job role read from the request.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String, ByVal struserrole As String) As String()

        Try
            dsOM = New DataSet
            Dim DsRes As New DataSet

            ' The first parse uses the schema and fills ColnEntVar and dsOM. Branch, account and
            ' product are then read from the first row of DEP_tDepAcctMst into class fields.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("DEP_tDepAcctMst").Rows(0).Item("BrID")
            acctid = dsOM.Tables("DEP_tDepAcctMst").Rows(0).Item("AcctID")
            prdid = dsOM.Tables("DEP_tDepAcctMst").Rows(0).Item("PrdId")

            ' This overload fills DsRes, whose first table supplies the operation tag and the job
            ' role used by the later DAL checks.
            objXMLMsg.FuncGetXMLString(XMLmsg, DsRes, dsOM, strerrmsg)
            Dim stroprtag As Object = DsRes.Tables(0).Rows(0).Item("evOprtnTag")
            struserrole = DsRes.Tables(0).Rows(0).Item("evJobRole")


            ' The branch check is skipped when BrID is empty or the role is EDPCLRK. VB's And
            ' evaluates both sides.
            If dsOM.Tables("DEP_tDepAcctMst").Rows(0).Item("BrID") <> "" And struserrole <> "EDPCLRK" Then
                retval = objDAL.FnBrIDchk(strunqid, Brid)

                ' The DAL returns "-1" for a valid branch. For example, a return of "0" appends
                ' V002 with the BrID caption and exits with {"0", message}.
                If retval <> "-1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "DEP_tDepAcctMst", "BrID")
                    ' Messages in this method are always read in "en-US", whatever the user's
                    ' browser language.
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strerrmsg1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg1)
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    FnRecValdtn = StrRet
                    Exit Function
                End If
               
            End If

            ' The product check runs only when PrdId is non-empty and uses the same
            ' "-1"-means-valid rule and V002 message with the PrdID caption.
            If dsOM.Tables("DEP_tDepAcctMst").Rows(0).Item("PrdId") <> "" Then
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "DEP_tDepAcctMst", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strerrmsg1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg1)
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    FnRecValdtn = StrRet
                    Exit Function
                End If
            End If

            If dsOM.Tables("DEP_tDepAcctMst").Rows(0).Item("AcctID") <> "" Then
                ' The account check also gets branch, product, operation tag and role, so the same
                ' AcctID can pass or fail depending on the operation and the user's job role.
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid, stroprtag, struserrole)

                If retval <> "-1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "DEP_tDepAcctMst", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strerrmsg1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg1)
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    FnRecValdtn = StrRet
                    Exit Function
                End If
            End If
           
           
            ' The first element of the FnchkFlds result is compared numerically with -1. Any other
            ' value appends V017 and returns failure.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid, stroprtag, struserrole)

            If StrLclRet(0) <> -1 Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objthedll.FNReadResource("V017", "en-US", "MSG"))
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                FnRecValdtn = StrRet
                Exit Function
            End If

            If strretval <> "-1" Then

                StrRet(0) = "0"

            End If

            ' Reaching here means every check passed, so the status is "-1" whatever the block
            ' above set.
            StrRet(1) = strerrmsg
            StrRet(0) = "-1"
            FnRecValdtn = StrRet

        Catch ex As Exception
            Throw
        End Try
        Exit Function
    End Function
   
    Public Property ScrXmlCaption() As String
        Get
            Return (_ScrXmlCaption)
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set

    End Property

    Public Property ScrXmlSchema() As String
        Get
            Return (_ScrXmlSchema)
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property


End Class


    
End Namespace
