'' The tests share one database: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A caller of mclsKIKAMF on the stand-in database, with empty tables and the key 1 / 100 / 5.
''' </summary>
Public MustInherit Class KikamfTest
    Implements IDisposable

    Protected ReadOnly kikamf As New mclsKIKAMF

    Protected Sub New()
        kikamf.mcnnMate.ConnectionString = If(Environment.GetEnvironmentVariable("KIKAMF_DB"), "Data Source=127.0.0.1;Port=3307;User Id=kikamf;Password=kikamf;Database=KIKAMF")
        kikamf.mcnnMate.Open()
        Assert.True(WriteAll("DELETE FROM KIKAMF", "DELETE FROM KIKATR", "DELETE FROM TENPO"))
        kikamf.mintKaisya = 1
        kikamf.mintCd = 100
        kikamf.mintTenpo = 5
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        kikamf.mcnnMate.Close()
    End Sub

    ''' <summary>
    ''' Runs the statements in one transaction, as a caller does, and commits when all succeed.
    ''' </summary>
    Protected Function WriteAll(ParamArray strSQL() As String) As Boolean
        kikamf.mtrnOracle = kikamf.mcnnMate.BeginTransaction()
        For Each strOne As String In strSQL
            If Not kikamf.FncSQL_write_Exec_No(strOne) Then Return False
        Next
        kikamf.mtrnOracle.Commit()
        Return True
    End Function

    ''' <summary>
    ''' Registers the campaign of mintCd at the store given, with fixed dates and values.
    ''' </summary>
    Protected Sub Register(intTenpo As Integer, strNM As String)
        kikamf.mintTenpo = intTenpo
        kikamf.sub顧客企画_Clear_All()
        With kikamf.mudtKIKAMF(0)
            .mstrNM = strNM
            .mintSTRDATE = 20260101
            .mintENDDATE = 20260131
            .mintHSDATE = 20260201
            .mintHEDATE = 20260228
            .mintKEIHI = 7
            .mstrMEMO1 = "memo"
            .mintTNMTNO = 3
            .mstrPGMID = "TEST"
        End With
        Assert.True(WriteAll(kikamf.fncKIKAMF_Create()))
    End Sub

    ''' <summary>
    ''' Adds the target codes of one type to the campaign of mintCd and mintTenpo.
    ''' </summary>
    Protected Sub AddCodes(intKUBN As Integer, ParamArray lngCODE() As Long)
        kikamf.sub顧客企画_Clear_All()
        kikamf.mudtKIKAMF(0).mstrPGMID = "TEST"
        For Each lngOne As Long In lngCODE
            kikamf.mudtKIKAMF(0).mlngCODE = lngOne
            Assert.True(WriteAll(kikamf.fncKIKATR_Create(intKUBN)))
        Next
    End Sub

    ''' <summary>
    ''' Each row as its values joined by spaces.
    ''' </summary>
    Protected Shared Function Lines(tbl As DataTable) As String()
        Return tbl.Rows.Cast(Of DataRow).Select(Function(row) String.Join(" ", row.ItemArray)).ToArray()
    End Function

    Protected Function Query(strSQL As String) As String()
        Dim tbl As New DataTable
        Assert.True(kikamf.FncSQL_DataTable_Get(tbl, strSQL))
        Return Lines(tbl)
    End Function
End Class
