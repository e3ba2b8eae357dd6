''' <summary>
''' The rules and error paths that the jobs rest on.
''' </summary>
Public Class RuleTests
    Inherits KikamfTest

    ''' <summary>
    ''' This is the same path mclsCommDB writes to, the running program's folder. The file grows
    ''' across runs, so the assertions look for a unique GUID rather than the whole file.
    ''' </summary>
    Private Shared ReadOnly strLogFile As String = IO.Path.Combine(AppContext.BaseDirectory, "ERR.log")

    ''' <summary>
    ''' Runs the action and returns what it wrote to standard error.
    ''' </summary>
    Private Shared Function StdErr(act As Action) As String
        Dim swErr As New IO.StringWriter
        Dim twOld As IO.TextWriter = Console.Error
        ' Console.Error is swapped for the whole process, which holds only because the tests run
        ' one at a time. Finally restores it even when an assertion inside act fails.
        Console.SetError(swErr)
        Try
            act()
        Finally
            Console.SetError(twOld)
        End Try
        Return swErr.ToString()
    End Function

    Private Shared Function Count(strIn As String, strWhat As String) As Integer
        ' Splits on the whole string: "ab ab" split on "ab" gives 3 pieces, which counts as 2
        ' occurrences.
        Return strIn.Split(strWhat).Length - 1
    End Function

    <Fact>
    Public Sub StoreZeroMeansAnyStoreInReadsButAnExactStoreInWrites()
        Register(5, "A")
        AddCodes(1, 10)
        ' With store 0, Check, get and KMF_Count all find store 5's rows. The KIKATR table read
        ' instead matches store 0 exactly and returns nothing.
        kikamf.mintTenpo = 0
        Assert.True(kikamf.fncKIKAMF_Check())
        Assert.Equal("A", kikamf.mstrKikamf_Name)
        Assert.True(kikamf.fncKIKAMF_get())
        Assert.Equal(5, kikamf.mudtKIKAMF(0).mintTENPO)
        Assert.True(kikamf.fncKIKATR_KMF_Count())
        Assert.Equal(1, kikamf.mintKIKATR_MAX)
        Dim tbl As New DataTable
        Assert.True(kikamf.fncSQL_KIKATR_DataTable_Get(tbl, 1))
        Assert.Empty(tbl.Rows)
        kikamf.mbln有効(3) = True
        kikamf.mudtKIKAMF(0).mstrNM = "B"
        ' All three writes run, yet both rows stay, so none of them matched store 0.
        Assert.True(WriteAll(kikamf.fncKIKAMF_UPDATE(), kikamf.fncKIKAMF_DELETE(), kikamf.fncKIKATR_DELETE(1)))
        Assert.Equal({"5 A"}, Query("SELECT TENPO, NM FROM KIKAMF"))
        Assert.Equal({"10"}, Query("SELECT CODE FROM KIKATR"))
    End Sub

    <Fact>
    Public Sub SelectFiltersByMintTenpo()
        Register(5, "A")
        Register(6, "B")
        Dim intMAXCO As Integer
        ' mintTenpo is 6 after the last Register, so only B is read and intMAXCO is 0. Store 0
        ' then reads both stores.
        kikamf.sub顧客企画_Clear_All()
        Assert.True(kikamf.fncKIKAMF_Select(intMAXCO))
        Assert.Equal(0, intMAXCO)
        Assert.Equal("B", kikamf.mudtKIKAMF(0).mstrNM)
        kikamf.mintTenpo = 0
        Assert.True(kikamf.fncKIKAMF_Select(intMAXCO))
        Assert.Equal(1, intMAXCO)
    End Sub

    <Fact>
    Public Sub ReadsThatFailBeforeAnyReaderReturnFalse()
        ' With the connection closed, each read fails before any reader exists and must return
        ' False rather than throw.
        kikamf.mcnnMate.Close()
        Dim intMAXCO As Integer
        Assert.False(kikamf.fncKIKAMF_Check())
        Assert.False(kikamf.fncKIKAMF_get())
        Assert.False(kikamf.fncKIKATR_KMF_Count())
        Assert.False(kikamf.fncKIKAMF_Select(intMAXCO))
        Assert.False(kikamf.fncSQL_DataTable_Index_Get(New DataTable, 10, 20))
    End Sub

    <Fact>
    Public Sub FailedWriteRollsBackTheWholeTransaction()
        Register(6, "kept")
        kikamf.mintTenpo = 5
        ' The insert at store 5 is visible to Check inside the open transaction. After the failing
        ' UPDATE, Check no longer sees it, so the whole transaction was rolled back, not just the
        ' failing statement.
        kikamf.mtrnOracle = kikamf.mcnnMate.BeginTransaction()
        Assert.True(kikamf.FncSQL_write_Exec_No(kikamf.fncKIKAMF_Create()))
        Assert.True(kikamf.fncKIKAMF_Check())
        Assert.False(kikamf.FncSQL_write_Exec_No("UPDATE NO_SUCH_TABLE SET NM = 'x'"))
        Assert.False(kikamf.fncKIKAMF_Check())
        Assert.Equal({"6 kept"}, Query("SELECT TENPO, NM FROM KIKAMF"))
    End Sub

    <Fact>
    Public Sub FailedWriteIsLoggedByTheRoutineAutoRunChooses()
        ' The GUID makes each statement unique, so the log must hold it exactly once. Standard
        ' error holds it once when gblnAutoRun is False and never when it is True.
        For Each blnAutoRun As Boolean In {False, True}
            kikamf.gblnAutoRun = blnAutoRun
            Dim strBad As String = "UPDATE NO_SUCH_TABLE SET NM = '" & Guid.NewGuid().ToString() & "'"
            Dim strErr As String = StdErr(Sub() Assert.False(WriteAll(strBad)))
            Assert.Equal(1, Count(IO.File.ReadAllText(strLogFile), strBad))
            Assert.Equal(If(blnAutoRun, 0, 1), Count(strErr, strBad))
        Next
    End Sub

    <Fact>
    Public Sub FailedQueryReturnsFalseAndIsLogged()
        ' A good query fills mDBTable first, so a later check can show that a failed
        ' fncSQL_DataTable_EXEC leaves that earlier result in place.
        Assert.True(kikamf.fncSQL_DataTable_EXEC("SELECT 1 AS ONE FROM DUAL"))
        Dim strBad As String = "SELECT '" & Guid.NewGuid().ToString() & "' FROM NO_SUCH_TABLE"
        Dim tbl As New DataTable
        Dim strErr As String = StdErr(Sub()
                                          Assert.False(kikamf.FncSQL_DataTable_Get(tbl, strBad))
                                          Assert.False(kikamf.fncSQL_DataTable_EXEC(strBad))
                                      End Sub)
        Assert.Equal({"1"}, Lines(kikamf.mDBTable))
        ' Each of the two failures is written once to standard error and once to the log.
        Assert.Equal(2, Count(strErr, strBad))
        Assert.Equal(2, Count(IO.File.ReadAllText(strLogFile), strBad))
    End Sub
End Class
