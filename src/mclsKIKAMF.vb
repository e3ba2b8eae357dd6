' Reads and writes rows of the Oracle tables KIKAMF and KIKATR for a record key (company, code,
' store) held in public fields. A caller opens mcnnMate, sets the key fields and usually prepares
' mudtKIKAMF(0) with sub顧客企画_Clear_All. It then either calls a read method that fills mudtKIKAMF,
' a public field or a DataTable, or calls a builder that returns INSERT, UPDATE or DELETE text to
' pass to FncSQL_write_Exec_No inside mtrnOracle. Every query runs through the one command object
' mcmdMate. Single-row reads share the reader field drdMate: fncSQL_Read_Exec opens it and the
' calling method closes it. Database errors are logged through mobjcommDB and reported as False
' rather than thrown.
Imports System.Data
Imports System.Data.OracleClient
''************************************************************************************************
'' 顧客企画クラス
''************************************************************************************************

Public Class mclsKIKAMF
    '' コネクション
    Public mcnnMate As New OracleConnection '// MATE用

    '' トランザクション
    Public mtrnOracle As OracleClient.OracleTransaction

    '' DBクラス 共通
    Public mobjcommDB As New clsCommDB.mclsCommDB

    ''' <summary>
    ''' Key of the current record: mintKaisya, mintCd and mintTenpo are concatenated into every
    ''' query and statement below. Assigning Nothing to an Integer gives 0. A mintTenpo of 0 makes
    ''' the read methods drop the TENPO condition, but the UPDATE, DELETE and KIKATR statements
    ''' still compare TENPO = 0.
    ''' </summary>
    Public mintKaisya As Integer = Nothing
    Public mintCd As Integer = Nothing
    Public mintTenpo As Integer = Nothing
    ''' <summary>
    ''' Set by fncKIKAMF_Check to the first matching NM, or to an empty string when nothing matches
    ''' or the query fails.
    ''' </summary>
    Public mstrKikamf_Name As String = Nothing
    Public mintCD_From As Integer = Nothing
    Public mintCD_To As Integer = Nothing
    Public mintKIKAMF_MAX As Integer = Nothing
    ''' <summary>
    ''' Set by fncKIKATR_KMF_Count to the number of KIKATR rows with KUBN 1 for the current key, or
    ''' 0 if the count could not be read.
    ''' </summary>
    Public mintKIKATR_MAX As Integer = Nothing
    Public mlngTANTO As Long = Nothing

    '' テーブル
    Public mDBTable As New DataTable                ''DBから取得用テーブル
    ''' <summary>
    ''' When True, FncSQL_write_Exec_No logs a failed write through psbログ出力ERR_LOG instead of
    ''' psbログ出力ERR.
    ''' </summary>
    Public gblnAutoRun As Boolean = False
    '' 顧客企画データ
    Public Structure Data
        Public mintKAISYA As Integer    '// C_会社区分
        Public mintTENPO As Integer    '// C_店舗コード
        Public mintCD As Integer    '// C_コード区分
        Public mstrNM As String  '// C_名称
        Public mintSTRDATE As Integer    '// C_開始日付
        Public mintENDDATE As Integer    '// C_終了日付
        Public mintHSDATE As Integer    '// C_計上等開始日付
        Public mintHEDATE As Integer    '// C_計上等終了日付
        Public mintKEIHI As Integer    '// C_経費科目
        Public mstrMEMO1 As String    '// C_メモ１
        ''' <summary>
        ''' Used only by fncKIKATR_Create as the KIKATR CODE value; no read method here fills it.
        ''' </summary>
        Public mlngCODE As Long    '// C_コード
        ''' <summary>
        ''' mintTNMTNO and mstrPGMID are never read from the database in this class. The caller must
        ''' fill them before the INSERT and UPDATE builders, which write them to TNMTNO and PGMID.
        ''' </summary>
        Public mintTNMTNO As Integer
        Public mstrPGMID As String    '// C_PGMID
    End Structure
    ''' <summary>
    ''' Working records. The read-one and builder methods touch only element 0, so the array needs
    ''' at least one element first. fncKIKAMF_Select resizes it to one element per row read.
    ''' </summary>
    Public mudtKIKAMF() As Data
    ''' <summary>
    ''' Per-column update switches with indices 0 to 50. fncKIKAMF_UPDATE reads only 3 (NM), 4
    ''' (STRDATE/ENDDATE), 5 (HSDATE/HEDATE), 6 (KEIHI) and 7 (MEMO1). Nothing here resets them, so
    ''' flags set for one update stay set for the next.
    ''' </summary>
    Public mbln有効(50) As Boolean
    '' クラス内定数
    Private Const mstrPGMID As String = "clsKIKAMF"        '' このクラスのＩＤ
    Private Const C_新規 As Integer = 1
    Private Const C_変更 As Integer = 2
    Private Const C_削除 As Integer = 3

    '' ＳＱＬコマンド（Ｐｌｕｓわくわく用）
    Private mcmdMate As New OracleClient.OracleCommand

    '' データリーダー
    Private drdMate As OracleClient.OracleDataReader
    ''
    ''********************************************************************************
    ''    機能｜顧客企画登録データをチェック(KIKAMF)
    ''  戻り値｜True:正常  False:異常
    ''********************************************************************************
    Public Function fncKIKAMF_Check() As Boolean

        Dim strSQL As String = ""
        Dim rtn As Boolean = False

        ' Builds a one-row probe: ROWNUM = 1 stops at the first match. Example: mintKaisya 1,
        ' mintCd 5, mintTenpo 0 gives WHERE KAISYA = 1 AND CD = 5 AND ROWNUM = 1, so a row for any
        ' store satisfies it. With mintTenpo 12, AND TENPO = 12 is added.
        strSQL = " SELECT "
        strSQL = strSQL & "  NVL(NM, ' ') AS NM "
        strSQL = strSQL & " FROM KIKAMF "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA = " & mintKaisya
        strSQL = strSQL & "   AND CD     = " & mintCd
        If mintTenpo <> 0 Then
            strSQL = strSQL & "   AND TENPO  = " & mintTenpo
        End If
        strSQL = strSQL & " AND ROWNUM = 1 "

        ' Cleared before the query so a name from an earlier call never survives a miss.
        mstrKikamf_Name = ""
        ' rtn is False both when no row matches and when the query throws, so True means a
        ' matching record exists.
        rtn = fncSQL_Read_Exec(strSQL)
        If rtn = True Then
            With drdMate
                If .Read Then
                    mstrKikamf_Name = drdMate.Item("NM").ToString
                End If
            End With
        End If
        ' fncSQL_Read_Exec leaves the shared reader open even when it returns False, so it is
        ' closed here on every path.
        If drdMate IsNot Nothing Then drdMate.Close()
        Return rtn
    End Function
    ''
    ''********************************************************************************************
    ''  機能｜顧客企画登録データから対象のデータを取得
    ''  戻値｜True:成功 , False:失敗
    ''********************************************************************************************
    Public Function fncKIKAMF_get() As Boolean
        Dim strSQL As String = ""
        Dim rtn As Boolean = False

        fncKIKAMF_get = False

        ' Same key filter and ROWNUM = 1 as fncKIKAMF_Check. NVL turns null numbers into 0 and
        ' null text into one space, so the Item assignments below never receive DBNull.
        strSQL = " SELECT "
        strSQL = strSQL & "  NVL(TENPO     ,0   ) AS TENPO "
        strSQL = strSQL & " ,NVL(NM        ,' ' ) AS NM "
        strSQL = strSQL & " ,NVL(STRDATE   ,0   ) AS STRDATE "
        strSQL = strSQL & " ,NVL(ENDDATE   ,0   ) AS ENDDATE "
        strSQL = strSQL & " ,NVL(HSDATE    ,0   ) AS HSDATE "
        strSQL = strSQL & " ,NVL(HEDATE    ,0   ) AS HEDATE "
        strSQL = strSQL & " ,NVL(KEIHI     ,0   ) AS KEIHI "
        strSQL = strSQL & " ,NVL(MEMO1     ,' ' ) AS MEMO1 "
        strSQL = strSQL & " FROM KIKAMF "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA  = " & mintKaisya
        strSQL = strSQL & "    AND CD     = " & mintCd
        If mintTenpo <> 0 Then
            strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        End If
        strSQL = strSQL & " AND ROWNUM = 1 "
        '' レコード取得 (PLUSわくわく)
        rtn = fncSQL_Read_Exec(strSQL)
        If rtn = True Then
            With drdMate
                If .Read Then
                    ' Writes only into element 0, so mudtKIKAMF must already hold an element. That
                    ' element's KAISYA, CD, CODE, TNMTNO and PGMID members keep their earlier
                    ' values.
                    mudtKIKAMF(0).mintTENPO = drdMate.Item("TENPO")                  '// C_店舗コード
                    mudtKIKAMF(0).mstrNM = drdMate.Item("NM")               '// C_名称
                    mudtKIKAMF(0).mintSTRDATE = drdMate.Item("STRDATE")               '// C_開始日付
                    mudtKIKAMF(0).mintENDDATE = drdMate.Item("ENDDATE")               '// C_終了日付
                    mudtKIKAMF(0).mintHSDATE = drdMate.Item("HSDATE")                '// C_計上等開始日付
                    mudtKIKAMF(0).mintHEDATE = drdMate.Item("HEDATE")                '// C_計上等終了日付
                    mudtKIKAMF(0).mintKEIHI = drdMate.Item("KEIHI")               '// C_経費科目
                    mudtKIKAMF(0).mstrMEMO1 = drdMate.Item("MEMO1")               '// C_メモ１
                    fncKIKAMF_get = True
                Else
                    fncKIKAMF_get = False
                End If
            End With
        End If
        If drdMate IsNot Nothing Then drdMate.Close()
        Return fncKIKAMF_get
    End Function
    ''' <summary>
    ''' Same columns and key filter as fncKIKAMF_get but with no ROWNUM limit, so every matching row
    ''' is loaded into mudtKIKAMF.
    ''' </summary>
    Public Function fncKIKAMF_Select(ByRef intMAXCO As Integer) As Boolean
        ' This local reader hides the drdMate field, so this method neither uses nor disturbs the
        ' shared reader.
        Dim drdMate As OracleDataReader = Nothing                 'リーダー
        Dim intCO As Integer
        Dim strSQL As String = ""
        fncKIKAMF_Select = False
        strSQL = " SELECT "
        strSQL = strSQL & "  NVL(TENPO     ,0   ) AS TENPO "
        strSQL = strSQL & " ,NVL(NM        ,' ' ) AS NM "
        strSQL = strSQL & " ,NVL(STRDATE   ,0   ) AS STRDATE "
        strSQL = strSQL & " ,NVL(ENDDATE   ,0   ) AS ENDDATE "
        strSQL = strSQL & " ,NVL(HSDATE    ,0   ) AS HSDATE "
        strSQL = strSQL & " ,NVL(HEDATE    ,0   ) AS HEDATE "
        strSQL = strSQL & " ,NVL(KEIHI     ,0   ) AS KEIHI "
        strSQL = strSQL & " ,NVL(MEMO1     ,' ' ) AS MEMO1 "
        strSQL = strSQL & " FROM KIKAMF "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA  = " & mintKaisya
        strSQL = strSQL & "    AND CD     = " & mintCd
        If mintTenpo <> 0 Then
            strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        End If
        '******************************************************************************
        '   レコードを取得する
        '******************************************************************************
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            drdMate = mcmdMate.ExecuteReader                      ''スキーマー
            intCO = 0
            With drdMate
                Do Until .Read = False
                    ' ReDim Preserve grows the array by one per row. With three rows the length
                    ' goes 1, 2, 3 and intMAXCO ends at 2, the last index. With no rows the loop
                    ' never runs: intMAXCO keeps the caller's value, mudtKIKAMF keeps its previous
                    ' contents, and the function still returns True.
                    ReDim Preserve mudtKIKAMF(intCO)
                    mudtKIKAMF(intCO).mintTENPO = drdMate.Item("TENPO")                  '// C_店舗コード
                    mudtKIKAMF(intCO).mstrNM = drdMate.Item("NM")               '// C_名称
                    mudtKIKAMF(intCO).mintSTRDATE = drdMate.Item("STRDATE")               '// C_開始日付
                    mudtKIKAMF(intCO).mintENDDATE = drdMate.Item("ENDDATE")               '// C_終了日付
                    mudtKIKAMF(intCO).mintHSDATE = drdMate.Item("HSDATE")                '// C_計上等開始日付
                    mudtKIKAMF(intCO).mintHEDATE = drdMate.Item("HEDATE")                '// C_計上等終了日付
                    mudtKIKAMF(intCO).mintKEIHI = drdMate.Item("KEIHI")               '// C_経費科目
                    mudtKIKAMF(intCO).mstrMEMO1 = drdMate.Item("MEMO1")               '// C_メモ１
                    intMAXCO = intCO
                    intCO = intCO + 1
                Loop
            End With
            fncKIKAMF_Select = True
        Catch objError As Exception
            ' The exception is logged with the SQL text and swallowed; rows read before the
            ' failure stay in mudtKIKAMF.
            Call mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            fncKIKAMF_Select = False
        End Try

        '******************************************************************************
        '   後始末
        '******************************************************************************
        If drdMate IsNot Nothing Then drdMate.Close()                 'リーダークローズ

    End Function

    '********************************************************************************************
    '  機能｜低優先度 SQL発行戻り値をデータテーブルで取得
    '  戻値｜True:成功 , False:失敗
    '********************************************************************************************
    Public Function fncSQL_DataTable_Index_Get(ByRef DBTable As DataTable, ByVal intCD_S As Integer, ByVal intCD_E As Integer) As Boolean

        Dim strSQL As String = ""

        fncSQL_DataTable_Index_Get = False
        '' ＳＱＬ文の生成
        strSQL = " SELECT NVL(CD, 0) AS CD, NVL(TENPO ,0) AS TENPO ,NVL(NM, ' ') AS NM "
        ' BETWEEN is inclusive. intCD_S 1 and intCD_E 10 return codes 1 through 10 for the company
        ' across all stores. ORDER BY 1, 2 uses select-list positions, so rows sort by CD, then
        ' TENPO.
        strSQL = strSQL & "FROM KIKAMF WHERE KAISYA = " & mintKaisya
        strSQL = strSQL & " AND CD BETWEEN " & intCD_S & " AND " & intCD_E
        strSQL = strSQL & " ORDER BY 1, 2 "
        DBTable.Clear()
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            ' Uses the shared drdMate field, replacing whatever reader it held from an earlier
            ' call.
            drdMate = mcmdMate.ExecuteReader
            DBTable.Clear()
            DBTable.Load(drdMate, LoadOption.OverwriteChanges)
            fncSQL_DataTable_Index_Get = True
        Catch ex As Exception
            '' エラーログ出力

            Call mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            fncSQL_DataTable_Index_Get = False
        End Try
        '// リーダークローズ
        If drdMate IsNot Nothing AndAlso drdMate.IsClosed = False Then drdMate.Close()

        Return fncSQL_DataTable_Index_Get

    End Function
    ''********************************************************************************
    ''　　機能｜顧客企画登録INSERT文作成(KIKAMF)
    ''  戻り値｜SQL文字列
    ''********************************************************************************
    Public Function fncKIKAMF_Create() As String
        ' Builds the text of a one-row INSERT from the key fields and element 0; nothing runs
        ' here. The caller passes the result to FncSQL_write_Exec_No.
        Dim strSQL As String = ""
        Dim intCO As Integer = 0
        strSQL = ""
        strSQL = strSQL & " INSERT  INTO  KIKAMF  ( "
        strSQL = strSQL & "   KAISYA "        '// C_会社区分
        strSQL = strSQL & "  ,TENPO "        '// C_店舗コード
        strSQL = strSQL & "  ,CD "        '// C_コード区分
        strSQL = strSQL & "  ,NM "        '// C_名称
        strSQL = strSQL & "  ,STRDATE "        '// C_開始日付
        strSQL = strSQL & "  ,ENDDATE "        '// C_終了日付
        strSQL = strSQL & "  ,HSDATE "        '// C_計上等開始日付
        strSQL = strSQL & "  ,HEDATE "        '// C_計上等終了日付
        strSQL = strSQL & "  ,KEIHI "        '// C_経費科目
        strSQL = strSQL & "  ,MEMO1 "        '// C_メモ１
        strSQL = strSQL & "  ,SETDATE "        '// C_設定日
        strSQL = strSQL & "  ,HENDATE "
        strSQL = strSQL & "  ,KOSDATE "        '// C_更新日
        strSQL = strSQL & "  ,KOSTIME "        '// C_更新時刻
        strSQL = strSQL & "  ,TNMTNO  "
        strSQL = strSQL & "  ,PGMID "        '// C_PGMID
        strSQL = strSQL & "  )  VALUES  ( "
        strSQL = strSQL & "    " & mintKaisya                                  '// C_会社区分
        strSQL = strSQL & "  , " & mintTenpo
        strSQL = strSQL & "  , " & mintCd
        ' Single quotes are doubled to form the SQL literal: a value ab'c becomes 'ab''c'.
        strSQL = strSQL & "  , '" & Replace(mudtKIKAMF(intCO).mstrNM, "'", "''") & "'"       '// C_名称
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintSTRDATE
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintENDDATE
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintHSDATE
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintHEDATE
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintKEIHI
        strSQL = strSQL & "  , '" & Replace(mudtKIKAMF(intCO).mstrMEMO1, "'", "''") & "'"       '// C_メモ１
        ' SETDATE and KOSDATE get today's date as an unquoted yyyyMMdd number. HENDATE starts at 0
        ' and is set only by fncKIKAMF_UPDATE.
        strSQL = strSQL & "  , " & Format(Now, "yyyyMMdd")       '// C_設定日
        strSQL = strSQL & "  ,0 "
        strSQL = strSQL & "  , " & Format(Now, "yyyyMMdd")       '// C_更新日
        ' HHmmss is inserted unquoted, so 09:05:07 becomes the literal 090507, which Oracle reads
        ' as the number 90507.
        strSQL = strSQL & "  , " & Format(Now, "HHmmss")       '// C_更新時刻
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintTNMTNO
        ' Trim is called on mstrPGMID, so it must be set and not Nothing before this builder runs.
        strSQL = strSQL & "  , '" & mudtKIKAMF(intCO).mstrPGMID.Trim & "'"       '// C_PGMID
        strSQL = strSQL & "  ) "
        Return strSQL
    End Function
    ''********************************************************************************
    ''　　機能｜顧客企画登録UPDATE文作成(KIKAMF)
    ''  戻り値｜SQL文字列
    ''********************************************************************************
    Public Function fncKIKAMF_UPDATE() As String
        Dim strSQL As String = ""
        Dim intCO As Integer = 0

        strSQL = ""
        ' HENDATE is always the first SET item and carries no comma, so every optional column
        ' after it can start with a comma. Example: with only mbln有効(3) and mbln有効(7) True, the
        ' statement sets HENDATE, KOSDATE, KOSTIME, NM, MEMO1, TNMTNO and PGMID.
        strSQL = strSQL & " UPDATE KIKAMF  SET "
        strSQL = strSQL & "  HENDATE = " & Format(Now, "yyyyMMdd")
        strSQL = strSQL & " ,KOSDATE = " & Format(Now, "yyyyMMdd")     '// C_更新日
        strSQL = strSQL & " ,KOSTIME = " & Format(Now, "HHmmss")     '// C_更新時刻
        If mbln有効(3) = True Then
            strSQL = strSQL & "  ,NM   = '" & Replace(mudtKIKAMF(intCO).mstrNM, "'", "''") & "'"    '// C_名称
        End If
        If mbln有効(4) = True Then
            ' STRDATE and ENDDATE share switch 4, just as HSDATE and HEDATE share switch 5.
            strSQL = strSQL & " ,STRDATE = " & mudtKIKAMF(intCO).mintSTRDATE     '// C_開始日付
            strSQL = strSQL & " ,ENDDATE = " & mudtKIKAMF(intCO).mintENDDATE     '// C_終了日付
        End If
        If mbln有効(5) = True Then
            strSQL = strSQL & " ,HSDATE  = " & mudtKIKAMF(intCO).mintHSDATE     '// C_計上等開始日付
            strSQL = strSQL & " ,HEDATE  = " & mudtKIKAMF(intCO).mintHEDATE     '// C_計上等終了日付
        End If
        If mbln有効(6) = True Then
            strSQL = strSQL & " ,KEIHI   =" & mudtKIKAMF(intCO).mintKEIHI    '// C_経費科目
        End If
        If mbln有効(7) = True Then
            strSQL = strSQL & " ,MEMO1   ='" & Replace(mudtKIKAMF(intCO).mstrMEMO1, "'", "''") & "'"    '// C_メモ１
        End If
        ' TNMTNO and PGMID are written on every update whatever the switches say.
        strSQL = strSQL & " ,TNMTNO = " & mudtKIKAMF(intCO).mintTNMTNO
        strSQL = strSQL & " ,PGMID  = '" & mudtKIKAMF(intCO).mstrPGMID.Trim & "'"       '// C_PGMID
        strSQL = strSQL & "  WHERE "
        ' TENPO is compared exactly, so a mintTenpo of 0 matches only rows stored with TENPO 0,
        ' unlike the read methods, which then ignore the store.
        strSQL = strSQL & "        KAISYA = " & mintKaisya
        strSQL = strSQL & "    AND    CD  = " & mintCd
        strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        Return strSQL
    End Function
    ''********************************************************************************
    ''　　機能｜顧客企画登録DELETE文作成(KIKAMF)
    ''  戻り値｜SQL文字列
    ''********************************************************************************
    Public Function fncKIKAMF_DELETE() As String
        Dim strSQL As String = ""

        strSQL = ""
        ' Removes the KIKAMF row for the exact key. KIKATR rows for the same key are removed
        ' separately, one KUBN at a time, by fncKIKATR_DELETE.
        strSQL = strSQL & "DELETE FROM KIKAMF "
        strSQL = strSQL & "  WHERE "
        strSQL = strSQL & "        KAISYA = " & mintKaisya
        strSQL = strSQL & "    AND CD     = " & mintCd
        strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        Return strSQL
    End Function
    Public Function FncKIKAMF_DataTable_Get(ByRef DataTable As System.Data.DataTable, ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, ByVal intDate_S As Integer, ByVal intDate_E As Integer, ByVal intKikaku_S As Integer, ByVal intKikaku_E As Integer, ByVal strOrder As String) As Boolean
        Dim strSQL As String = ""
        ' Lists KIKAMF rows of the company within inclusive store, code and start-date ranges,
        ' with the store name joined in.
        strSQL = strSQL & " SELECT "
        strSQL = strSQL & "  NVL(A.TENPO    ,0  ) AS TENPO   "
        ' The store name comes from the TENPO table, except that TENPO 99999 returns a fixed label
        ' instead of the joined name.
        strSQL = strSQL & " ,DECODE(NVL(A.TENPO,0),99999,'全店対象',NVL(B.NM       ,' ')) AS TENPONM "
        strSQL = strSQL & " ,NVL(A.CD       ,  0) AS CD      "
        strSQL = strSQL & " ,NVL(A.NM       ,' ') AS NM      "
        strSQL = strSQL & " ,NVL(A.STRDATE  ,0  ) AS STRDATE "
        strSQL = strSQL & " ,NVL(A.ENDDATE  ,0  ) AS ENDDATE "
        strSQL = strSQL & " ,NVL(A.HSDATE   ,0  ) AS HSDATE  "
        strSQL = strSQL & " ,NVL(A.HEDATE   ,0  ) AS HEDATE  "
        strSQL = strSQL & " ,NVL(A.KEIHI    ,0  ) AS KEIHI   "
        strSQL = strSQL & " ,NVL(A.MEMO1    ,' ') AS MEMO1   "
        strSQL = strSQL & " FROM KIKAMF A , TENPO B "
        strSQL = strSQL & " WHERE A.KAISYA = " & mintKaisya
        ' The (+) marks make TENPO an outer join, so a KIKAMF row with no matching store still
        ' appears, with TENPONM set to one space.
        strSQL = strSQL & " AND   A.KAISYA =  B.KAISYA(+) "
        strSQL = strSQL & " AND   A.TENPO  =  B.CD(+) "
        strSQL = strSQL & " AND A.TENPO   BETWEEN  " & intTenpo_S & " AND " & intTenpo_E
        strSQL = strSQL & " AND A.CD      BETWEEN  " & intKikaku_S & " AND " & intKikaku_E
        strSQL = strSQL & " AND A.STRDATE BETWEEN  " & intDate_S & " AND " & intDate_E
        ' strOrder is appended with no separator, so it must start with a space, as in " ORDER BY
        ' 1, 3". An empty string leaves the row order unspecified.
        strSQL = strSQL & strOrder
        DataTable.Clear()
        Return FncSQL_DataTable_Get(DataTable, strSQL)
    End Function

    ''' <summary>
    ''' FSINIが更新されている品番数を獲得(KIKATR)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncKIKATR_KMF_Count() As Boolean

        Dim strSQL As String = ""
        Dim rtn As Boolean = False

        ' COUNT(*) always yields one row, so HasRows is True and rtn reports only whether the
        ' query itself ran.
        strSQL = " SELECT "
        strSQL = strSQL & "  COUNT(*) AS COUNT "
        strSQL = strSQL & " FROM KIKATR "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       KAISYA = " & mintKaisya
        strSQL = strSQL & "   AND CD     = " & mintCd
        ' Only rows with KUBN 1 are counted.
        strSQL = strSQL & "   AND KUBN   = 1 "
        If mintTenpo <> 0 Then
            strSQL = strSQL & "   AND TENPO  = " & mintTenpo
        End If

        ' Reset first so that a failed query leaves 0 rather than an earlier count.
        mintKIKATR_MAX = 0
        rtn = fncSQL_Read_Exec(strSQL)
        If rtn = True Then
            With drdMate
                If .Read Then
                    mintKIKATR_MAX = drdMate.Item("COUNT")                  '// 件数
                End If
            End With
        End If
        If drdMate IsNot Nothing Then drdMate.Close()
        Return rtn

    End Function
    ''' <summary>
    ''' 顧客企画機能 SQL発行戻り値をデータテーブルで取得
    ''' </summary>
    ''' <param name="DBTable">戻り値テーブル参照渡し</param>
    ''' <param name="intType">1:対象品番</param>
    ''' <returns>True:成功 , False:失敗</returns>
    ''' <remarks></remarks>
    Public Function fncSQL_KIKATR_DataTable_Get(ByRef DBTable As DataTable, ByVal intType As Integer) As Boolean
        fncSQL_KIKATR_DataTable_Get = False
        Dim strSQL As String = ""

        strSQL = ""
        ' CODE is returned under the name CD, along with a constant NEW column of 0, so the table
        ' arrives with both columns on every row.
        strSQL = strSQL & "SELECT NVL(CODE, 0) AS CD, 0 AS NEW "
        strSQL = strSQL & "FROM KIKATR WHERE KAISYA = " & mintKaisya
        ' TENPO is always compared here, so a mintTenpo of 0 matches only rows stored with TENPO
        ' 0.
        strSQL = strSQL & " AND TENPO = " & mintTenpo
        strSQL = strSQL & " AND CD    = " & mintCd
        ' intType selects the KUBN value. KUBN 1 is the kind fncKIKATR_KMF_Count counts.
        strSQL = strSQL & " AND KUBN  = " & intType
        strSQL = strSQL & " ORDER BY 1 "
        DBTable.Clear()
        Return FncSQL_DataTable_Get(DBTable, strSQL)
    End Function
    ''********************************************************************************
    ''　　機能｜顧客企画登録INSERT文作成(KIKATR)
    ''  戻り値｜SQL文字列
    ''********************************************************************************
    Public Function fncKIKATR_Create(ByVal intKUBN As Integer) As String
        Dim strSQL As String = ""
        Dim intCO As Integer = 0

        strSQL = ""
        ' Builds one KIKATR INSERT for the current key and the given KUBN. CODE comes from
        ' mudtKIKAMF(0).mlngCODE, so inserting several codes means setting mlngCODE and calling
        ' again for each.
        strSQL = strSQL & " INSERT  INTO  KIKATR  ( "
        strSQL = strSQL & "   KAISYA "        '// C_会社区分
        strSQL = strSQL & "  ,TENPO "        '// C_店舗コード
        strSQL = strSQL & "  ,CD "        '// C_コード区分
        strSQL = strSQL & "  ,KUBN "        '// C_区分
        strSQL = strSQL & "  ,CODE "        '// C_コード
        strSQL = strSQL & "  ,STRDATE "        '// C_開始日付
        strSQL = strSQL & "  ,ENDDATE "        '// C_終了日付
        strSQL = strSQL & "  ,SETDATE "        '// C_設定日
        strSQL = strSQL & "  ,HENDATE "
        strSQL = strSQL & "  ,KOSDATE "        '// C_更新日
        strSQL = strSQL & "  ,KOSTIME "        '// C_更新時刻
        strSQL = strSQL & "  ,TNMTNO  "
        strSQL = strSQL & "  ,PGMID "        '// C_PGMID
        strSQL = strSQL & "  )  VALUES  ( "
        strSQL = strSQL & "    " & mintKaisya                                  '// C_会社区分
        strSQL = strSQL & "  , " & mintTenpo
        strSQL = strSQL & "  , " & mintCd
        strSQL = strSQL & "  , " & intKUBN
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mlngCODE
        ' The KIKATR row copies its start and end dates from element 0, so that element's dates
        ' must be filled before the call.
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintSTRDATE
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintENDDATE
        strSQL = strSQL & "  , " & Format(Now, "yyyyMMdd")       '// C_設定日
        strSQL = strSQL & "  ,0 "
        strSQL = strSQL & "  , " & Format(Now, "yyyyMMdd")       '// C_更新日
        strSQL = strSQL & "  , " & Format(Now, "HHmmss")       '// C_更新時刻
        strSQL = strSQL & "  , " & mudtKIKAMF(intCO).mintTNMTNO
        strSQL = strSQL & "  , '" & mudtKIKAMF(intCO).mstrPGMID.Trim & "'"       '// C_PGMID
        strSQL = strSQL & "  ) "
        Return strSQL
    End Function
    ''********************************************************************************
    ''　　機能｜顧客企画登録DELETE文作成(KIKATR)
    ''  戻り値｜SQL文字列
    ''********************************************************************************
    Public Function fncKIKATR_DELETE(ByVal intKUBN As Integer) As String
        Dim strSQL As String = ""

        strSQL = ""
        ' Removes every KIKATR row of one KUBN for the key. Run before fncKIKATR_Create calls in
        ' the same transaction, it lets the whole code list of that KUBN be replaced.
        strSQL = strSQL & "DELETE FROM KIKATR "
        strSQL = strSQL & "  WHERE "
        strSQL = strSQL & "        KAISYA = " & mintKaisya
        strSQL = strSQL & "    AND CD     = " & mintCd
        strSQL = strSQL & "    AND TENPO  = " & mintTenpo
        strSQL = strSQL & "    AND KUBN   = " & intKUBN
        Return strSQL
    End Function
    ''********************************************************************************
    ''　　機能｜ＳＱＬ文処理　※「データリーダー」取得済み
    ''   引数｜strSQL　｜SQL文字列←必須
    ''  戻り値｜True:成功 , False:失敗
    ''********************************************************************************
    Private Function fncSQL_Read_Exec(ByVal strSQL As String) As Boolean
        '' (デフォルト獲得 P)
        Dim rtn As Boolean = True

        ' Opens the reader into the shared drdMate field and leaves it open. Each caller in this
        ' class reads from it and closes it afterwards.
        Try
            '' レコードを取得する (PLUSわくわく)
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            drdMate = mcmdMate.ExecuteReader()     '' データリーダーインスタンス取得

            ' An empty result counts as failure: rtn becomes False, though the reader is still
            ' open.
            If (drdMate.HasRows = True) Then
            Else
                rtn = False
            End If
        Catch ex As Exception

            '' エラーログ出力
            Call mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            ' The error is logged and reported as False. drdMate is not reset, so callers close
            ' only when it is not Nothing.
            rtn = False
        End Try
        Return rtn
    End Function
    ''********************************************************************************
    ''　　機能｜ＳＱＬ文処理
    ''   引数｜strSQL　｜SQL文字列←必須
    ''  戻り値｜True:成功 , False:失敗
    ''********************************************************************************
    Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String) As Boolean
        '' (デフォルト獲得 P)
        Dim rtn As Boolean = True

        ' Loads the result into the class field mDBTable, replacing its previous rows. Callers
        ' read the data from mDBTable rather than from a parameter.
        Try
            '' レコードを取得する (PLUSわくわく)
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            Dim dataReader As OracleDataReader = mcmdMate.ExecuteReader

            mDBTable.Clear()
            mDBTable.Load(dataReader, LoadOption.OverwriteChanges)

        Catch ex As Exception

            '' エラーログ出力
            Call mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            rtn = False
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' SQL発行戻り値をデータテーブルで取得
    ''' </summary>
    ''' <param name="DBTable">戻り値テーブル参照渡し</param>
    ''' <param name="strSQL">SQL型←必須</param>
    ''' <returns>True:成功 , False:失敗</returns>
    ''' <remarks></remarks>
    Public Function FncSQL_DataTable_Get(ByRef DBTable As System.Data.DataTable, ByVal strSQL As String) As Boolean
        '' (デフォルト獲得 P)
        Dim rtn As Boolean = True

        '******************************************************************************
        '   レコードを取得する (PLUSわくわく)
        '******************************************************************************
        Try
            ' Common loader behind FncKIKAMF_DataTable_Get and fncSQL_KIKATR_DataTable_Get. It
            ' uses a local reader, not drdMate.
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            Dim dataReader As OracleDataReader = mcmdMate.ExecuteReader()        '' データリーダーインスタンス取得
            DBTable.Clear()
            ' With OverwriteChanges, loaded rows get the same current and original values and an
            ' Unchanged state.
            DBTable.Load(dataReader, LoadOption.OverwriteChanges)

        Catch ex As Exception

            '' エラーログ出力
            Call mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            ' An empty result still returns True here, unlike fncSQL_Read_Exec.
            rtn = False
        End Try
        Return rtn
    End Function

    ''********************************************************************************
    ''　　機能｜ＳＱＬ文処理（ＯＫ／ＮＧ）
    ''   引数｜strSQL　｜SQL文字列←必須
    ''  戻り値｜True:成功 , False:失敗
    ''********************************************************************************
    Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean

        '' (デフォルト獲得 P)
        Dim rtn As Boolean = True

        '******************************************************************************
        '   レコードを更新する (PLUSわくわく)
        '******************************************************************************
        Try
            ' Runs any non-query statement, such as the builders' output, inside mtrnOracle. The
            ' transaction must already be started on mcnnMate, and commit is left to the caller.
            With mcmdMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            ' Set on each call because mcmdMate is shared with the read methods, which never
            ' assign a transaction themselves.
            mcmdMate.Transaction = mtrnOracle


            mcmdMate.ExecuteNonQuery()

        Catch ex As Exception
            ' Any failure rolls back the whole transaction, including earlier writes in it that
            ' succeeded. After a False return the caller must start a new transaction before
            ' writing again.
            mtrnOracle.Rollback()
            '' エラーログ出力
            If gblnAutoRun = False Then
                ' Picks the logging call from gblnAutoRun; either way the failing SQL text is
                ' passed along.
                Call mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, Nothing)
            Else
                Call mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, strSQL, Nothing)
            End If

            rtn = False
        End Try
        Return rtn
    End Function


    ''' <summary>
    ''' Resets the working array to exactly one element so the single-record methods can use index
    ''' 0. ReDim without Preserve already zeroes the element; the assignments below make NM and
    ''' MEMO1 empty strings rather than Nothing. mstrPGMID is not assigned, so it stays Nothing and
    ''' must be set before any builder calls Trim on it.
    ''' </summary>
    Public Sub sub顧客企画_Clear_All()
        ReDim mudtKIKAMF(0)
        With mudtKIKAMF(0)
            .mintKAISYA = 0
            .mstrNM = ""
            .mintSTRDATE = 0
            .mintENDDATE = 0
            .mintHSDATE = 0
            .mintHEDATE = 0
            .mintKEIHI = 0
            .mstrMEMO1 = ""
            .mlngCODE = 0
        End With
    End Sub
End Class
