Imports WELNONO.DEPOSITS_BL
Imports WELNONO.DEP_BL

' Signatories, joint holders and liens, on TestData.sql's accounts 5001-5004.
Public Class AcctHolderTests

    ''' <summary>
    ''' The three tables the screens read their keys from: signatories, joint holders and liens.
    ''' Each test passes one to Keys, so the keys land in the table that screen's BL reads.
    ''' </summary>
    Private Const Auth As String = "DEP_tAuthoriseDetl", Jnt As String = "DEP_tDepJointHldrDetl", Lien As String = "SAM_tLienRefDet"

    ' The screen's keys, with a grid in TBLCONTROL when rows are given.
    Private Function Keys(ByVal strTbl As String, ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, Optional ByVal strGrdCol As String = "", Optional ByVal strRows() As String = Nothing) As String
        ' Always tag "N". When a grid column is named, TBLCONTROL gets that column holding the
        ' grid built from strRows; otherwise the third argument is "". Example: Keys(Jnt, "001",
        ' "FD5", "5002") sends only DEP_tDepJointHldrDetl with BrID=001, PrdID=FD5 and
        ' AcctID=5002.
        Return Req("N", Tbl(strTbl, "BrID=" & strBr, "PrdID=" & strPrd, "AcctID=" & strAcct), If(strGrdCol = "", "", Tbl("TBLCONTROL", strGrdCol & "=" & Grid(strRows))))
    End Function

    ' Grid rows of customer ids ("C502 C503"), each with the address column the BL drops.
    Private Function Holders(ByVal strIdCol As String, ByVal strAddrCol As String, ByVal strIds As String) As String()
        ' Split is on single spaces, so "C502 C503" gives two Row tables, each with its id and
        ' Pune as address. A doubled space would add a row with an empty id.
        Return strIds.Split(" "c).Select(Function(i) Tbl("Row", strIdCol & "=" & i, strAddrCol & "=Pune")).ToArray()
    End Function

    ''' <summary>
    ''' Each argument is "amount date": "25000 10/12/2026" gives LienAmt=25000 and
    ''' LienDt=10/12/2026, and every row shares reference L502. An argument with no space fails on
    ''' the index (1).
    ''' </summary>
    Private Function Liens(ParamArray strAmtDt() As String) As String()
        Return strAmtDt.Select(Function(a) Tbl("Row", "LienRefNo=L502", "LienAmt=" & a.Split(" "c)(0), "LienDt=" & a.Split(" "c)(1))).ToArray()
    End Function

    ' Ids of an answer that holds bare messages rather than a reply.
    Private Function RawMsgs(ByVal strMsgs As String) As String
        ' The M wrapper gives the bare MESSAGE elements one root, so an answer with no messages
        ' reads as no ids.
        Return Msgs("<M>" & strMsgs & "</M>")
    End Function

    <Fact>
    Sub AuthKeysPassWithNothingStored()
        ' Account 5002 has no signatories stored, yet its keys raise no message.
        Dim r = New BL_Authorisedetails().FnKeyvaldtn("s1", Keys(Auth, "001", "FD5", "5002"))
        AssertAnswer("", r)
    End Sub

    <Theory>
    <InlineData("C502", "-1", "")>
    <InlineData("C509", "0", "V002")>
    Sub AuthIdMustBeACustomer(ByVal strId As String, ByVal strStatus As String, ByVal strMsgs As String)
        ' Only the id is sent, so the check needs neither branch, product nor account.
        Dim r = New BL_Authorisedetails().FnAuthIDValdn("s1", Req("N", Tbl(Auth, "AuthID=" & strId)))
        Assert.Equal({strStatus, strMsgs}, {r(0), Msgs(r(1))})
    End Sub

    <Fact>
    Sub AuthGridPasses()
        ' One signatory, C502, on 5002 is accepted; AuthGridCount shows that a second one is
        ' refused.
        Dim r = New BL_Authorisedetails().FnRecordValidation("s1", Keys(Auth, "001", "FD5", "5002", "GrdAuthDet_GrdXml", Holders("AuthID", "AuthAddress", "C502")))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub AuthViewFindsStoredSignatories()
        ' Account 5001 has signatories stored, which a view requires (see ViewsNeedStoredRows).
        Dim r = New BL_Authorisedetails().FnViewvaldtn("s1", Keys(Auth, "001", "FD5", "5001"))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub JointKeysPassWithNothingStored()
        Dim r = New BL_JointDetails().FnKeyvaldtn("s1", Keys(Jnt, "001", "FD5", "5002"))
        ' The joint key check answers with bare messages, so RawMsgs reads them rather than Msgs.
        Assert.Equal({"-1", ""}, {r(0), RawMsgs(r(1))})
    End Sub

    <Fact>
    Sub JointViewFindsStoredHolders()
        Dim r = New BL_JointDetails().Fnviewvaldtn("s1", Keys(Jnt, "001", "FD5", "5001"))
        AssertAnswer("", r)
    End Sub

    <Theory>
    <InlineData("C503", "-1", "")>
    <InlineData("C509", "0", "V002")>
    Sub JointIdMustBeACustomer(ByVal strId As String, ByVal strStatus As String, ByVal strMsgs As String)
        ' C503 is accepted as a joint holder and unknown C509 gives V002, as for signatories.
        Dim r = New BL_JointDetails().FnJointIDValdn("s1", Req("N", Tbl(Jnt, "JntHldrID=" & strId)))
        Assert.Equal({strStatus, strMsgs}, {r(0), Msgs(r(1))})
    End Sub

    <Fact>
    Sub JointGridPasses()
        ' The joint grid's address column is JNADD, where the signatory grid has AuthAddress.
        Dim r = New BL_JointDetails().FnRecordValidation("s1", Keys(Jnt, "001", "FD5", "5002", "GrdJointDet_GrdXml", Holders("JntHldrID", "JNADD", "C502")))
        AssertAnswer("", r)
    End Sub

    <Fact>
    Sub LienKeysPass()
        ' The last argument is the product group the lien screen runs under. LienKeysWithinGroup
        ' shows how it limits which products and accounts count.
        Dim r = New BL_LienMarking().FnRecValdtn("s1", Keys(Lien, "001", "FD5", "5002"), "DEP")
        Assert.Equal({"-1", ""}, {r(0), RawMsgs(r(1))})
    End Sub

    <Fact>
    Sub LienGridNamesTheBadEntry()
        ' The caption maps LienAmt of SAM_tLienRefDet to "Amount", so the message names the column
        ' by that caption.
        Dim objBL As New BL_LienMarking With {.ScrXmlCaption = "<CAPTIONS><SAM_tLienRefDet><LienAmt>Amount</LienAmt></SAM_tLienRefDet></CAPTIONS>"}
        ' Two rows are sent, but only the second (-5) fails; hence a single V002.
        Dim r = objBL.FnRecordValidation("s1", Keys(Lien, "001", "FD5", "5002", "GrdLienDetails_GrdXml", Liens("25000 10/12/2026", "-5 10/12/2026")), "DEP")
        Assert.Equal({"0", "V002"}, {r(0), Msgs(r(1))})
        Assert.Contains(">Amount is not valid -5<", r(1))
    End Sub

    ' Text in a grid cell is read as text, angle brackets and all.
    <Fact>
    Sub GridTextWithBracketsIsText()
        ' The extra Name cell carries < and >. Each grid must still pass, so the brackets reach
        ' the BL as cell text and not as markup.
        Dim strName As String = "Name=Rao <Jr>"
        AssertAnswer("", New BL_Authorisedetails().FnRecordValidation("s1", Keys(Auth, "001", "FD5", "5002", "GrdAuthDet_GrdXml", {Tbl("Row", "AuthID=C502", "AuthAddress=Pune", strName)})))
        AssertAnswer("", New BL_JointDetails().FnRecordValidation("s1", Keys(Jnt, "001", "FD5", "5002", "GrdJointDet_GrdXml", {Tbl("Row", "JntHldrID=C502", "JNADD=Pune", strName)})))
        Dim r = New BL_LienMarking().FnRecordValidation("s1", Keys(Lien, "001", "FD5", "5002", "GrdLienDetails_GrdXml", {Tbl("Row", "LienRefNo=L502", "LienAmt=25000", "LienDt=10/12/2026", strName)}), "DEP")
        ' For the lien grid only the status is asserted: -1.
        Assert.Equal("-1", r(0))
    End Sub

    ' One screen instance serves call after call: an earlier failure does not fail valid keys.
    <Fact>
    Sub AnEarlierFailureDoesNotStay()
        ' Each object is reused, so any state left by its first call would show in the second.
        Dim objAuth As New BL_Authorisedetails, objJnt As New BL_JointDetails
        ' Branch 003, product XX9 and account 9999 all fail (AuthKeys lists their four ids); the
        ' answer is dropped.
        objAuth.FnKeyvaldtn("s1", Keys(Auth, "003", "XX9", "9999"))
        AssertAnswer("", objAuth.FnKeyvaldtn("s1", Keys(Auth, "001", "FD5", "5002")))
        ' Account 5003 takes no joint holders and fails (JointKeys gives V033). The next call on
        ' the same object must still return status 1 for 5001.
        objJnt.FnKeyvaldtn("s1", Keys(Jnt, "001", "FD5", "5003"))
        Assert.Equal("1", objJnt.FnKeyvaldtn("s1", Keys(Jnt, "001", "FD5", "5001"))(0))
    End Sub

    ' Stored signatories give 1; an account that takes none adds V085, and so does one that is missing.
    <Theory>
    <InlineData("001", "FD5", "5001", "1", "")>
    <InlineData("001", "FD5", "5003", "0", "V085")>
    <InlineData("003", "XX9", "9999", "0", "V012 V009 V015 V085")>
    Sub AuthKeys(ByVal strBr As String, ByVal strPrd As String, ByVal strAcct As String, ByVal strStatus As String, ByVal strMsgs As String)
        ' For 9999 every key gets its own id, and V085 comes as well, so a failed branch does not
        ' stop the later checks.
        Dim r = New BL_Authorisedetails().FnKeyvaldtn("s1", Keys(Auth, strBr, strPrd, strAcct))
        Assert.Equal({strStatus, strMsgs}, {r(0), Msgs(r(1))})
    End Sub

    ' The grid must hold as many signatories as the account takes (none allowed: any row is too many).
    <Theory>
    <InlineData("5002", "C502 C503", "0", "V094")>
    <InlineData("5003", "C502", "0", "V094")>
    <InlineData("5001", "C502 C503", "1", "")>
    Sub AuthGridCount(ByVal strAcct As String, ByVal strIds As String, ByVal strStatus As String, ByVal strMsgs As String)
        ' Account 5002 takes one signatory and refuses two. 5003 takes none, so one row is too
        ' many. 5001 takes both.
        Dim r = New BL_Authorisedetails().FnRecordValidation("s1", Keys(Auth, "001", "FD5", strAcct, "GrdAuthDet_GrdXml", Holders("AuthID", "AuthAddress", strIds)))
        Assert.Equal({strStatus, strMsgs}, {r(0), Msgs(r(1))})
    End Sub

    ' One customer check serves both grids: each unknown id is named with its column's caption.
    <Fact>
    Sub GridsNameUnknownCustomers()
        ' One caption XML covers both tables; each BL uses only the entry for its own table and id
        ' column.
        Dim strCaps As String = "<CAPTIONS><DEP_tAuthoriseDetl><AuthID>Signatory</AuthID></DEP_tAuthoriseDetl><DEP_tDepJointHldrDetl><JntHldrID>Holder</JntHldrID></DEP_tDepJointHldrDetl></CAPTIONS>"
        ' C599 is unknown and C503 known, so one V002, captioned "Signatory".
        Dim r = New BL_Authorisedetails With {.ScrXmlCaption = strCaps}.FnRecordValidation("s1", Keys(Auth, "001", "FD5", "5001", "GrdAuthDet_GrdXml", Holders("AuthID", "AuthAddress", "C599 C503")))
        Assert.Equal({"0", "V002"}, {r(0), Msgs(r(1))})
        Assert.Contains(">Signatory is not valid C599<", r(1))
        ' Two of the three ids are unknown, so two V002, each with its own id.
        r = New BL_JointDetails With {.ScrXmlCaption = strCaps}.FnRecordValidation("s1", Keys(Jnt, "001", "FD5", "5001", "GrdJointDet_GrdXml", Holders("JntHldrID", "JNADD", "C502 C598 C597")))
        Assert.Equal({"0", "V002 V002"}, {r(0), Msgs(r(1))})
        Assert.Contains(">Holder is not valid C598<", r(1))
    End Sub

    ' A view needs stored rows; a missing branch is told by its name lookup.
    <Theory>
    <InlineData("001", "5002", "V017")>
    <InlineData("999", "5001", "V012 V015 V017")>
    Sub ViewsNeedStoredRows(ByVal strBr As String, ByVal strAcct As String, ByVal strMsgs As String)
        ' Both screens get the same keys and must give the same answer. Branch 999 adds V012 and
        ' V015 before V017.
        For Each r In {New BL_Authorisedetails().FnViewvaldtn("s1", Keys(Auth, strBr, "FD5", strAcct)),
                       New BL_JointDetails().Fnviewvaldtn("s1", Keys(Jnt, strBr, "FD5", strAcct))}
            Assert.Equal({"0", strMsgs}, {r(0), Msgs(r(1))})
        Next
    End Sub

    ' Single accounts take no joint holders; nor does a missing one.
    <Theory>
    <InlineData("5001", "1", "")>
    <InlineData("5003", "0", "V033")>
    <InlineData("9999", "0", "V015 V033")>
    Sub JointKeys(ByVal strAcct As String, ByVal strStatus As String, ByVal strMsgs As String)
        Dim r = New BL_JointDetails().FnKeyvaldtn("s1", Keys(Jnt, "001", "FD5", strAcct))
        ' Account 9999 is both missing (V015) and, like 5003, refused joint holders (V033).
        Assert.Equal({strStatus, strMsgs}, {r(0), RawMsgs(r(1))})
    End Sub

    ' Either-or-survivor takes one joint holder; a joint account more.
    <Theory>
    <InlineData("5002", "0", "V105")>
    <InlineData("5001", "1", "")>
    Sub JointGridCount(ByVal strAcct As String, ByVal strStatus As String, ByVal strMsgs As String)
        ' The same two holders are sent to both accounts: 5001 takes them, while 5002 takes one
        ' and gives V105.
        Dim r = New BL_JointDetails().FnRecordValidation("s1", Keys(Jnt, "001", "FD5", strAcct, "GrdJointDet_GrdXml", Holders("JntHldrID", "JNADD", "C502 C503")))
        Assert.Equal({strStatus, strMsgs}, {r(0), Msgs(r(1))})
    End Sub

    ' Products and accounts count only within the group the screen is called with.
    <Theory>
    <InlineData("XX5", "5001", "DEP", "V002 V002")>
    <InlineData("FD5", "5999", "DEP", "V002")>
    <InlineData("SB5", "5004", "DEP", "V002 V002")>
    <InlineData("SB5", "5004", "SB", "")>
    Sub LienKeysWithinGroup(ByVal strPrd As String, ByVal strAcct As String, ByVal strGroup As String, ByVal strMsgs As String)
        Dim r = New BL_LienMarking().FnRecValdtn("s1", Keys(Lien, "001", strPrd, strAcct), strGroup)
        ' The expected status comes from the ids: none means -1, any means 0. SB5 with 5004 fails
        ' under DEP on both product and account, but passes under SB.
        Assert.Equal({If(strMsgs = "", "-1", "0"), strMsgs}, {r(0), RawMsgs(r(1))})
    End Sub

    <Fact>
    Sub LienKeysAnswerStoredLiens()
        Dim r = New BL_LienMarking().FnRecValdtn("s1", Keys(Lien, "001", "FD5", "5001"), "DEP")
        ' Status 1 when liens are stored; the stored rows come back in the answer, with the date
        ' day first.
        Assert.Equal("1", r(0))
        Assert.Contains("<LienRefNo>L501</LienRefNo>", r(1))
        Assert.Contains("<LienDt>02/11/2026</LienDt>", r(1))
    End Sub

    ' An amount must be above nought and a date a real day-first date.
    <Theory>
    <InlineData("0 10/12/2026", "V002")>
    <InlineData("25000 31/02/2026", "V002")>
    <InlineData("abc 2026-13-40", "V002 V002")>
    Sub LienRows(ByVal strRow As String, ByVal strMsgs As String)
        Dim r = New BL_LienMarking().FnRecordValidation("s1", Keys(Lien, "001", "FD5", "5002", "GrdLienDetails_GrdXml", Liens(strRow)), "DEP")
        ' "abc 2026-13-40" fails on amount and date alike, giving two V002; 31/02/2026 fails only
        ' as a date.
        Assert.Equal({"0", strMsgs}, {r(0), Msgs(r(1))})
    End Sub

End Class
