'************************************************************************
'* clsTRTZ のテスト (MariaDB に対して、本物の mclsCommDB とスタンドインで) *
'* テストごとに店舗 (TENPO) を変え、始めにその店舗のデータを消す。         *
'************************************************************************

Public Class ClsTRTZTest

    Private Const C_KAISYA As Integer = 1
    Private Const C_S_DATE As Integer = 20261216

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Jouhou.xml is read again for every test and
    ''' only its connection string is kept.
    ''' </summary>
    Private mstrConnect As String = New clsCommDB.mclsCommDB().Xml初期設定.Xml接続文字列

    '接続した取置クラス
    Private Function fncOpenTRTZ() As clsTRTZ.ClsTRTZ
        ' Each call opens a separate connection, and the tests never close it.
        Dim objTRTZ As New clsTRTZ.ClsTRTZ
        With objTRTZ
            .mcnnMate.ConnectionString = mstrConnect
            .mcnnMate.Open()
            .mintKaisya = C_KAISYA
            .mstrPGMID = "TRTZTEST"
            .mlngTANTO = 77
        End With
        Return objTRTZ
    End Function

    '取置クラスを作って接続し、2 行の取置 (店舗 intTENPO、区分 intKUBN) を用意する
    Private Function fncNewTRTZ(ByVal intTENPO As Integer, Optional ByVal intKUBN As Integer = 1) As clsTRTZ.ClsTRTZ
        ' Clears rows left by earlier runs for this TENPO; REQODR is not cleared here, so the
        ' customer test resets its own rows.
        subSQL_Exec("DELETE FROM TRTZM WHERE TENPO = @P0", intTENPO)
        subSQL_Exec("DELETE FROM TRTZT WHERE TENPO = @P0", intTENPO)
        subSQL_Exec("DELETE FROM IDOTZ WHERE TENPO = @P0", intTENPO)

        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncOpenTRTZ()
        With objTRTZ
            .mudtKey.intS_DATE = C_S_DATE
            .mudtKey.intTENPO = intTENPO
            .mudtKey.intREGNO = 1
            .mudtKey.intKUBN = intKUBN
            ' Customer and code numbers follow the TENPO: TENPO 108 gives customer 500108, which
            ' the customer-change test uses, and TENPO 104 gives code 900104, checked after
            ' reading.
            .mudtKey.lngKYAKU = 500000 + intTENPO
            .mudtKey.lngCCD = 900000 + intTENPO
            .mudtKey.intDDATE = 20261231
            .mudtKey.intDENP = 1
            ReDim .mudtM(2)
            For intLine As Integer = 1 To 2
                .mudtM(intLine).strHINBAN = "HIN" & intLine
                ' The JAN value is above the Integer range, so the literal is a Long.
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
        Dim objRead As clsTRTZ.ClsTRTZ = fncOpenTRTZ()
        With objRead
            .mudtKey = objTRTZ.mudtKey
            ' Zeroing these key fields shows that the read fills them from the stored rows, since
            ' a 0 key field matches any value.
            .mudtKey.intREGNO = 0
            .mudtKey.lngCCD = 0
            .mudtKey.intDDATE = 0
            Assert.True(.FncTRTZ_DATA_Get())
            ' Copying the read counts lets a following save, delete or hand-over act on every line
            ' that was read.
            .mintM_udt_Max = .mintM_Raed_Max
            .mintT_udt_Max = .mintT_Raed_Max
        End With
        Return objRead
    End Function

    'MySqlConnector で SQL を実行する (値はパラメーター @P0, @P1 …)
    Private Function fncSQL_Table(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataTable
        Dim dtbRows As New DataTable
        ' This uses its own MySqlConnector connection, separate from the class's, so it sees only
        ' what the class has committed; values bind in order as @P0, @P1 and so on.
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
        ' Used for statements without rows; the empty table it gets back is discarded.
        fncSQL_Table(strSQL, objValues)
    End Sub

    '店舗 intTENPO の明細 (伝票・GYO 順)
    Private Function fncTRTZM(ByVal intTENPO As Integer) As DataTable
        Return fncSQL_Table("SELECT * FROM TRTZM WHERE TENPO = @P0 ORDER BY DENP, GYO", intTENPO)
    End Function

    'ログファイルの最後の行
    Private Function fncLastLog(ByVal objTRTZ As clsTRTZ.ClsTRTZ) As String
        ' Tests in one xUnit class run one at a time, so the last line of the shared log belongs
        ' to the call just made.
        Return IO.File.ReadAllLines(objTRTZ.mobjcommDB.Xml初期設定.Xmlログファイル).Last()
    End Function

    '件数チェック: 生きているヘッド・親明細の件数、0 のキー項目は何にでも合う
    <Fact>
    Public Sub Check_CountsLiveHeaderAndParentLines()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(101)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        ' A non-zero DELDATE soft-deletes GYO 1, leaving one live line, GYO 2, under the header.
        subSQL_Exec("UPDATE TRTZM SET DELDATE = @P1 WHERE TENPO = @P0 AND GYO = @P2", 101, 1, 1)
        With objTRTZ
            Assert.Equal(1, .FncTRTZ_Check(False))
            .mintGyo = 2
            ' With True the count is narrowed to line mintGyo: GYO 2 is live and counts 1, while
            ' GYO 1 is deleted and counts 0.
            Assert.Equal(1, .FncTRTZ_Check(True))
            .mintGyo = 1
            Assert.Equal(0, .FncTRTZ_Check(True))
            .mudtKey.intDENP = 0
            .mudtKey.intREGNO = 0
            ' DENP and REGNO of 0 still match the stored slip, so the header is found; DENP 2
            ' matches no slip and gives 0.
            Assert.Equal(1, .FncTRTZ_Check(False))
            .mudtKey.intDENP = 2
            Assert.Equal(0, .FncTRTZ_Check(False))
        End With
    End Sub

    '取置登録: GYO は 1 から、詰合フラグがなければ子品明細行をクリア、ヘッドの GYO は位置
    <Fact>
    Public Sub Register_InsertsLinesAndHeaderAndLogs()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(102)
        objTRTZ.mudtM(1).intBGYO = 3
        objTRTZ.mudtM(2).intBGYO = 1
        objTRTZ.mudtM(2).intPACKFLAG = 1
        objTRTZ.mudtT(1).intGYO = 9
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())

        Dim dtbM As DataTable = fncTRTZM(102)
        Assert.Equal(2, dtbM.Rows.Count)
        Assert.Equal(1, CInt(dtbM.Rows(0)("GYO")))
        Assert.Equal(0, CInt(dtbM.Rows(0)("BGYO")))
        Assert.Equal(2, CInt(dtbM.Rows(1)("GYO")))
        Assert.Equal(1, CInt(dtbM.Rows(1)("BGYO")))
        Assert.Equal(2D, CDec(dtbM.Rows(1)("KOSU")))
        ' SETDATE is the day of the run, not the slip date set in the key.
        Assert.Equal(CInt(Format(Now, "yyyyMMdd")), CInt(dtbM.Rows(0)("SETDATE")))
        Dim dtbT As DataTable = fncSQL_Table("SELECT * FROM TRTZT WHERE TENPO = @P0", 102)
        Assert.Equal(1, dtbT.Rows.Count)
        Assert.Equal(1, CInt(dtbT.Rows(0)("GYO")))
        Assert.Equal("取置メモ", CStr(dtbT.Rows(0)("MEMO1")))
        Assert.EndsWith("2件追加登録しました。", fncLastLog(objTRTZ))

        '子品明細 (GYO 2) のある伝票への追加は GYO 3 から
        objTRTZ.mintM_udt_Max = 1
        ' Only mudtM(1) is sent; its new row is the third one in DENP, GYO order.
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        Assert.Equal(3, CInt(fncTRTZM(102).Rows(2)("GYO")))
    End Sub

    '振替登録: 明細ごとに IDOTZ の KUBN 11 (数量・計上額は符号反転)、呼び出しごとに新しい番号
    <Fact>
    Public Sub RegisterWithTransfer_WritesNegatedMoveEntries()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(103)
        ' Two calls, with DENP 1 and then 2, write two lines each, so IDOTZ gets 4 rows, ordered
        ' by SEQ then GYO.
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori(True))
        objTRTZ.mudtKey.intDENP = 2
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori(True))

        Dim dtbIDO As DataTable = fncSQL_Table("SELECT * FROM IDOTZ WHERE TENPO = @P0 ORDER BY SEQ, GYO", 103)
        Assert.Equal(4, dtbIDO.Rows.Count)
        With dtbIDO.Rows(1)
            Assert.Equal(11, CInt(.Item("KUBN")))
            Assert.Equal(2, CInt(.Item("GYO")))
            Assert.Equal(-2D, CDec(.Item("KOSU")))
            Assert.Equal(-2000D, CDec(.Item("DKEI")))
            Assert.Equal(1000D, CDec(.Item("DKIN")))
            Assert.Equal(CInt(.Item("SEQ")), CInt(.Item("DENP")))
            Assert.Equal(CInt(.Item("SEQ")), CInt(dtbIDO.Rows(0)("SEQ")))
            ' Rows 0 and 1 share the first call's number, and row 2 carries the second call's.
            Assert.NotEqual(CInt(.Item("SEQ")), CInt(dtbIDO.Rows(2)("SEQ")))
        End With
        '振替の符号は次の明細に残らない
        Assert.Equal(2D, CDec(fncTRTZM(103).Rows(1)("KOSU")))
    End Sub

    '取置登録して読み直す: 2 行とも GYO 1, 2、カラー名は 10 バイト、ログに登録件数
    <Fact>
    Public Sub Read_ReturnsRegisteredLinesAndHeader()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(104)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        Assert.Contains("取置店舗 : 104", fncLastLog(objTRTZ))
        Assert.EndsWith("2件追加登録しました。", fncLastLog(objTRTZ))

        ' PACKFLAG is set directly in the table, so it is the read, not the insert, that brings
        ' the value 1 back.
        subSQL_Exec("UPDATE TRTZM SET PACKFLAG = @P1 WHERE TENPO = @P0 AND GYO = @P2", 104, 1, 2)
        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        With objRead
            Assert.Equal(2, .mintM_Raed_Max)
            Assert.Equal(1, .mintT_Raed_Max)
            Assert.Equal(1, .mudtM(1).intGYO)
            Assert.Equal(2, .mudtM(2).intGYO)
            Assert.Equal(2D, .mudtM(2).decKOSU)
            ' 'レッドワイン色' is seven full-width characters, 14 Shift_JIS bytes; 10 bytes keep the
            ' first five.
            Assert.Equal("レッドワイ", .mudtM(1).strCOLONAME)
            Assert.Equal(1, .mudtM(2).intPACKFLAG)
            Assert.Equal(3000D, .mudtT(1).DecDATA1)
            ' These values came from the stored rows; fncReadTRTZ had set them to 0 in the key.
            Assert.Equal(900104L, .mudtKey.lngCCD)
            Assert.Equal(1, .mudtKey.intREGNO)
            Assert.Equal(20261231, .mudtKey.intDDATE)
        End With
    End Sub

    '修正保存: 変更・削除・追加 (最後の GYO の次)、ヘッドの作り直し、3 つの件数のログ
    <Fact>
    Public Sub SaveEdits_UpdatesDeletesAndInsertsLines()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(105)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())

        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        With objRead
            .mudtM(1).decKOSU = 5
            .mudtM(1).intPACKFLAG = 1
            .mudtM(2).intchkDelete = 1
            ReDim Preserve .mudtM(3)
            .mudtM(3).strHINBAN = "NEW"
            .mudtM(3).decKOSU = 4
            .mintM_udt_Max = 3
            .mudtT(1).DecDATA1 = 5000
            Assert.True(.FncTRTZ_Update_Syori())
        End With

        Dim dtbM As DataTable = fncTRTZM(105)
        Assert.Equal(3, dtbM.Rows.Count)
        Assert.Equal(5D, CDec(dtbM.Rows(0)("KOSU")))
        Assert.Equal(1, CInt(dtbM.Rows(0)("PACKFLAG")))
        Assert.Equal(0, CInt(dtbM.Rows(0)("DELDATE")))
        ' The deleted line is stamped with the same system date that the class exposes as
        ' mintSysDate.
        Assert.Equal(objRead.mintSysDate, CInt(dtbM.Rows(1)("DELDATE")))
        Assert.Equal(3, CInt(dtbM.Rows(2)("GYO")))
        Assert.Equal("NEW", CStr(dtbM.Rows(2)("HINBAN")))
        Assert.Equal(5000D, CDec(fncSQL_Table("SELECT DATA1 FROM TRTZT WHERE TENPO = @P0", 105).Rows(0)(0)))
        Assert.EndsWith("1件追加登録しました。 ,1件変更登録しました。 ,1件削除登録しました。", fncLastLog(objRead))

        '読み直した子品明細 (GYO 3) は親の行を保ち、追加は GYO 4
        subSQL_Exec("UPDATE TRTZM SET BGYO = @P1, PACKFLAG = @P1 WHERE TENPO = @P0 AND GYO = @P2", 105, 1, 3)
        ' GYO 3 is made a child of GYO 1 in the table before the slip is read back.
        Dim objPack As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        With objPack
            ReDim Preserve .mudtM(3)
            .mudtM(3).strHINBAN = "NEW2"
            .mintM_udt_Max = 3
            Assert.True(.FncTRTZ_Update_Syori())
        End With
        dtbM = fncTRTZM(105)
        Assert.Equal(1, CInt(dtbM.Rows(2)("BGYO")))
        ' GYO 4, not 3: numbering continues after the slip's highest GYO, which is the child
        ' line's 3.
        Assert.Equal(4, CInt(dtbM.Rows(3)("GYO")))
    End Sub

    '削除: 指定した明細だけを論理削除し、ヘッドを物理削除
    <Fact>
    Public Sub Delete_SoftDeletesListedLinesAndRemovesHeader()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(106)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())

        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        objRead.mintM_udt_Max = 1
        Assert.True(objRead.FncTRTZ_Delete_Syori())

        Dim dtbM As DataTable = fncTRTZM(106)
        Assert.Equal(objRead.mintSysDate, CInt(dtbM.Rows(0)("DELDATE")))
        Assert.Equal(0, CInt(dtbM.Rows(1)("DELDATE")))
        Assert.Equal(0, fncSQL_Table("SELECT * FROM TRTZT WHERE TENPO = @P0", 106).Rows.Count)
        Assert.EndsWith("1件削除登録しました。", fncLastLog(objRead))
    End Sub

    '引渡: 明細とヘッドの区分・対象日を変え、削除印のない明細に KUBN 12 の移動伝票
    <Fact>
    Public Sub HandOver_MovesSlipToKubnAndWritesMoveEntries()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(107)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())

        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        objRead.mudtM(2).intchkDelete = 1
        objRead.mudtKey.intKUBN = 2
        objRead.mudtKey.intDDATE = 20261220
        Assert.True(objRead.FncTRTZ_Torioki_Syori())

        Dim dtbM As DataTable = fncSQL_Table("SELECT * FROM TRTZM WHERE TENPO = @P0 AND KUBN = @P1 AND DDATE = @P2", 107, 2, 20261220)
        Assert.Equal(2, dtbM.Rows.Count)
        Assert.Equal(1, fncSQL_Table("SELECT * FROM TRTZT WHERE TENPO = @P0 AND KUBN = @P1 AND DDATE = @P2", 107, 2, 20261220).Rows.Count)
        Dim dtbIDO As DataTable = fncSQL_Table("SELECT * FROM IDOTZ WHERE TENPO = @P0", 107)
        Assert.Equal(1, dtbIDO.Rows.Count)
        Assert.Equal(12, CInt(dtbIDO.Rows(0)("KUBN")))
        Assert.Equal(1, CInt(dtbIDO.Rows(0)("GYO")))
        ' KUBN 12 keeps the quantity positive, unlike the KUBN 11 entries written by the transfer
        ' insert.
        Assert.Equal(1D, CDec(dtbIDO.Rows(0)("KOSU")))
        Assert.Contains("引渡", fncLastLog(objRead))
    End Sub

    '顧客番号変更: 呼び出し元のトランザクションで TRTZM・TRTZT・REQODR の顧客番号を移す
    <Fact>
    Public Sub CustomerChange_MovesRowsToNewNumber()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(108)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        ' fncNewTRTZ does not clear REQODR, so the rows for both the old and the new customer
        ' numbers are reset here.
        subSQL_Exec("DELETE FROM REQODR WHERE KYAKU IN (@P0, @P1)", 500108, 600108)
        subSQL_Exec("INSERT INTO REQODR (KAISYA, KYAKU) VALUES (@P0, @P1)", C_KAISYA, 500108)

        ' The method runs in the caller's transaction, so one is begun on the class's connection
        ' and committed after the call.
        objTRTZ.mtrnOracle = objTRTZ.mcnnMate.BeginTransaction()
        ' The checks below show the arguments are the new customer 600108, the new code 700108 and
        ' the old customer 500108.
        Assert.True(objTRTZ.Fnc顧客番号変更(600108, 700108, 500108))
        objTRTZ.mtrnOracle.Commit()

        Assert.Equal(2, fncSQL_Table("SELECT * FROM TRTZM WHERE TENPO = @P0 AND KYAKU = @P1 AND CCD = @P2", 108, 600108, 700108).Rows.Count)
        Assert.Equal(1, fncSQL_Table("SELECT * FROM TRTZT WHERE TENPO = @P0 AND KYAKU = @P1 AND CCD = @P2", 108, 600108, 700108).Rows.Count)
        Assert.Equal(1, fncSQL_Table("SELECT * FROM REQODR WHERE KYAKU = @P0", 600108).Rows.Count)
        Assert.Equal(0, fncSQL_Table("SELECT * FROM REQODR WHERE KYAKU = @P0", 500108).Rows.Count)
    End Sub

    'DataTable への読み込み: 件数を返し、失敗は -1 とエラーログ
    <Fact>
    Public Sub DataTable_LoadsRowsOrReturnsMinusOne()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(109)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        Dim dtbTRTZ As New DataTable

        ' Returns the number of rows loaded; the class's connection still serves FncTRTZ_Check
        ' afterwards.
        Assert.Equal(2, objTRTZ.FncSQL_DataTable_EXEC("SELECT GYO, KOSU FROM TRTZM WHERE TENPO = 109 ORDER BY GYO", dtbTRTZ))
        Assert.Equal(2D, CDec(dtbTRTZ.Rows(1)("KOSU")))
        Assert.Equal(1, objTRTZ.FncTRTZ_Check(False))

        ' The same DataTable is passed to a failing query; -1 comes back and the table is expected
        ' to be empty.
        Assert.Equal(-1, objTRTZ.FncSQL_DataTable_EXEC("SELECT NOCOLUMN FROM TRTZM", dtbTRTZ))
        Assert.Equal(0, dtbTRTZ.Rows.Count)
        ' The asserted log line ends with the SQL text, with nothing appended after it.
        Assert.EndsWith("ERR ,clsTRTZ ,SQL : SELECT NOCOLUMN FROM TRTZM", fncLastLog(objTRTZ))
    End Sub

    '名称カット: カラー名・サイズ名は Shift_JIS 10 バイト、途中で切れた全角文字は落とす
    <Fact>
    Public Sub NamesCut_StoresTenShiftJisBytes()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(110)
        ' 'A' is 1 byte and each kana 2, so 'Aあいうえ' is 9 bytes; adding 'お' would make 11, so it is
        ' dropped rather than split, and the 12-character size name keeps 10.
        objTRTZ.mudtM(1).strCOLONAME = "Aあいうえおか"
        objTRTZ.mudtM(1).strSIZENAME = "XXXXXXXXXXXL"
        ' True also writes IDOTZ, which receives the same shortened color name.
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori(True))

        Dim dtbM As DataTable = fncTRTZM(110)
        Assert.Equal("Aあいうえ", CStr(dtbM.Rows(0)("COLOR")))
        Assert.Equal("XXXXXXXXXX", CStr(dtbM.Rows(0)("SSIZE")))
        Assert.Equal("レッドワイ", CStr(dtbM.Rows(1)("COLOR")))
        Assert.Equal("Aあいうえ", CStr(fncSQL_Table("SELECT COLOR FROM IDOTZ WHERE TENPO = @P0 AND GYO = @P1", 110, 1).Rows(0)(0)))
    End Sub

    '書込みエラー: その呼び出しの書込みをすべて戻し、False を返し、SQL をログに出す
    <Fact>
    Public Sub FailingWrite_RollsBackCallAndLogsSql()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(111)
        ' A 21-character item number is expected to be rejected by TRTZM, so the second line's
        ' insert fails.
        objTRTZ.mudtM(2).strHINBAN = New String("H"c, 21)
        Assert.False(objTRTZ.FncTRTZ_Insert_Syori(True))

        Assert.Equal(0, fncTRTZM(111).Rows.Count)
        Assert.Equal(0, fncSQL_Table("SELECT * FROM IDOTZ WHERE TENPO = @P0", 111).Rows.Count)
        Assert.Contains("ERR ,clsTRTZ ,SQL :  INSERT   INTO  TRTZM", fncLastLog(objTRTZ))
        Assert.Contains(New String("H"c, 21), fncLastLog(objTRTZ))

        '戻したあとは同じ接続で登録し直せる
        objTRTZ.mudtM(2).strHINBAN = "HIN2"
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori(True))
        Assert.Equal(2, fncTRTZM(111).Rows.Count)
        ' GYO starts from 1 again, since the rolled-back rows left nothing to number after.
        Assert.Equal(1, CInt(fncTRTZM(111).Rows(0)("GYO")))
    End Sub

    '符号: 返品 (KUBN 2) は数量・計上額を反転して保存し単価はそのまま。振替でも移動伝票は書かない。
    '取置 (KUBN 1) の値引は読むと反転して持ち、そのまま保存すると同じ値。変更だけの保存でもヘッドは残る
    <Fact>
    Public Sub SignRule_ReturnsNegatedAndDiscountRoundTrips()
        ' The second argument makes this slip a return, KUBN 2.
        Dim objReturn As clsTRTZ.ClsTRTZ = fncNewTRTZ(121, 2)
        Assert.True(objReturn.FncTRTZ_Insert_Syori(True))
        Assert.Equal(0, fncSQL_Table("SELECT * FROM IDOTZ WHERE TENPO = @P0", 121).Rows.Count)
        With fncTRTZM(121).Rows(1)
            Assert.Equal(-2D, CDec(.Item("KOSU")))
            Assert.Equal(-2000D, CDec(.Item("DKEI")))
            ' UKEI 900 × 2 = 1800 is stored as -1800, while the unit prices DKIN and UKIN keep
            ' their sign.
            Assert.Equal(-1800D, CDec(.Item("UKEI")))
            Assert.Equal(1000D, CDec(.Item("DKIN")))
            Assert.Equal(900D, CDec(.Item("UKIN")))
        End With
        ' The header total is negated as well, so 3000 becomes -3000.
        Assert.Equal(-3000D, CDec(fncSQL_Table("SELECT DATA1 FROM TRTZT WHERE TENPO = @P0", 121).Rows(0)(0)))

        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(122)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        ' The insert stored NEBK -100 as 100 and the read turned it back to -100, so an unchanged
        ' save writes 100 again.
        Assert.Equal(-100D, objRead.mudtM(1).decNEBK)
        Assert.True(objRead.FncTRTZ_Update_Syori())
        With fncTRTZM(122).Rows(0)
            Assert.Equal(100D, CDec(.Item("NEBK")))
            Assert.Equal(1D, CDec(.Item("KOSU")))
            Assert.Equal(1000D, CDec(.Item("DKEI")))
        End With
        ' A save that only changes lines still keeps the header and its DATA1.
        Assert.Equal(3000D, CDec(fncSQL_Table("SELECT DATA1 FROM TRTZT WHERE TENPO = @P0", 122).Rows(0)(0)))
    End Sub

    'GYO: 削除印の明細は登録も移動伝票もしない。論理削除した GYO は後の追加で使わない
    <Fact>
    Public Sub GyoNumbering_SkipsMarkedLinesAndNeverReusesDeletedGyo()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(123)
        objTRTZ.mudtM(1).intchkDelete = 1
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori(True))
        Assert.Equal(1, fncSQL_Table("SELECT * FROM IDOTZ WHERE TENPO = @P0 AND HINBAN = @P1", 123, "HIN2").Rows.Count)
        Assert.Equal(1, fncSQL_Table("SELECT * FROM IDOTZ WHERE TENPO = @P0", 123).Rows.Count)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())

        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        objRead.mudtM(2).intchkDelete = 1
        Assert.True(objRead.FncTRTZ_Update_Syori())
        objRead.mudtM(2).intchkDelete = 0
        ' Unmarked and with GYO 0, the line is saved as new and gets GYO 3 instead of the deleted
        ' GYO 2.
        objRead.mudtM(2).intGYO = 0
        Assert.True(objRead.FncTRTZ_Update_Syori())

        Dim dtbM As DataTable = fncTRTZM(123)
        Assert.Equal(3, dtbM.Rows.Count)
        Assert.Equal("HIN2", CStr(dtbM.Rows(0)("HINBAN")))
        Assert.NotEqual(0, CInt(dtbM.Rows(1)("DELDATE")))
        Assert.Equal(3, CInt(dtbM.Rows(2)("GYO")))
        Assert.Equal(0, CInt(dtbM.Rows(2)("DELDATE")))
    End Sub

    'ヘッド: 全明細に削除印の登録、全明細を削除した修正保存ではヘッドを作り直さない
    <Fact>
    Public Sub Header_NotRebuiltWhenEveryLineDeleted()
        Dim objTRTZ As clsTRTZ.ClsTRTZ = fncNewTRTZ(124)
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        objTRTZ.mudtM(1).intchkDelete = 1
        objTRTZ.mudtM(2).intchkDelete = 1
        objTRTZ.mudtT(1).DecDATA1 = 7000
        ' Every line is marked, so nothing is inserted and the header keeps 3000 instead of taking
        ' 7000.
        Assert.True(objTRTZ.FncTRTZ_Insert_Syori())
        Assert.Equal(3000D, CDec(fncSQL_Table("SELECT DATA1 FROM TRTZT WHERE TENPO = @P0", 124).Rows(0)(0)))

        Dim objRead As clsTRTZ.ClsTRTZ = fncReadTRTZ(objTRTZ)
        objRead.mudtM(1).intchkDelete = 1
        objRead.mudtM(2).intchkDelete = 1
        ' Deleting both read lines removes the header, and no new header is built.
        Assert.True(objRead.FncTRTZ_Update_Syori())

        Assert.Equal(0, fncSQL_Table("SELECT * FROM TRTZT WHERE TENPO = @P0", 124).Rows.Count)
        Assert.Equal(0, fncSQL_Table("SELECT * FROM TRTZM WHERE TENPO = @P0 AND DELDATE = @P1", 124, 0).Rows.Count)
        Assert.EndsWith("0件追加登録しました。 ,0件変更登録しました。 ,2件削除登録しました。", fncLastLog(objRead))
    End Sub

End Class
