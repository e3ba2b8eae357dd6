''************************************************************************************************
'' DBクラス 共通
''************************************************************************************************
Public Class mclsCommDB
    '' エラーログファイル（プログラムのフォルダ）
    Private ReadOnly mstrLogFile As String = IO.Path.Combine(AppContext.BaseDirectory, "ERR.log")

    ''********************************************************************************
    ''    機能｜エラーログ出力（画面の前の人向け: ログファイルと標準エラー）
    ''   引数｜strPGMID｜プログラムID, strSQL｜SQL文字列, objErr｜呼び出し元は Nothing
    ''********************************************************************************
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal objErr As Exception)
        ' Writes the line to ERR.log in the program's folder first, then echoes the same returned
        ' line to standard error, so both outputs carry the same timestamp and text.
        Console.Error.WriteLine(fncログ書込(strPGMID, strSQL))
    End Sub

    ''********************************************************************************
    ''    機能｜エラーログ出力（自動実行向け: ログファイルのみ）
    ''********************************************************************************
    Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strSQL As String, ByVal objErr As Exception)
        ' Builds and appends the same log line as psbログ出力ERR but drops the returned text, so
        ' nothing reaches the console.
        fncログ書込(strPGMID, strSQL)
    End Sub

    '' 日時・プログラムID・SQL の一行をログファイルに追記し、その行を返す
    Private Function fncログ書込(ByVal strPGMID As String, ByVal strSQL As String) As String
        ' The fields are joined by single spaces with the local time first, to the second. An SQL
        ' text with line breaks therefore spans several file lines.
        Dim strLine As String = Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strPGMID & " " & strSQL
        ' AppendAllLines creates the file when it is missing and adds a line break after the
        ' entry. An IO failure here throws to the caller.
        IO.File.AppendAllLines(mstrLogFile, {strLine})
        Return strLine
    End Function
End Class
