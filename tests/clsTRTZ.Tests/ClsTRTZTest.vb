'************************************************************************
'* clsTRTZ のテスト (MariaDB に対して、本物の mclsCommDB とスタンドインで) *
'* テストごとに店舗 (TENPO) を変え、始めにその店舗のデータを消す。         *
'************************************************************************

Public Class ClsTRTZTest

    Private Const C_KAISYA As Integer = 1
    Private Const C_S_DATE As Integer = 20261216

    Private mstrConnect As String = New clsCommDB.mclsCommDB().Xml初期設定.Xml接続文字列

    '取置クラスを作って接続し、2 行の取置 (店舗 intTENPO、区分 intKUBN) を用意する
    Private Function fncNewTRTZ(ByVal intTENPO As Integer, Optional ByVal intKUBN As Integer = 1) As clsTRTZ.ClsTRTZ
        subSQL_Exec("DELETE FROM TRTZM WHERE TENPO = @P0", intTENPO)
        subSQL_Exec("DELETE FROM TRTZT WHERE TENPO = @P0", intTENPO)
        subSQL_Exec("DELETE FROM IDOTZ WHERE TENPO = @P0", intTENPO)

        Dim objTRTZ As New clsTRTZ.ClsTRTZ
        With objTRTZ
            .mcnnMate.ConnectionString = mstrConnect
            .mcnnMate.Open()
            .mintKaisya = C_KAISYA
            .mstrPGMID = "TRTZTEST"
            .mlngTANTO = 77
            .mudtKey.intS_DATE = C_S_DATE
            .mudtKey.intTENPO = intTENPO
            .mudtKey.intREGNO = 1
            .mudtKey.intKUBN = intKUBN
            .mudtKey.lngKYAKU = 500000 + intTENPO
            .mudtKey.lngCCD = 900000 + intTENPO
            .mudtKey.intDDATE = 20261231
            .mudtKey.intDENP = 1
            ReDim .mudtM(2)
            For intLine As Integer = 1 To 2
                .mudtM(intLine).strHINBAN = "HIN" & intLine
                .mudtM(intLine).lngJAN = 4900000000000 + intLine
                .mudtM(intLine).decKOSU = intLine
                .mudtM(intLine).decDKIN = 1000
                .mudtM(intLine).decUKIN = 900
                .mudtM(intLine).decDKEI = 1000 * intLine
                .mudtM(intLine).decUKEI = 900 * intLine
                .mudtM(intLine).decNEBK = -100
                .mudtM(intLine).strCOLONAME = "レッドワイン色"
                .mudtM(intLine).strSIZENAME = "M"
            Next
            .mintM_udt_Max = 2
            ReDim .mudtT(1)
            .mudtT(1).DecDATA1 = 3000
            .mudtT(1).strMEMO1 = "取置メモ"
            .mintT_udt_Max = 1
        End With
        Return objTRTZ
    End Function

    '同じ伝票を読み直した新しい取置クラス
    Private Function fncReadTRTZ(ByVal objTRTZ As clsTRTZ.ClsTRTZ) As clsTRTZ.ClsTRTZ
        Dim objRead As New clsTRTZ.ClsTRTZ
        With objRead
            .mcnnMate.ConnectionString = mstrConnect
            .mcnnMate.Open()
            .mintKaisya = C_KAISYA
            .mstrPGMID = "TRTZTEST"
            .mlngTANTO = 77
            .mudtKey = objTRTZ.mudtKey
            .mudtKey.intREGNO = 0
            .mudtKey.intDDATE = 0
            Assert.True(.FncTRTZ_DATA_Get())
            .mintM_udt_Max = .mintM_Raed_Max
            .mintT_udt_Max = .mintT_Raed_Max
        End With
        Return objRead
    End Function

    'MySqlConnector で SQL を実行する (値はパラメーター @P0, @P1 …)
    Private Function fncSQL_Table(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataTable
        Dim dtbRows As New DataTable
        Using cnnTest As New MySqlConnection(mstrConnect)
            cnnTest.Open()
            Using cmdTest As New MySqlCommand(strSQL, cnnTest)
                For intNo As Integer = 0 To objValues.Length - 1
                    cmdTest.Parameters.AddWithValue("@P" & intNo, objValues(intNo))
                Next
                Using drdTest As MySqlDataReader = cmdTest.ExecuteReader()
                    dtbRows.Load(drdTest)
                End Using
            End Using
        End Using
        Return dtbRows
    End Function

    Private Sub subSQL_Exec(ByVal strSQL As String, ByVal ParamArray objValues() As Object)
        fncSQL_Table(strSQL, objValues)
    End Sub

    '店舗 intTENPO の明細 (GYO 順)
    Private Function fncTRTZM(ByVal intTENPO As Integer) As DataTable
        Return fncSQL_Table("SELECT * FROM TRTZM WHERE TENPO = @P0 ORDER BY GYO", intTENPO)
    End Function

    'ログファイルの最後の行
    Private Function fncLastLog(ByVal objTRTZ As clsTRTZ.ClsTRTZ) As String
        Return IO.File.ReadAllLines(objTRTZ.mobjcommDB.Xml初期設定.Xmlログファイル).Last()
    End Function

    '取置登録して読み直す: 2 行とも GYO 1, 2、カラー名は 10 バイト、ログに登録件数
    <Fact>
    Public Sub Read_ReturnsRegisteredLinesAndHeader()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(104)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        Assert.Contains("取置店舗 : 104", fncLastLog(objTRTZ))
        Assert.EndsWith("2件追加登録しました。", fncLastLog(objTRTZ))

        subSQL_Exec("UPDATE TRTZM SET PACKFLAG = 1 WHERE TENPO = 104 AND GYO = 2")
        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        With objRead
            Assert.Equal(2, .mintM_Raed_Max)
            Assert.Equal(1, .mintT_Raed_Max)
            Assert.Equal(1, .mudtM(1).intGYO)
            Assert.Equal(2, .mudtM(2).intGYO)
            Assert.Equal(2D, .mudtM(2).decKOSU)
            Assert.Equal("レッドワイ", .mudtM(1).strCOLONAME)
            Assert.Equal(1, .mudtM(2).intPACKFLAG)
            Assert.Equal(3000D, .mudtT(1).DecDATA1)
            Assert.Equal(900104L, .mudtKey.lngCCD)
            Assert.Equal(1, .mudtKey.intREGNO)
            Assert.Equal(20261231, .mudtKey.intDDATE)
        End With
    End Sub

End Class
