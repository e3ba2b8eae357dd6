''************************************************************************************************
'' clsKIKAMF の呼び出し例
'' 引数の顧客企画（会社 コード 店舗 名称）を対象コード 1 件とともに登録し、読み返して表示する。
''************************************************************************************************
Module Program
    Sub Main(args As String())
        Dim clsKikamf As New clsKIKAMF.mclsKIKAMF
        clsKikamf.mcnnMate.ConnectionString = If(Environment.GetEnvironmentVariable("KIKAMF_DB"), "Data Source=127.0.0.1;Port=3307;User Id=kikamf;Password=kikamf;Database=KIKAMF")
        clsKikamf.mcnnMate.Open()
        ' args(0) to args(3) are required. Fewer arguments throw IndexOutOfRangeException, and a
        ' non-number in any of the first three makes CInt throw InvalidCastException.
        clsKikamf.mintKaisya = CInt(args(0))
        clsKikamf.mintCd = CInt(args(1))
        clsKikamf.mintTenpo = CInt(args(2))

        '' 登録
        clsKikamf.sub顧客企画_Clear_All()
        With clsKikamf.mudtKIKAMF(0)
            .mstrNM = args(3)
            ' Dates are kept as yyyyMMdd integers, so the campaign runs from today to 30 days
            ' later in that form.
            .mintSTRDATE = CInt(Format(Today, "yyyyMMdd"))
            .mintENDDATE = CInt(Format(Today.AddDays(30), "yyyyMMdd"))
            .mlngCODE = 4901234567894
            .mstrPGMID = "EXAMPLE"
        End With
        ' Both inserts share this transaction. AndAlso skips the target-code insert once the
        ' campaign insert returns False, and Commit runs only when both return True.
        clsKikamf.mtrnOracle = clsKikamf.mcnnMate.BeginTransaction()
        If clsKikamf.FncSQL_write_Exec_No(clsKikamf.fncKIKAMF_Create()) AndAlso clsKikamf.FncSQL_write_Exec_No(clsKikamf.fncKIKATR_Create(1)) Then
            clsKikamf.mtrnOracle.Commit()
            Console.WriteLine("registered")
        Else
            Console.WriteLine("not registered: see ERR.log")
        End If

        '' 読み返し
        Dim blnCheck As Boolean = clsKikamf.fncKIKAMF_Check()
        Console.WriteLine("fncKIKAMF_Check: " & blnCheck & " " & clsKikamf.mstrKikamf_Name)
        Dim blnGet As Boolean = clsKikamf.fncKIKAMF_get()
        With clsKikamf.mudtKIKAMF(0)
            Console.WriteLine("fncKIKAMF_get: " & blnGet & " " & .mintTENPO & " " & .mstrNM & " " & .mintSTRDATE & "-" & .mintENDDATE)
        End With
        Dim tblKikamf As New DataTable
        ' The store and code ranges are each the single current key, and 0 to 99999999 spans every
        ' yyyyMMdd value. The last argument is passed as the ordering clause, which sorts by the
        ' first and third columns.
        Dim blnTable As Boolean = clsKikamf.FncKIKAMF_DataTable_Get(tblKikamf, clsKikamf.mintTenpo, clsKikamf.mintTenpo, 0, 99999999, clsKikamf.mintCd, clsKikamf.mintCd, " ORDER BY 1, 3 ")
        Console.WriteLine("FncKIKAMF_DataTable_Get: " & blnTable)
        For Each rowKikamf As DataRow In tblKikamf.Rows
            Console.WriteLine("  " & String.Join(", ", rowKikamf.ItemArray))
        Next
        clsKikamf.mcnnMate.Close()
    End Sub
End Module
