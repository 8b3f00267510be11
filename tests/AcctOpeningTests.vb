''' <summary>
''' These tests drive BL_FDAcctCreation through its key checks, its single-id lookups and its
''' whole-record validation, asserting the message ids of each answer. Keys builds key requests for
''' any operation tag. Opening builds a full opening from Defaults, overridden field by field, split
''' between the account table and the guardian table, with the nominee grid from Nominees in
''' TBLCONTROL. Defaults plus one nominee with relation 41 and no birth date pass, so each theory
''' row breaks at most one rule.
''' </summary>
Public Class AcctOpeningTests

    ' Keys as the opening screen sends them; operating branch 001.
    Private Function Keys(ByVal strOpr As String, ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String) As String
        ' Every key request names 001 as operating branch in TBLCONTROL.
        Return Req(strOpr, Tbl("DEP_tDepAcctMst", "BrID=" & strBr, "PrdID=" & strPrd, "AcctID=" & strAcct), Tbl("TBLCONTROL", "OprtnBranch=001"))
    End Function

    ' An FD4 opening on a screen of the FD group: these fields changed by "Field=value;..." (Guard*
    ' fields make the guardian's row), and the nominee grid.
    Private ReadOnly Defaults As String() = {"prdID=FD4", "CusID=C401", "AcctBrID=001", "AccType=SINGLE", "DDCNo=D401", "IntDev=GT", "IntDevPerc=2",
        "GuardBrID=002", "GuardID_DEP_tAcctGuardLnk=C404", "GuardnReln=41"}

    ''' <summary>
    ''' strScr replaces the request's SCR1 text, so the screen id can change the rules: CusID=C403
    ''' fails on S4FD but passes on S4SB.
    ''' </summary>
    Private Function Opening(ByVal strChanges As String, Optional ByVal strGrid As String = "", Optional ByVal strScr As String = "S4FD") As String
        Dim dict As New Dictionary(Of String, String)
        For Each f In Defaults.Concat(strChanges.Split(";"c, StringSplitOptions.RemoveEmptyEntries))
            ' The key is the text before the first "=", and the changes come after Defaults, so
            ' "CusID=C403" replaces "CusID=C401". "DDCNo=" keeps the field with an empty value.
            dict(f.Split("="c)(0)) = f
        Next
        ' Fields starting with "Guard", GuardnReln among them, go to DEP_tAcctGuardLnk; all others
        ' go to DEP_tDepAcctMst.
        Return Req("N", Tbl("DEP_tDepAcctMst", dict.Values.Where(Function(f) Not f.StartsWith("Guard")).ToArray()),
                   Tbl("DEP_tAcctGuardLnk", dict.Values.Where(Function(f) f.StartsWith("Guard")).ToArray()),
                   Tbl("TBLCONTROL", "NominDtls_GrdXml=" & strGrid)).Replace(">SCR1<", ">" & strScr & "<")
    End Function

    Private Function Nominees(ByVal intCount As Integer, ByVal strReln As String, ByVal strDOB As String) As String
        ' intCount copies of one row whose name holds angle brackets. An empty strDOB sends no
        ' date, so the age rule has nothing to check.
        Return Grid(Enumerable.Repeat(Tbl("Row", "NominID=C401", "NomReln=" & strReln, "NomAddr=Addr", "NomName=Rao <Jr>", "DOB_DEP_tApplntNomneeDetl=" & strDOB), intCount).ToArray())
    End Function

    <Fact>
    Sub KeysOfAnOpenAccountPass()
        ' Account 4001 exists and is not frozen, so tag M passes.
        AssertAnswer("", New BL_FDAcctCreation().FnKeyvaldtn("s1", Keys("M", "001", "FD4", "4001")))
    End Sub

    <Fact>
    Sub NewAccountIdPasses()
        ' FnKeyvaldtn1 on tag N wants an id not yet stored; 4999 is free.
        AssertAnswer("", New BL_FDAcctCreation().FnKeyvaldtn1("s1", Keys("N", "001", "FD4", "4999")))
    End Sub

    <Fact>
    Sub GoodFDOpeningPasses()
        AssertAnswer("", New BL_FDAcctCreation().FnRecordValidation("s1", Opening("", Nominees(1, "41", ""))))
    End Sub

    <Theory>
    <InlineData("C401", "")>
    <InlineData("C499", "V002")>
    Sub NomineeIdIsACustomer(ByVal strID As String, ByVal strMsgs As String)
        AssertAnswer(strMsgs, New BL_FDAcctCreation().FnNomineeIDValdn("s1", Req("N", Tbl("DEP_tApplntNomneeDetl", "NominID=" & strID))))
    End Sub

    <Theory>
    <InlineData("C401", "")>
    <InlineData("C499", "V002")>
    Sub CustomerIdIsOfTheBranch(ByVal strID As String, ByVal strMsgs As String)
        ' The id is checked together with the account type and branch sent with it: C401 passes,
        ' C499 gives V002.
        AssertAnswer(strMsgs, New BL_FDAcctCreation().FnCusIDValdn("s1", Req("N", Tbl("DEP_tDepAcctMst", "AccType=SINGLE", "AcctBrID=001", "CusID=" & strID))))
    End Sub

    <Theory>
    <InlineData("002", "")>
    <InlineData("001", "V002")>
    Sub GuardianIsACustomerOfHisBranch(ByVal strBr As String, ByVal strMsgs As String)
        Dim r = New BL_FDAcctCreation().FnGuardIDValdn("s1", Req("N", Tbl("DEP_tAcctGuardLnk", "GuardBrID=" & strBr, "GuardID_DEP_tAcctGuardLnk=C404")))
        AssertAnswer(strMsgs, r)
        ' Either way the answer carries the guardian's branch back unchanged.
        Assert.Contains("<GuardBrID>" & strBr & "</GuardBrID>", r(1))
    End Sub

    ' The account checks by mode: existence for M (V015) and V (V017), frozen for M only.
    <Theory>
    <InlineData("N", "003", "FD4", "", "V002")>
    <InlineData("N", "001", "XX4", "", "V009")>
    <InlineData("M", "001", "FD4", "4999", "V015")>
    <InlineData("M", "001", "FD4", "4002", "V156")>
    <InlineData("V", "001", "FD4", "4999", "V017")>
    <InlineData("V", "001", "FD4", "4002", "")>
    Sub KeysAreCheckedByMode(ByVal strOpr As String, ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strMsgs As String)
        ' Branch 003 and product XX4 fail under every tag. Only M refuses frozen 4002, which V
        ' accepts.
        AssertAnswer(strMsgs, New BL_FDAcctCreation().FnKeyvaldtn("s1", Keys(strOpr, strBr, strPrd, strAcct)))
    End Sub

    <Theory>
    <InlineData("N", "4001", "V023")>
    <InlineData("M", "4002", "V156")>
    <InlineData("V", "4001", "")>
    Sub AccountIdIsNewOrNotFrozen(ByVal strOpr As String, ByVal strAcct As String, ByVal strMsgs As String)
        ' Under N, existing 4001 gives V023. Under M, frozen 4002 gives V156. V takes 4001.
        AssertAnswer(strMsgs, New BL_FDAcctCreation().FnKeyvaldtn1("s1", Keys(strOpr, "001", "FD4", strAcct)))
    End Sub

    ' C403 holds FD4 (checked except on SB screens); C402 is a minor, C404 a customer of branch
    ' 002; FD4 needs a live DDC card; RD4 needs none, allows overdraft and no deviation.
    <Theory>
    <InlineData("AcctBrID=999", "S4FD", "V002")>
    <InlineData("CusID=C403", "S4FD", "V150")>
    <InlineData("CusID=C403", "S4SB", "")>
    <InlineData("CusID=C404", "S4FD", "V002")>
    <InlineData("AccType=MINACCT;CusID=C402", "S4FD", "")>
    <InlineData("AccType=MINACCT;CusID=C401", "S4FD", "V002")>
    <InlineData("AccType=MINACCT;CusID=C402;GuardBrID=999", "S4FD", "V002")>
    <InlineData("AccType=MINACCT;CusID=C402;GuardBrID=001", "S4FD", "V002")>
    <InlineData("AccType=MINACCT;CusID=C402;GuardnReln=99", "S4FD", "V002")>
    <InlineData("DDCNo=", "S4FD", "V001")>
    <InlineData("DDCNo=D402", "S4FD", "V002")>
    <InlineData("prdID=RD4;DDCNo=D499", "S4RD", "")>
    <InlineData("IntDev=;IntDevPerc=", "S4FD", "")>
    <InlineData("IntDevPerc=2.5", "S4FD", "V007")>
    <InlineData("IntDev=LT;IntDevPerc=1.5", "S4FD", "V007")>
    <InlineData("prdID=RD4;IntDevPerc=9", "S4RD", "")>
    Sub OpeningRulesFailAlone(ByVal strChanges As String, ByVal strScr As String, ByVal strMsgs As String)
        ' Example: "AccType=MINACCT;CusID=C402;GuardBrID=001" keeps guardian C404 but under branch
        ' 001, so V002 as in GuardianIsACustomerOfHisBranch.
        AssertAnswer(strMsgs, New BL_FDAcctCreation().FnRecordValidation("s1", Opening(strChanges, Nominees(1, "41", ""), strScr)))
    End Sub

    ' Each nominee needs a known relation and, with a date of birth, an age of 18 or less;
    ' past 100 nominees only the count is reported.
    <Theory>
    <InlineData(2, "99", "", "V002 V002")>
    <InlineData(1, "41", "01/01/2000", "V002")>
    <InlineData(1, "41", "01/01/2015", "")>
    <InlineData(101, "99", "", "V152")>
    Sub NomineesAreCheckedRowByRow(ByVal intCount As Integer, ByVal strReln As String, ByVal strDOB As String, ByVal strMsgs As String)
        ' Two rows with relation 99 give one V002 each. A 2000 birth date is over 18. At 101 rows
        ' only V152 comes, not a V002 for each row.
        AssertAnswer(strMsgs, New BL_FDAcctCreation().FnRecordValidation("s1", Opening("", Nominees(intCount, strReln, strDOB))))
    End Sub

End Class
