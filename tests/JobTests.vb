''' <summary>
''' One test a job of mclsKIKAMF, as a caller uses it.
''' </summary>
Public Class JobTests
    Inherits KikamfTest

    <Fact>
    Public Sub ClearAllLeavesOneEmptyElement()
        ' The array starts with four elements and a filled name. The assertions show that
        ' Clear_All both shrinks it to one element and resets that element's name to an empty
        ' string.
        ReDim kikamf.mudtKIKAMF(3)
        kikamf.mudtKIKAMF(0).mstrNM = "old"
        kikamf.sub顧客企画_Clear_All()
        Assert.Single(kikamf.mudtKIKAMF)
        Assert.Equal("", kikamf.mudtKIKAMF(0).mstrNM)
    End Sub

    <Fact>
    Public Sub CreateRegistersTheCampaign()
        ' The single quote in the name checks that the stored name keeps the quote exactly as
        ' typed.
        Register(5, "春の'企画")
        Dim strToday As String = Format(Today, "yyyyMMdd")
        ' Expected: the key 1/5/100 from the base class, then the values Register fixes. SETDATE
        ' and KOSDATE hold today as yyyyMMdd, HENDATE holds 0, and TNMTNO 3 and PGMID TEST close
        ' the row.
        Assert.Equal({"1 5 100 春の'企画 20260101 20260131 20260201 20260228 7 memo " & strToday & " 0 " & strToday & " 3 TEST"},
                     Query("SELECT KAISYA, TENPO, CD, NM, STRDATE, ENDDATE, HSDATE, HEDATE, KEIHI, MEMO1, SETDATE, HENDATE, KOSDATE, TNMTNO, PGMID FROM KIKAMF"))
    End Sub

    <Fact>
    Public Sub CheckGivesTheNameOrEmpty()
        Register(5, "春の企画")
        Assert.True(kikamf.fncKIKAMF_Check())
        Assert.Equal("春の企画", kikamf.mstrKikamf_Name)
        ' Code 101 has no campaign, so Check must return False and also empty the name left by the
        ' previous call.
        kikamf.mintCd = 101
        Assert.False(kikamf.fncKIKAMF_Check())
        Assert.Equal("", kikamf.mstrKikamf_Name)
    End Sub

    <Fact>
    Public Sub GetFillsElementZero()
        Register(5, "春の企画")
        ' Clearing first shows that fncKIKAMF_get fills element 0 from the table, not from what
        ' Register left in memory.
        kikamf.sub顧客企画_Clear_All()
        Assert.True(kikamf.fncKIKAMF_get())
        With kikamf.mudtKIKAMF(0)
            Assert.Equal("5 春の企画 20260101 20260131 20260201 20260228 7 memo",
                         String.Join(" ", .mintTENPO, .mstrNM, .mintSTRDATE, .mintENDDATE, .mintHSDATE, .mintHEDATE, .mintKEIHI, .mstrMEMO1))
        End With
        kikamf.mintCd = 101
        Assert.False(kikamf.fncKIKAMF_get())
    End Sub

    <Fact>
    Public Sub SelectReadsTheCampaignOverItsStores()
        Register(5, "A")
        Register(6, "B")
        ' A campaign with another code at store 5 must not be read.
        kikamf.mintCd = 101
        Register(5, "other")
        kikamf.mintCd = 100
        ' Store 0 with code 100 should read both stores. Two rows give intMAXCO 1, the upper
        ' index, and the names are sorted before comparing because the row order is not fixed.
        kikamf.mintTenpo = 0
        kikamf.sub顧客企画_Clear_All()
        Dim intMAXCO As Integer = -1
        Assert.True(kikamf.fncKIKAMF_Select(intMAXCO))
        Assert.Equal(1, intMAXCO)
        Assert.Equal({"5 A", "6 B"}, kikamf.mudtKIKAMF.Select(Function(udt) udt.mintTENPO & " " & udt.mstrNM).OrderBy(Function(str) str))
    End Sub

    <Fact>
    Public Sub IndexGetListsACodeRange()
        ' Codes are registered as 20, 10, 10, 30. The expected lines show the range 10 to 20
        ' includes both ends, drops 30, and comes back sorted by code and then by store.
        kikamf.mintCd = 20
        Register(5, "B")
        kikamf.mintCd = 10
        Register(6, "A6")
        Register(5, "A5")
        kikamf.mintCd = 30
        Register(5, "C")
        Dim tbl As New DataTable
        Assert.True(kikamf.fncSQL_DataTable_Index_Get(tbl, 10, 20))
        Assert.Equal({"10 5 A5", "10 6 A6", "20 5 B"}, Lines(tbl))
    End Sub

    <Fact>
    Public Sub DataTableGetSearchesWithStoreNames()
        ' Store 5 is named for company 1. Store 7 is named only for company 2, so its row must
        ' show an empty name. Store 99999 has no TENPO row yet shows 全店対象.
        Assert.True(WriteAll("INSERT INTO TENPO (KAISYA, CD, NM) VALUES (1, 5, '渋谷店')",
                             "INSERT INTO TENPO (KAISYA, CD, NM) VALUES (2, 7, '他社の店')"))
        Register(5, "A")
        Register(7, "B")
        Register(99999, "C")
        ' Store 4 falls below the store range 5 to 99999. Moving store 6's STRDATE to 20260102
        ' puts it outside the date range 20260101 to 20260101.
        Register(4, "out of the store range")
        Register(6, "out of the date range")
        Assert.True(WriteAll("UPDATE KIKAMF SET STRDATE = 20260102 WHERE TENPO = 6"))
        kikamf.mintCd = 200
        Register(5, "out of the code range")
        Dim tbl As New DataTable
        ' TENPO DESC makes the expected order 99999, 7, 5.
        Assert.True(kikamf.FncKIKAMF_DataTable_Get(tbl, 5, 99999, 20260101, 20260101, 100, 100, " ORDER BY TENPO DESC"))
        Assert.Equal({"99999 全店対象 100 C 20260101 20260131 20260201 20260228 7 memo",
                      "7   100 B 20260101 20260131 20260201 20260228 7 memo",
                      "5 渋谷店 100 A 20260101 20260131 20260201 20260228 7 memo"}, Lines(tbl))
    End Sub

    <Fact>
    Public Sub UpdateWritesOnlyTheChosenColumnGroups()
        Register(5, "A")
        With kikamf.mudtKIKAMF(0)
            .mstrNM = "B"
            .mintSTRDATE = 20270101
            .mintENDDATE = 20270131
            .mintHSDATE = 20270201
            .mintHEDATE = 20270228
            .mintKEIHI = 8
            .mstrMEMO1 = "new"
            .mintTNMTNO = 4
            .mstrPGMID = "UPD"
        End With
        Const strColumns As String = "SELECT NM, STRDATE, ENDDATE, HSDATE, HEDATE, KEIHI, MEMO1, HENDATE, TNMTNO, PGMID FROM KIKAMF"
        Dim strToday As String = Format(Today, "yyyyMMdd")
        ' With flags 3, 5 and 7, the expected row changes NM, HSDATE/HEDATE and MEMO1, plus
        ' HENDATE, TNMTNO and PGMID. STRDATE/ENDDATE and KEIHI keep Register's values.
        kikamf.mbln有効(3) = True
        kikamf.mbln有効(5) = True
        kikamf.mbln有効(7) = True
        Assert.True(WriteAll(kikamf.fncKIKAMF_UPDATE()))
        Assert.Equal({"B 20260101 20260131 20270201 20270228 7 new " & strToday & " 4 UPD"}, Query(strColumns))
        ' With only flags 4 and 6 on, STRDATE/ENDDATE and KEIHI change. The new name C must not be
        ' written.
        Array.Clear(kikamf.mbln有効)
        kikamf.mbln有効(4) = True
        kikamf.mbln有効(6) = True
        kikamf.mudtKIKAMF(0).mstrNM = "C"
        Assert.True(WriteAll(kikamf.fncKIKAMF_UPDATE()))
        Assert.Equal({"B 20270101 20270131 20270201 20270228 8 new " & strToday & " 4 UPD"}, Query(strColumns))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheCampaign()
        ' Only the store 5 row should go, because mintTenpo stays at the last store registered.
        Register(6, "B")
        Register(5, "A")
        Assert.True(WriteAll(kikamf.fncKIKAMF_DELETE()))
        Assert.Equal({"6 B"}, Query("SELECT TENPO, NM FROM KIKAMF"))
    End Sub

    <Fact>
    Public Sub KikatrCreateAddsATargetCode()
        ' The kind 2 and the code land in KUBN and CODE, beside the key from the base class.
        AddCodes(2, 4901234567894)
        Assert.Equal({"1 5 100 2 4901234567894 TEST"}, Query("SELECT KAISYA, TENPO, CD, KUBN, CODE, PGMID FROM KIKATR"))
    End Sub

    <Fact>
    Public Sub KikatrDeleteRemovesTheCodesOfOneType()
        AddCodes(1, 10, 20)
        AddCodes(2, 10)
        ' Only kind 1 rows are removed, and the kind 2 row with the same code 10 stays.
        Assert.True(WriteAll(kikamf.fncKIKATR_DELETE(1)))
        Assert.Equal({"2 10"}, Query("SELECT KUBN, CODE FROM KIKATR"))
    End Sub

    <Fact>
    Public Sub KmfCountCountsTypeOneItems()
        AddCodes(1, 10, 20)
        AddCodes(2, 30)
        ' Two kind 1 codes and one kind 2 code give a count of 2.
        Assert.True(kikamf.fncKIKATR_KMF_Count())
        Assert.Equal(2, kikamf.mintKIKATR_MAX)
    End Sub

    <Fact>
    Public Sub KikatrDataTableGetListsTheCodesOfOneType()
        ' Codes added as 30 and then 10 must come back in ascending order, with the second column
        ' 0 in each row.
        AddCodes(1, 30, 10)
        AddCodes(2, 20)
        Dim tbl As New DataTable
        Assert.True(kikamf.fncSQL_KIKATR_DataTable_Get(tbl, 1))
        Assert.Equal({"10 0", "30 0"}, Lines(tbl))
    End Sub

    <Fact>
    Public Sub AnyQueryFillsATable()
        Register(5, "A")
        ' The result is kept in mDBTable rather than in a table argument. The later Query shows
        ' the row itself is unchanged.
        Assert.True(kikamf.fncSQL_DataTable_EXEC("SELECT TENPO, NM FROM KIKAMF"))
        Assert.Equal({"5 A"}, Lines(kikamf.mDBTable))
        Assert.Equal({"100 A"}, Query("SELECT CD, NM FROM KIKAMF"))
    End Sub
End Class
