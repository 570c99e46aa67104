' Reads, registers, edits, deletes and hands over one slip's rows in the header table TRTZT and
' the line table TRTZM, writes matching IDOTZ rows, and moves rows between customer numbers. All
' of this runs through one shared Oracle connection, command and reader. Callers set mintKaisya,
' mudtKey, mlngTANTO, mstrPGMID and mintTNMTNO, fill mudtM and mudtT from index 1 with their
' *_udt_Max counts, then call one public Fnc...Syori method. That method runs sub初期設定, begins
' mtrnOracle, builds each statement into mstrSQL and runs it through FncSQL_Write_Exec, which
' rolls everything back on the first failure. It commits and logs only when every step succeeded,
' and mintSign flips quantities and totals by the slip's KUBN on both read and write.
Option Explicit On

Imports Oracle.DataAccess.Client
Imports clsCommDB

'************************************************************************
'* システム名    : 取置 クラス                                              *
'* クラス名      : clsTRTZ                                                *
'* 作  成  日    : 2007/06/21                                            *
'* 概      要    : PL/SQLのプロシージャもしくSQL文をVisualBasicに使う    *
'*                 時に必要な一般共通なメソッドを実装                     *
'************************************************************************

Public Class ClsTRTZ

    'パブリック定数宣言
    Public mobjcommDB As New mclsCommDB
    ''' <summary>
    ''' Every query and write goes through this connection. It must already be open before any
    ''' public method runs, because BeginTransaction and ExecuteReader are called on it directly.
    ''' </summary>
    Public mcnnMate As New OracleConnection

    ''' <summary>
    ''' Company code that every statement here writes or filters on. It is used in place of
    ''' mudtKey.intKAISYA.
    ''' </summary>
    Public mintKaisya As Integer                            'データの会社コード

    ''' <summary>
    ''' Line number that FncTRTZ_Check matches when its blnGYO_Chk argument is True.
    ''' </summary>
    Public mintGyo As Integer                               'データの行
    ''' <summary>
    ''' Written into the PGMID column of every inserted or updated row, with single quotes doubled.
    ''' </summary>
    Public mstrPGMID As String
    Public mlngJAN As Long

    'トランザクションバックアップ用データの内部管理
    Public mintM_Raed_Max As Integer                        '取り込んだ売上データの数
    ''' <summary>
    ''' FncTRTZ_DATA_Get sets this to the number of header rows loaded into mudtT, and sets
    ''' mintM_Raed_Max to the line count in the same way.
    ''' </summary>
    Public mintT_Raed_Max As Integer                        '取り込んだ売上データの数
    ''' <summary>
    ''' Upper bound of the 1-based loops over mudtM in the insert, update, delete and hand-over
    ''' methods. The caller sets it to the number of filled entries.
    ''' </summary>
    Public mintM_udt_Max As Integer                         '更新するデータの数
    Public mintMB_udt_Max As Integer                        '更新するデータの数
    ''' <summary>
    ''' Upper bound of the loop that rewrites header rows from mudtT(1..n) after the old rows for
    ''' the key are deleted.
    ''' </summary>
    Public mintT_udt_Max As Integer                         '更新するデータの数
    Public mintMBD_udt_Max As Integer                       '取り消し対象のデータの数
    Public mblnMoniter As Boolean = False                   'モニターデータUP用フラグ
    ''' <summary>
    ''' Refreshed from mobjcommDB on every sub初期設定 call.
    ''' </summary>
    Public mintMoniterSEQ As Integer = 0                    'モニターデータシーケンス
    ''' <summary>
    ''' Also refreshed in sub初期設定. Every IDOTZ row written during one call gets this same value in
    ''' both SEQ and DENP.
    ''' </summary>
    Public mintIDO_SEQ As Integer = 0                       '移動伝票シーケンス
    ''' <summary>
    ''' Written as TANTO on every inserted or updated TRTZM, TRTZT and IDOTZ row and shown in the
    ''' log lines. The lngTANTO held in each Data_M or Data_T entry is not written.
    ''' </summary>
    Public mlngTANTO As Long                                '担当者コード
    '   0:画面から、売荷伝票から日連番
    '   1～:（POSのレジ番号）
    Public mintTNMTNO As Integer

    'パブリック構造体定義

    '処理選択キー
    Public mudtKey As Data_Key

    '取置ビューM（明細データ）
    Public mudtM() As Data_M                        '画面から選択された、更新したもしくはこれから更新するデータ
    Public mudtMB() As Data_M                       '画面から選択された、更新したもしくはこれから更新するデータのバックアップ
    ''' <summary>
    ''' FncTRTZT_Data_Get fills this from index 1 and leaves index 0 unused, matching the 1-based
    ''' loops that write it back.
    ''' </summary>
    Public mudtT() As Data_T                        '画面から選択された、更新したもしくはこれから更新するデータでDBから読みこまれたデータ
    Public mudtMBD() As Data_M                      '画面から選択された、これから削除するデータのバックアップ(振替移動に使用)

    '共通ルーチン用変数
    Public mintSysDate As Integer                  'システム日付
    ''' <summary>
    ''' Set together with mintSysDate in sub初期設定, so all TRTZM and TRTZT rows written by one call
    ''' share one date and time stamp. IDOTZ rows, the hand-over updates and the customer-number
    ''' updates take Now instead.
    ''' </summary>
    Public mintSysTime As Integer                  'システム時刻

    Public mdecDATA1 As Decimal

    '変更用スイッチ
    Public mlngNew_Kyaku As Long                    '名寄せ後の顧客番号

    'パラメータ入力用スイッチ       2007/07/02
    Public intInS_Date_F As Integer
    Public intInS_Date_T As Integer                      '売上日
    Public intInTENPO_F As Integer
    Public intInTENPO_T As Integer
    Public intInREGNO_F As Integer
    Public intInREGNO_T As Integer
    Public lngInKYAKU_F As Long
    Public lngInKYAKU_T As Long
    Public intInDENP_F As Integer
    Public intInDENP_T As Integer
    Public lngInTANTO_F As Long
    Public lngInTANTO_T As Long

    'クラス内変数宣言
    Private mstrSQL As String              'SQL分格納用変数

    '汎用 Read･Write文
    Private mdrdMate As OracleDataReader                ' DataReaderオブジェクト
    ''' <summary>
    ''' One command object reused for every statement. Each helper overwrites CommandText and
    ''' Connection, so statements run strictly one after another, and the reader left in mdrdMate
    ''' has to be closed by each reading method.
    ''' </summary>
    Private mcmdMate As New OracleCommand               ' Commandオブジェクト
    ''' <summary>
    ''' The public Syori methods begin this transaction, and FncSQL_Write_Exec attaches it to each
    ''' write. It is Public, so callers of Fnc顧客番号変更 begin and commit it themselves.
    ''' </summary>
    Public mtrnOracle As OracleTransaction             ' トランザクションオブジェクト

    '取置モニターパラメータ用変数
    Private mintIns_Co As Integer                       '追加処理した数
    ''' <summary>
    ''' These counters, together with mintIns_Co and mintDel_Co, are zeroed in sub初期設定 and
    ''' incremented by the *_SUB helpers after each successful write. The header rewrite decisions
    ''' and the log lines read them.
    ''' </summary>
    Private mintUpd_Co As Integer                       '更新処理した数
    Private mintDel_Co As Integer                       '削除処理した数
    Private mintSyohn_Add As Integer                    '商品マスターチェンジで新規に追加された数
    Private mintSyohn_Chg As Integer                    '商品マスターチェンジでデータ変更された数
    Private mintSyohn_Del As Integer                    '商品マスターチェンジで削除された数

    '共通処理用変数
    Private mintLast_GYO As Integer                     '口数データ用
    ''' <summary>
    ''' Row count of the last FncTRTZT_Data_Get or FncTRTZM_Data_Get. FncTRTZ_DATA_Get copies it out
    ''' after each of the two reads.
    ''' </summary>
    Private mintMax As Integer                          '取り込んだデータの数  売上データの数
    ''' <summary>
    ''' Indexed by mudtM position; the insert and update helpers store the GYO they wrote there. The
    ''' insert and update entry points ReDim it to 0..1000, which also clears it, so a line index
    ''' above 1000 cannot be stored on those paths.
    ''' </summary>
    Private mintudtGyo(9999) As Integer                 '1トランでの最大行数を保存
    ''' <summary>
    ''' Holds 1 or -1. It is set by subSign_Check, per header row by FncTRTZT_Data_Get and
    ''' subMakeSQL_Insert_T, or forced to -1 by subMakeSQL_TRTZM_To_Ido. It persists between calls,
    ''' so each SQL builder uses whatever value was set last.
    ''' </summary>
    Private mintSign As Integer                         '返品取り置き処理の場合、数量を＊－１するためのもの
    Private mintMATE As Integer                         'MATEコードの取得
    Private gintini会社 As Integer                      '会社コードの取得

    ''' <summary>
    ''' FncTRTZ_DATA_Get sets this from Fnc詰合登録フラグ_Check. When it is True, PACKFLAG is added to the
    ''' line select, the line insert and the line update; when it is False, all three leave the
    ''' column out.
    ''' </summary>
    Private mblnPackFlag As Boolean

    '定数
    Private Const C_PGMID As String = "clsTRTZ"       'プログラムＩＤ
    Private Const C_PGMID_M As String = "clsTRTZM"       'プログラムＩＤ
    Private Const C_PGMID_T As String = "clsTRTZT"       'プログラムＩＤ

    ''' <summary>
    ''' Sets mintSign from mudtKey.intKUBN: 2, 11 and 24 give -1, and any other value gives 1. For
    ''' example, with KUBN 2 a stored KOSU of -3 is read as 3 and written back as 3 * -1 = -3, so
    ''' the value round-trips unchanged.
    ''' </summary>
    Private Sub subSign_Check()
        '返品の場合の数量計算用符号
        Select Case mudtKey.intKUBN
            Case 2, 11, 24  '2:返品           11:返品（振替）-
                mintSign = -1
            Case Else
                mintSign = 1
        End Select
    End Sub

    ''' <summary>
    ''' Every public Syori method runs this setup first. It refreshes the system date and time, both
    ''' sequence numbers and the settings values, and zeroes the six counters so that each log line
    ''' reports only the current call. It does not touch mintSign, mudtKey or the arrays.
    ''' </summary>
    Private Sub sub初期設定()
        '削除用Jouhouファイルの初期設定
        mintMATE = CInt(mobjcommDB.Xml初期設定.XmlMATE)
        '今日の日付を求める。
        mobjcommDB.pfcGetSysdate()
        '今日の日付
        mintSysDate = mobjcommDB.mintSYSDATE
        '今現在の時刻
        mintSysTime = mobjcommDB.mintSYSDATE_Time
        gintini会社 = CInt(mobjcommDB.Xml初期設定.Xml会社)


        '取置モニター取込用
        mobjcommDB.pfcGetUritzSEQ_888()
        mintMoniterSEQ = mobjcommDB.mintUritzSEQ_888

        '移動伝票取り込み用
        mobjcommDB.pfcGetIdotzSEQ_888()
        mintIDO_SEQ = mobjcommDB.mintIdotzSEQ_888

        '取置モニターパラメータ用変数
        mintIns_Co = 0                       '追加処理した数
        mintUpd_Co = 0                       '更新処理した数
        mintDel_Co = 0                       '削除処理した数
        mintSyohn_Add = 0                    '商品マスターチェンジで新規に追加された数
        mintSyohn_Chg = 0                    '商品マスターチェンジでデータ変更された数
        mintSyohn_Del = 0                    '商品マスターチェンジで削除された数
    End Sub
    '機能   ：ＤＢから取得したテキスト(日本語)を指定のバイト数に変更
    Private Function Fncバイトカット(ByVal strDATA As String, ByVal intBYTE As Integer) As String

        ' Cuts strDATA to at most intBYTE bytes in Shift_JIS. Null or empty input gives an empty
        ' result, and input that already fits is returned unchanged. Otherwise the first intBYTE
        ' bytes are decoded; a trailing '・' is taken as the sign of a split double-byte character,
        ' and the bytes are decoded again one byte shorter. For example, with intBYTE 10, one
        ' single-byte letter plus five full-width characters is 11 bytes; the first 10 bytes end
        ' inside the fifth character, so 9 bytes are decoded, giving the letter and four
        ' characters.
        Dim strBuf As String
        Dim intBuf As Integer

        Fncバイトカット = ""

        'まず文字コードを設定（シフトJIS）
        Dim objEncoding As System.Text.Encoding
        objEncoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        If strDATA = Nothing Then
            Exit Function
        Else

            'はじめはデータのバイト数をチェック
            intBuf = objEncoding.GetByteCount(strDATA)

            ' The limit counts bytes, not characters, because a full-width character takes two
            ' Shift_JIS bytes.
            If intBuf <= intBYTE Then
                '取得されたデータのバイト数が処理バイト数と同じかそれより小さい場合はそのまま
                Fncバイトカット = strDATA
            Else
                '読み取ったデータのバイト数が処理バイト数より大きい場合は
                Dim buf() As Byte                               'byte型配列
                buf = objEncoding.GetBytes(strDATA)             '文字をbyte型配列に変換
                strBuf = objEncoding.GetString(buf, 0, intBYTE) '取得したいバイト数分文字取得

                'バイト数をカットした時に日本語（漢字など）の途中でカットされると文字化けするため、
                '文字列の最後の文字が文字化けした場合は一文字削除する
                If strBuf.EndsWith("・") Then
                    strBuf = objEncoding.GetString(buf, 0, intBYTE - 1)  '取得したいバイト数－１分文字取得
                End If

                '関数に設定
                Fncバイトカット = strBuf
            End If
        End If
    End Function

    ''' <summary>
    ''' Probes whether TRTZM has a PACKFLAG column by running a one-row select on it. It returns
    ''' True if the command executes and False on any exception. No row is read, so an empty table
    ''' still gives True.
    ''' </summary>
    Private Function Fnc詰合登録フラグ_Check() As Boolean

        Fnc詰合登録フラグ_Check = False

        Dim strSQLBuff As String

        strSQLBuff = " SELECT PACKFLAG FROM TRTZM WHERE ROWNUM = 1 "

        Try
            With mcmdMate
                .CommandText = strSQLBuff
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader

            Fnc詰合登録フラグ_Check = True


        Catch objException As Exception
            Exit Function
        Finally
            If Not mdrdMate Is Nothing Then
                mdrdMate.Close()
            End If
            '★mcnnMateブロック終了
        End Try

    End Function



    ''' <summary>
    ''' Counts live rows (DELDATE 0) of the company, in TRTZM when blnGYO_Chk is True and in TRTZT
    ''' otherwise. Each mudtKey field adds a filter only when it is above 0, so a zeroed key counts
    ''' every live row of the company. With blnGYO_Chk the count is narrowed to line mintGyo with
    ''' BGYO 0. Returns the count, 0 when no row comes back, or -1 when the query fails.
    ''' </summary>
    Public Function FncTRTZ_Check(ByVal blnGYO_Chk As Boolean) As Integer
        mstrSQL = " SELECT "
        mstrSQL &= "    COUNT(*) "
        If blnGYO_Chk = True Then
            mstrSQL &= "  FROM TRTZM "
        Else
            mstrSQL &= "  FROM TRTZT "
        End If
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        If mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intREGNO > 0 Then
            mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.lngKYAKU > 0 Then
            mstrSQL &= "   AND KYAKU  = " & mudtKey.lngKYAKU
        End If
        If mudtKey.intDDATE > 0 Then
            mstrSQL &= "   AND DDATE  = " & mudtKey.intDDATE
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        End If
        If blnGYO_Chk = True Then
            mstrSQL &= "   AND GYO  = " & mintGyo
            mstrSQL &= "   AND BGYO = 0 "
        End If

        mstrSQL &= "   AND DELDATE = 0 "

        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .Read = True Then
                    FncTRTZ_Check = CInt(.Item(0))
                Else
                    FncTRTZ_Check = 0
                End If
            End With
        Else
            FncTRTZ_Check = -1
        End If

        ' fncSQL_Read_Exec leaves the reader open, so every reading method closes it itself on
        ' both the success and failure paths.
        If Not mdrdMate Is Nothing Then
            mdrdMate.Close()
        End If

    End Function

    ''' <summary>
    ''' Builds, into mstrSQL, one IDOTZ insert for mudtM(intLine) under the current slip key, but
    ''' runs nothing. TENPO fills both TENPO and ATEN, BUMON fills both BUMON and ABUMON, and SEQ
    ''' and DENP both take mintIDO_SEQ. KUBN is 12, or 11 when bln振替11 is True; in that case
    ''' mintSign is also forced to -1 and stays -1 for later builders until the next subSign_Check.
    ''' Colour and size names are first cut to 10 bytes.
    ''' </summary>
    Private Sub subMakeSQL_TRTZM_To_Ido(ByVal intLine As Integer, Optional ByVal bln振替11 As Boolean = False)
        Dim StrCOLONAME As String = ""
        Dim StrSIZENAME As String = ""

        StrCOLONAME = Fncバイトカット(mudtM(intLine).strCOLONAME, 10)
        StrSIZENAME = Fncバイトカット(mudtM(intLine).strSIZENAME, 10)

        'ファイルへの書込み
        mstrSQL = ""
        mstrSQL &= " INSERT INTO IDOTZ  ( "
        mstrSQL &= "  KAISYA   "
        mstrSQL &= " ,S_DATE   "
        mstrSQL &= " ,TENPO    "
        mstrSQL &= " ,ATEN     "
        mstrSQL &= " ,KUBN     "
        mstrSQL &= " ,MKUBN    "
        mstrSQL &= " ,DDATE    "
        mstrSQL &= " ,SEQ      "
        mstrSQL &= " ,DENP     "
        mstrSQL &= " ,GYO     "
        mstrSQL &= " ,BGYO    "
        mstrSQL &= " ,TANTO   "
        mstrSQL &= " ,SIIRE   "
        mstrSQL &= " ,MAKER   "
        mstrSQL &= " ,BUMON   "
        mstrSQL &= " ,ABUMON  "
        mstrSQL &= " ,JAN     "
        mstrSQL &= " ,ITAK    "
        mstrSQL &= " ,TAXKUBN "
        mstrSQL &= " ,KOSU    "
        mstrSQL &= " ,DKIN    "
        mstrSQL &= " ,DKINS   "
        mstrSQL &= " ,UKIN    "
        mstrSQL &= " ,UKINS   "
        mstrSQL &= " ,DKEI    "
        mstrSQL &= " ,DKEIS   "
        mstrSQL &= " ,UKEI    "
        mstrSQL &= " ,UKEIS   "
        mstrSQL &= " ,FRKUBN  "
        mstrSQL &= " ,SKUBN   "
        mstrSQL &= " ,MEMO    "
        mstrSQL &= " ,ZKOSIN  "
        mstrSQL &= " ,NDATE   "
        mstrSQL &= " ,SETDATE "
        mstrSQL &= " ,HENDATE "
        mstrSQL &= " ,DELDATE "
        mstrSQL &= " ,KOSDATE "
        mstrSQL &= " ,KOSTIME "
        mstrSQL &= " ,TNMTNO  "
        mstrSQL &= " ,PGMID   "
        mstrSQL &= " ,DENPR   "
        mstrSQL &= " ,HINBAN   "
        mstrSQL &= " ,COLONO   "
        mstrSQL &= " ,SIZENO   "
        mstrSQL &= " ,KISETU   "

        mstrSQL &= "  ,SSIZE "
        mstrSQL &= "  ,COLOR "

        mstrSQL &= " ,TAXNO "
        mstrSQL &= " ,TAXRATE "
        mstrSQL &= " ,TAXNO_D "
        mstrSQL &= " ,TAXRATE_D "
        mstrSQL &= " ) VALUES ( "    '2006/7/27追記

        mstrSQL &= "   " & mintKaisya                       'KAISYA
        mstrSQL &= " , " & mudtKey.intS_DATE                'S_DATE
        mstrSQL &= " , " & mudtKey.intTENPO                 'TENPO
        mstrSQL &= " , " & mudtKey.intTENPO                 'ATEN
        If bln振替11 = True Then                            'KUBN
            mstrSQL &= " , 11 "
            mintSign = -1
        Else
            mstrSQL &= " , 12 "
        End If
        mstrSQL &= " , " & mudtM(intLine).intMKUBN          'MKUBN   TRTZM.MKUBN→IDOTZ.MKUBN
        mstrSQL &= " , " & mudtKey.intDDATE                 'DDATE   TRTZM.DDATE→IDOTZ.DDATE
        mstrSQL &= " , " & mintIDO_SEQ                  'SEQ
        mstrSQL &= " , " & mintIDO_SEQ                  'DENP

        mstrSQL &= " ," & mudtM(intLine).intGYO                        'GYO
        mstrSQL &= " ," & mudtM(intLine).intBGYO                       'BGYO
        mstrSQL &= " ," & mlngTANTO
        mstrSQL &= " ," & mudtM(intLine).intSIIRE                      'SIIRE
        mstrSQL &= " ," & mudtM(intLine).intMAKER                      'MAKER
        mstrSQL &= " ," & mudtM(intLine).intBUMON                      'BUMON
        mstrSQL &= " ," & mudtM(intLine).intBUMON                      'ABUMON
        mstrSQL &= " ," & mudtM(intLine).lngJAN                        'JAN
        mstrSQL &= " ," & mudtM(intLine).intITAK                       'ITAK
        mstrSQL &= " ," & mudtM(intLine).intTAXKUBN                    'TAXKUBN
        ' Only KOSU and the four *KEI totals carry mintSign here; DKIN, DKINS, UKIN and UKINS are
        ' written as held. For example, with bln振替11 a line with KOSU 2 and DKEI 1000 is written
        ' as -2 and -1000.
        mstrSQL &= " ," & (mudtM(intLine).decKOSU * mintSign)          'KOSU
        mstrSQL &= " ," & mudtM(intLine).decDKIN                       'DKIN
        mstrSQL &= " ," & mudtM(intLine).decDKINS                      'DKINS
        mstrSQL &= " ," & mudtM(intLine).decUKIN                       'UKIN
        mstrSQL &= " ," & mudtM(intLine).decUKINS                      'UKINS
        mstrSQL &= " ," & (mudtM(intLine).decDKEI * mintSign)          'DKEI
        mstrSQL &= " ," & (mudtM(intLine).decDKEIS * mintSign)         'DKEIS
        mstrSQL &= " ," & (mudtM(intLine).decUKEI * mintSign)          'UKEI
        mstrSQL &= " ," & (mudtM(intLine).decUKEIS * mintSign)         'UKEIS
        ' FRKUBN 9, SKUBN 3 and the memo text are the same on every row this builder makes.
        mstrSQL &= " , 9 "                                      'FRKUBN
        mstrSQL &= " , 3 "                                      'SKUBN
        mstrSQL &= " ,'取置より'"
        mstrSQL &= " ," & mudtM(intLine).intZKOSIN
        mstrSQL &= " ," & mudtKey.intDDATE
        ' SETDATE, KOSDATE and KOSTIME here are formatted from Now when the SQL is built, not from
        ' mintSysDate and mintSysTime.
        mstrSQL &= " , " & Format(Now, "yyyyMMdd")
        mstrSQL &= " , 0 "
        mstrSQL &= " , 0 "
        mstrSQL &= " , " & Format(Now, "yyyyMMdd")
        mstrSQL &= " , " & Format(Now, "HHmmss")
        mstrSQL &= " , " & mintTNMTNO
        ' Single quotes are doubled in every text value so that the literal stays inside its
        ' quotes.
        mstrSQL &= " , " & "'" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL &= " , 0 "
        mstrSQL &= " , " & "'" & Replace(mudtM(intLine).strHINBAN, "'", "''") & "'"
        mstrSQL &= " , " & mudtM(intLine).intCOLONO
        mstrSQL &= " , " & mudtM(intLine).intSIZENO
        mstrSQL &= " , " & mudtM(intLine).intKISETU

        mstrSQL &= " ,'" & Replace(StrSIZENAME, "'", "''") & "'"
        mstrSQL &= " ,'" & Replace(StrCOLONAME, "'", "''") & "'"

        mstrSQL &= " ,  " & mudtM(intLine).intTAXNO
        mstrSQL &= " ,  " & mudtM(intLine).decTAXRATE
        mstrSQL &= " ,  " & mudtM(intLine).intTAXNO_D
        mstrSQL &= " ,  " & mudtM(intLine).decTAXRATE_D
        mstrSQL &= "  ) "


    End Sub

    ''' <summary>
    ''' Soft-deletes lines mudtM(1..mintM_udt_Max) and physically deletes the slip's TRTZT rows
    ''' inside one transaction. Each line's GYO selects its TRTZM row, and DELDATE plus the KOS
    ''' stamps take today's values. A failing write has already rolled the transaction back inside
    ''' FncSQL_Write_Exec, so this method just stops and returns False without committing. On
    ''' success it commits and logs mintDel_Co.
    ''' </summary>
    Public Function FncTRTZ_Delete_Syori() As Boolean

        Dim Rtn As Boolean = True
        Dim intLine As Integer

        Rtn = True

        '初期設定
        sub初期設定()

        'トランザクション開始
        mtrnOracle = mcnnMate.BeginTransaction()

        'TRTZM更新
        For intLine = 1 To mintM_udt_Max

            ' 符号チェック
            Call subSign_Check()

            'TRTZM削除処理
            If FncTRTZM_Delete_SUB(intLine) = False Then
                Rtn = False
                Exit For
            End If
        Next


        ' The header rows are deleted only after every line write has succeeded. Any failure
        ' therefore leaves both tables as they were before the call.
        If Rtn = True Then
            'TRTZT削除処理
            If FncTRTZT_Delete() = True Then
                For intLine = 1 To mintT_udt_Max
                Next
            Else
                Rtn = False
            End If
        End If

        If Rtn = True Then
            mtrnOracle.Commit()
            mobjcommDB.psbログ出力("clsTRTZ ,取置登録  ,取置日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,取置店舗 : " & mudtKey.intTENPO & " ,取置レジ : " & mudtKey.intREGNO & " ,取置伝票番号 : " & mudtKey.intDENP & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintDel_Co & "件削除登録しました。")

        End If

        FncTRTZ_Delete_Syori = Rtn

    End Function

    ''' <summary>
    ''' Builds the soft delete for one line, selected by its GYO, and runs it in mtrnOracle.
    ''' mintDel_Co is incremented only on success; on failure it returns False after the rollback.
    ''' </summary>
    Private Function FncTRTZM_Delete_SUB(ByVal intLine As Integer) As Boolean
        'TRTZM更新
        Dim Rtn As Boolean = True

        Call subMakeSQL_Delete_M(True, intLine)      '実行するSQL文の組み立て

        If FncSQL_Write_Exec() = True Then      '実行
            mintDel_Co = mintDel_Co + 1
        Else
            Rtn = False
        End If

        FncTRTZM_Delete_SUB = Rtn
    End Function

    ''' <summary>
    ''' Loads one slip. It probes PACKFLAG first so the line select knows whether to include that
    ''' column, then reads header rows into mudtT and lines into mudtM and stores both counts. The
    ''' line read uses the mintSign left by the header read, which sets it per header row:
    ''' subSign_Check's value when that row's DKUBN is 10 or less, and 1 otherwise. If the header
    ''' read fails, the line read is skipped and False is returned.
    ''' </summary>
    Public Function FncTRTZ_DATA_Get() As Boolean
        mblnPackFlag = Fnc詰合登録フラグ_Check()

        '符号チェック
        Call subSign_Check()

        'TRTZTBOからデータを取得
        If FncTRTZT_Data_Get() = True Then
            mintT_Raed_Max = mintMax

            'TRTZMBOからデータを取得
            If FncTRTZM_Data_Get() = True Then
                mintM_Raed_Max = mintMax
                FncTRTZ_DATA_Get = True
            Else
                FncTRTZ_DATA_Get = False
            End If
        Else
            FncTRTZ_DATA_Get = False
        End If
    End Function

    '機能   ：取置の引渡・キャンセル処理（ヘッド・明細の区分更新と移動伝票の作成）
    '戻り値 ：True  ：正常終了   False ：エラー
    Public Function FncTRTZ_Torioki_Syori() As Boolean   '''2007/03/27

        ' Inside one transaction, this sets the slip's KUBN and DDATE to the mudtKey values on all
        ' live TRTZM rows and then on all live TRTZT rows. It then writes one IDOTZ row with KUBN
        ' 12 for each line whose intchkDelete is 0. The updates match on company, S_DATE, TENPO,
        ' REGNO and DENP only. IDOTZ amounts use the mintSign already set, because this method
        ' never calls subSign_Check.
        Dim Rtn As Boolean = True
        Dim intLine As Integer
        Dim strwork As String = ""

        Rtn = True

        '初期設定
        sub初期設定()

        'トランザクション開始
        mtrnOracle = mcnnMate.BeginTransaction()
        subMakeSQL_TORIOKI_M()

        If FncSQL_Write_Exec() = True Then
            subMakeSQL_TORIOKI_T()
            If FncSQL_Write_Exec() = True Then
            Else
                Rtn = False
            End If
        Else
            Rtn = False
        End If

        '削除されていない行の移動伝票を追加
        If Rtn = True Then
            For intLine = 1 To mintM_udt_Max
                If mudtM(intLine).intchkDelete = 0 Then
                    '移動伝票取り込み用
                    subMakeSQL_TRTZM_To_Ido(intLine)      '実行するSQL文の組み立て
                    If FncSQL_Write_Exec() = True Then
                    Else
                        Rtn = False
                        Exit For
                    End If
                End If
            Next
        End If

        ' KUBN 2 and KUBN 3 each pick a log label. Any other KUBN leaves the label empty, but the
        ' commit still happens.
        If Rtn = True Then
            Select Case mudtKey.intKUBN
                Case 2
                    strwork = "引渡"
                Case 3
                    strwork = "キャンセル"
            End Select
            mtrnOracle.Commit()
            mobjcommDB.psbログ出力("clsTRTZ ,取置処理 ," & strwork & "   ,取置日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,取置店舗 : " & mudtKey.intTENPO & " ,取置レジ : " & mudtKey.intREGNO & " ,取置伝票番号 : " & mudtKey.intDENP & " ,担当者 : " & Format(mlngTANTO, "#############0"))

        End If

        FncTRTZ_Torioki_Syori = Rtn

    End Function

    ''' <summary>
    ''' Saves an edited slip. Stored lines (GYO above 0) are updated, or soft-deleted when
    ''' intchkDelete is nonzero. New lines (GYO 0) get the next numbers after the stored maximum and
    ''' are inserted, while new lines marked for deletion are skipped. For example, with a stored
    ''' maximum of 5, two new lines become GYO 6 and 7. The header rows are then deleted and
    ''' rewritten from mudtT, all in one transaction.
    ''' </summary>
    Public Function FncTRTZ_Update_Syori() As Boolean
        Dim Rtn As Boolean = True
        Dim intLine As Integer

        Rtn = True

        '初期設定
        sub初期設定()

        '口数の最終を拾う
        ReDim mintudtGyo(1000)

        If FncTRTZMLast_Gyo_Get() = True Then

            'トランザクション開始
            mtrnOracle = mcnnMate.BeginTransaction()

            'TRTZM（明細レコード）追加
            For intLine = 1 To mintM_udt_Max

                '符号チェック
                Call subSign_Check()
                '行に値がある場合
                If mudtM(intLine).intGYO > 0 Then
                    If mudtM(intLine).intchkDelete = 0 Then
                        '詰合フラグがない場合は子品明細行をクリア
                        If mudtM(intLine).intPACKFLAG = 0 Then
                            mudtM(intLine).intBGYO = 0
                        End If
                        If FncTRTZM_Update_SUB(intLine) = True Then
                        Else
                            Rtn = False '更新処理なし
                            Exit For
                        End If
                    Else
                        If FncTRTZM_Delete_SUB(intLine) = True Then
                        Else
                            Rtn = False
                            Exit For
                        End If
                    End If

                Else    '通常の商品データ
                    If mudtM(intLine).intchkDelete = 0 Then
                        mintLast_GYO += 1
                        mudtM(intLine).intGYO = mintLast_GYO
                        ' New lines are always written here with BGYO 0, even when PACKFLAG is
                        ' set. FncTRTZ_Insert_Syori, by contrast, keeps BGYO for such lines.
                        mudtM(intLine).intBGYO = 0
                        If FncTRTZM_Insert_SUB(intLine) = True Then
                        Else
                            Rtn = False    '追加処理なし
                            Exit For
                        End If
                    End If
                End If

            Next

            'TRTZT（ヘッドレコード）追加   'あらかじめ追加データ件数をカウントし、追加する事
            If Rtn = True Then
                If FncTRTZT_Delete() = True Then
                    ' If no line was inserted or updated (only deletions, or nothing at all), the
                    ' header rows have already been deleted above and none are written back.
                    If mintIns_Co = 0 And mintUpd_Co = 0 Then
                    Else

                        ' subMakeSQL_Insert_T writes header GYO as the array position, so the rows
                        ' are renumbered 1..mintT_udt_Max instead of keeping the intGYO read from
                        ' the table.
                        For intLine = 1 To mintT_udt_Max

                            subMakeSQL_Insert_T(intLine)      '実行するSQL文の組み立て
                            If FncSQL_Write_Exec() = True Then
                            Else
                                Rtn = False
                                Exit For
                            End If
                        Next
                    End If
                Else
                    Rtn = False
                End If
            End If

        Else
            Rtn = False
        End If

        If Rtn = True Then

            mtrnOracle.Commit()
            mobjcommDB.psbログ出力("clsTRTZ ,取置登録  ,取置日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,取置店舗 : " & mudtKey.intTENPO & " ,取置レジ : " & mudtKey.intREGNO & " ,取置伝票番号 : " & mudtKey.intDENP & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintIns_Co & "件追加登録しました。 ," & mintUpd_Co & "件変更登録しました。 ," & mintDel_Co & "件削除登録しました。")
        End If

        FncTRTZ_Update_Syori = Rtn

    End Function

    ''' <summary>
    ''' Builds and runs the update for mudtM(intLine), matched by its GYO. On success it stores that
    ''' GYO in mintudtGyo(intLine) and increments mintUpd_Co. An update whose WHERE matches no live
    ''' row still executes without error, so it is counted as well.
    ''' </summary>
    Private Function FncTRTZM_Update_SUB(ByVal intLine As Integer) As Boolean
        Dim Rtn As Boolean = True
        'TRTZM更新
        Call subMakeSQL_UpDate_M(intLine)      '実行するSQL文の組み立て

        If FncSQL_Write_Exec() = True Then
            mintudtGyo(intLine) = mudtM(intLine).intGYO
            mintUpd_Co = mintUpd_Co + 1
        Else
            Rtn = False
        End If
        Return Rtn

    End Function

    '***************************************************************************
    'SQL結果の取得
    '***************************************************************************
    Private Function fncSQL_Read_Exec() As Boolean
        'SQL文実行
        Try

            ' Runs mstrSQL as a query and leaves the open reader in mdrdMate; the caller must read
            ' it and close it. Transaction is not set here, so the command keeps whatever
            ' FncSQL_Write_Exec assigned last. On failure it logs the SQL and returns False.
            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader
            fncSQL_Read_Exec = True
        Catch objException As Exception
            '   AccessLogクラスのログ出力プロシージャをCALL
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            fncSQL_Read_Exec = False
            Exit Function
        Finally
            '★mcnnMateブロック終了
        End Try

    End Function

    '***************************************************************************
    'SQL処理実行
    '***************************************************************************
    Function FncSQL_Write_Exec() As Boolean

        'SQL文実行
        Try
            ' Runs mstrSQL inside mtrnOracle, which must already have been begun on mcnnMate. Any
            ' exception rolls back the whole transaction, not only this statement, then logs the
            ' SQL and returns False, so callers just stop and skip Commit.
            mcmdMate.Transaction = mtrnOracle                                       '2005/05/15
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            mcmdMate.ExecuteNonQuery()
            FncSQL_Write_Exec = True
        Catch objException As Exception
            mtrnOracle.Rollback()
            '   AccessLogクラスのログ出力プロシージャをCALL
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)

            FncSQL_Write_Exec = False
        End Try
    End Function

    'DataTableへの読み込み
    Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, ByRef dtbTRTZ As DataTable) As Integer
        ' Runs the SQL text passed in by the caller and replaces dtbTRTZ's rows with the result.
        ' It returns the row count, or -1 after logging a failure, and leaves mstrSQL untouched.
        ' dtbTRTZ must not be Nothing, because it is cleared before the Try.
        Dim dtrTRTZ As OracleDataReader

        dtbTRTZ.Clear()
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            dtrTRTZ = mcmdMate.ExecuteReader()

            dtbTRTZ.Clear()
            dtbTRTZ.Load(dtrTRTZ, LoadOption.OverwriteChanges)
            FncSQL_DataTable_EXEC = dtbTRTZ.Rows.Count
        Catch objException As Exception
            '   AccessLogクラスのログ出力プロシージャをCALL
            mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)

            FncSQL_DataTable_EXEC = -1
            Exit Function
        End Try

    End Function

    '機能：明細レコード（売上ビューＭ）に取り置きデータを追加する
    '引数：
    '戻値：True    追加処理OK   False   追加処理NG
    '備考：
    '　　：2007/07/03
    Public Function FncTRTZ_Insert_Syori(Optional ByVal bln振替 As Boolean = False) As Boolean
        ' Appends every mudtM line whose intchkDelete is 0 as a new TRTZM row numbered after the
        ' stored maximum GYO. BGYO is kept for lines with PACKFLAG. The header rows are then
        ' rewritten, all in one transaction. With bln振替 and a key KUBN of 1, each inserted line
        ' also gets an IDOTZ row with KUBN 11 and negated quantity and totals.
        Dim Rtn As Boolean = True
        Dim intLine As Integer


        Rtn = True

        '初期設定
        sub初期設定()

        '口数の最終を拾う
        ReDim mintudtGyo(1000)

        If FncTRTZMLast_Gyo_Get() = True Then

            'トランザクション開始
            mtrnOracle = mcnnMate.BeginTransaction()

            'TRTZM（明細レコード）追加
            For intLine = 1 To mintM_udt_Max
                '符号チェック
                Call subSign_Check()

                If mudtM(intLine).intchkDelete = 0 Then
                    mintLast_GYO += 1
                    mudtM(intLine).intGYO = mintLast_GYO

                    '詰合フラグがない場合は子品明細行をクリア
                    If mudtM(intLine).intPACKFLAG = 0 Then
                        mudtM(intLine).intBGYO = 0
                    End If

                    If FncTRTZM_Insert_SUB(intLine) = True Then

                        '振替処理の場合、振替による返品データをIDOTZにも追加する
                        'ａ【引き】の場合だけ行う。
                        If bln振替 = True AndAlso mudtKey.intKUBN = 1 Then

                            '移動伝票取り込み用
                            subMakeSQL_TRTZM_To_Ido(intLine, True)      '実行するSQL文の組み立て
                            If FncSQL_Write_Exec() = True Then
                            Else
                                Rtn = False
                                Exit For
                            End If
                        End If
                    Else
                        Rtn = False    '追加処理なし
                        Exit For
                    End If
                End If
            Next

            'TRTZT（ヘッドレコード）追加   'あらかじめ追加データ件数をカウントし、追加する事
            If Rtn = True Then
                ' When no line was inserted, the existing header rows are left exactly as they
                ' are.
                If mintIns_Co > 0 Then                  '活性と非活性が追加された場合

                    If FncTRTZT_Delete() = True Then
                        For intLine = 1 To mintT_udt_Max

                            subMakeSQL_Insert_T(intLine)      '実行するSQL文の組み立て
                            If FncSQL_Write_Exec() = True Then
                            Else
                                Rtn = False
                                Exit For
                            End If
                        Next
                    Else
                        Rtn = False
                    End If

                End If
            End If
        Else
            Rtn = False    '追加処理なし
        End If

        If Rtn = True Then

            mtrnOracle.Commit()


            mobjcommDB.psbログ出力("clsTRTZ ,取置登録  ,取置日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,取置店舗 : " & mudtKey.intTENPO & " ,取置レジ : " & mudtKey.intREGNO & " ,取置伝票番号 : " & mudtKey.intDENP & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintIns_Co & "件追加登録しました。")


        End If

        FncTRTZ_Insert_Syori = Rtn

    End Function

    ''' <summary>
    ''' Builds the insert from a copy of mudtM(intLine), since the structure is passed ByVal, and
    ''' runs it. On success it stores the GYO in mintudtGyo(intLine) and increments mintIns_Co.
    ''' </summary>
    Private Function FncTRTZM_Insert_SUB(ByVal intLine As Integer) As Boolean
        Dim Rtn As Boolean = True
        'TRTZM（明細レコード）追加
        Call subMakeSQL_Insert_M(mudtM(intLine))      '実行するSQL文の組み立て
        If FncSQL_Write_Exec() = True Then
            mintudtGyo(intLine) = mudtM(intLine).intGYO
            mintIns_Co = mintIns_Co + 1
        Else
            Rtn = False    '追加処理なし
        End If

        Return Rtn

    End Function

    '***************************************************************************
    '取置明細データの取得（TRTZM）
    '***************************************************************************
    Private Function FncTRTZM_Data_Get() As Boolean
        ' Reads the slip's live lines into mudtM(1..n) ordered by GYO and leaves n in mintMax.
        ' KUBN = 1 is always required, and a positive key KUBN is added as a second condition, so
        ' a key KUBN other than 0 or 1 returns no lines. KYAKU and DDATE in the key are not used
        ' as filters. Quantities and totals are multiplied by mintSign on the way in, and NEBK,
        ' NEBKS and the three *ANBN values by mintSign * -1.
        Dim Rtn As Boolean            'リターンコード
        Rtn = True

        mstrSQL = ""

        mstrSQL = " SELECT "
        mstrSQL &= "   NVL(DDATE   ,0 ) AS DDATE  "
        mstrSQL &= "  ,NVL(MKUBN   ,0 ) AS MKUBN  "

        mstrSQL &= "  ,NVL(GYO     ,0 ) AS GYO    "
        mstrSQL &= "  ,NVL(BGYO    ,0 ) AS BGYO   "
        mstrSQL &= "  ,NVL(TANTO   ,0 ) AS TANTO  "
        mstrSQL &= "  ,NVL(SIIRE   ,0 ) AS SIIRE  "
        mstrSQL &= "  ,NVL(MAKER   ,0 ) AS MAKER  "
        mstrSQL &= "  ,NVL(BUMON   ,0 ) AS BUMON  "
        mstrSQL &= "  ,NVL(KYKSU   ,0 ) AS KYKSU  "
        mstrSQL &= "  ,NVL(JAN     ,0 ) AS JAN    "
        mstrSQL &= "  ,NVL(MIX     ,0 ) AS MIX    "
        mstrSQL &= "  ,NVL(ITAK    ,0 ) AS ITAK   "
        mstrSQL &= "  ,NVL(TOKUBAI ,0 ) AS TOKUBAI"
        mstrSQL &= "  ,NVL(TAXKUBN ,0 ) AS TAXKUBN"
        mstrSQL &= "  ,NVL(KOSU    ,0 ) AS KOSU   "
        mstrSQL &= "  ,NVL(DKIN    ,0 ) AS DKIN   "
        mstrSQL &= "  ,NVL(DKINS   ,0 ) AS DKINS  "
        mstrSQL &= "  ,NVL(UKIN    ,0 ) AS UKIN   "
        mstrSQL &= "  ,NVL(UKINS   ,0 ) AS UKINS  "
        mstrSQL &= "  ,NVL(URKIN   ,0 ) AS URKIN  "
        mstrSQL &= "  ,NVL(URKINS  ,0 ) AS URKINS "
        mstrSQL &= "  ,NVL(DKEI    ,0 ) AS DKEI   "
        mstrSQL &= "  ,NVL(DKEIS   ,0 ) AS DKEIS  "
        mstrSQL &= "  ,NVL(UKEI    ,0 ) AS UKEI   "
        mstrSQL &= "  ,NVL(UKEIS   ,0 ) AS UKEIS  "
        mstrSQL &= "  ,NVL(URKEI   ,0 ) AS URKEI  "
        mstrSQL &= "  ,NVL(URKEIS  ,0 ) AS URKEIS "
        mstrSQL &= "  ,NVL(NKUBN   ,0 ) AS NKUBN  "
        mstrSQL &= "  ,NVL(NEBK    ,0 ) AS NEBK   "
        mstrSQL &= "  ,NVL(NEBKS   ,0 ) AS NEBKS  "
        mstrSQL &= "  ,NVL(SKEIANBN,0 ) AS SKEIANBN"
        mstrSQL &= "  ,NVL(MIXANBN ,0 ) AS MIXANBN"
        mstrSQL &= "  ,NVL(TAXANBN ,0 ) AS TAXANBN"
        mstrSQL &= "  ,NVL(KYKSO   ,0 ) AS KYKSO  "
        mstrSQL &= "  ,NVL(KYKSO1  ,0 ) AS KYKSO1 "
        mstrSQL &= "  ,NVL(UTIME   ,0 ) AS UTIME  "
        mstrSQL &= "  ,NVL(ZKOSIN  ,0 ) AS ZKOSIN "
        mstrSQL &= "  ,NVL(HINBAN  ,0 ) AS HINBAN "
        mstrSQL &= "  ,NVL(COLONO  ,0 ) AS COLONO "
        mstrSQL &= "  ,NVL(SIZENO  ,0 ) AS SIZENO "
        mstrSQL &= "  ,NVL(KISETU  ,0 ) AS KISETU "
        mstrSQL &= "  ,NVL(SSIZE      , ' ') AS SSIZE "
        mstrSQL &= "  ,NVL(COLOR      , ' ') AS COLOR "
        ' The read of PACKFLAG further down tests the same flag. The select and the read must stay
        ' in step, or Item("PACKFLAG") would fail.
        If mblnPackFlag = True Then
            mstrSQL &= "  ,NVL(PACKFLAG  ,0 ) AS PACKFLAG "
        End If
        mstrSQL &= "  ,COALESCE(TAXNO, 0) AS TAXNO "
        mstrSQL &= "  ,COALESCE(TAXRATE, 0) AS TAXRATE "
        mstrSQL &= "  ,COALESCE(TAXNO_D, 0) AS TAXNO_D "
        mstrSQL &= "  ,COALESCE(TAXRATE_D, 0) AS TAXRATE_D "
        mstrSQL &= "  ,COALESCE(TAXSWITCHFLAG, 0) AS TAXSWITCHFLAG "

        mstrSQL &= " FROM TRTZM "
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND KUBN    = 1 "
        mstrSQL &= "   AND DELDATE = 0 "

        If mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intREGNO > 0 Then
            mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL &= " ORDER BY S_DATE , TENPO , REGNO , DENP , GYO "

        '確定されたSQL文をOracleに渡し実行する
        If fncSQL_Read_Exec() = True Then

            mintMax = 0
            ' ReDim to -1 empties the array. Each row then grows it by one with Preserve, so index
            ' 0 stays unused.
            ReDim mudtM(-1)

            While mdrdMate.Read = True
                mintMax = mintMax + 1
                ReDim Preserve mudtM(mintMax)          '配列オーバーフロー対策

                With mudtM(mintMax)

                    ' Every row overwrites mudtKey.intDDATE, so the last line's DDATE replaces the
                    ' value the header read stored.
                    mudtKey.intDDATE = mdrdMate.Item("DDATE")

                    .intMKUBN = mdrdMate.Item("MKUBN")
                    .intGYO = mdrdMate.Item("GYO")
                    .intBGYO = mdrdMate.Item("BGYO")
                    .lngTANTO = mdrdMate.Item("TANTO")
                    .intSIIRE = mdrdMate.Item("SIIRE")
                    .intMAKER = mdrdMate.Item("MAKER")
                    .intBUMON = mdrdMate.Item("BUMON")
                    .intKYKSU = mdrdMate.Item("KYKSU")
                    .lngJAN = mdrdMate.Item("JAN")
                    .intMIX = mdrdMate.Item("MIX")
                    .intITAK = mdrdMate.Item("ITAK")
                    .intTOKUBAI = mdrdMate.Item("TOKUBAI")
                    .intTAXKUBN = mdrdMate.Item("TAXKUBN")
                    .decKOSU = CDec(mdrdMate.Item("KOSU")) * mintSign
                    .decDKIN = CDec(mdrdMate.Item("DKIN"))
                    .decDKINS = CDec(mdrdMate.Item("DKINS"))
                    .decUKIN = CDec(mdrdMate.Item("UKIN"))
                    .decUKINS = CDec(mdrdMate.Item("UKINS"))
                    .decURKIN = CDec(mdrdMate.Item("URKIN")) * mintSign
                    .decURKINS = CDec(mdrdMate.Item("URKINS")) * mintSign
                    '符号のチェック
                    .decDKEI = CDec(mdrdMate.Item("DKEI")) * mintSign
                    .decDKEIS = CDec(mdrdMate.Item("DKEIS")) * mintSign
                    .decUKEI = CDec(mdrdMate.Item("UKEI")) * mintSign
                    .decUKEIS = CDec(mdrdMate.Item("UKEIS")) * mintSign
                    .decURKEN = CDec(mdrdMate.Item("URKEI")) * mintSign
                    .decURKES = CDec(mdrdMate.Item("URKEIS")) * mintSign
                    .intNKUBN = mdrdMate.Item("NKUBN")
                    ' For example, with mintSign 1 a stored NEBK of 100 is read as -100, and the
                    ' builders write -100 * 1 * -1 = 100 back.
                    .decNEBK = CDec(mdrdMate.Item("NEBK")) * mintSign * -1
                    .decNEBKS = CDec(mdrdMate.Item("NEBKS")) * mintSign * -1
                    .decSKEIANBN = CDec(mdrdMate.Item("SKEIANBN")) * mintSign * -1
                    .decMIXANBN = CDec(mdrdMate.Item("MIXANBN")) * mintSign * -1
                    .decTAXANBN = CDec(mdrdMate.Item("TAXANBN")) * mintSign * -1
                    .intKYKSO = CInt(mdrdMate.Item("KYKSO"))
                    .intKYKSO1 = CInt(mdrdMate.Item("KYKSO1"))
                    .intUTIME = CInt(mdrdMate.Item("UTIME"))
                    .intZKOSIN = mdrdMate.Item("ZKOSIN")
                    .strHINBAN = mdrdMate.Item("HINBAN")
                    .intCOLONO = mdrdMate.Item("COLONO")
                    .intSIZENO = mdrdMate.Item("SIZENO")
                    .intKISETU = mdrdMate.Item("KISETU")
                    ' COLOR fills strCOLONAME and SSIZE fills strSIZENAME. Their NVL default makes
                    ' a null column read as a single space.
                    .strCOLONAME = mdrdMate.Item("COLOR")
                    .strSIZENAME = mdrdMate.Item("SSIZE")
                    If mblnPackFlag = True Then
                        .intPACKFLAG = mdrdMate.Item("PACKFLAG")
                    End If

                    .intTAXNO = mdrdMate.Item("TAXNO")
                    .decTAXRATE = CDec(mdrdMate.Item("TAXRATE"))
                    .intTAXNO_D = mdrdMate.Item("TAXNO_D")
                    .decTAXRATE_D = CDec(mdrdMate.Item("TAXRATE_D"))
                    .intTAXSWITCHFLAG = mdrdMate.Item("TAXSWITCHFLAG")


                End With
            End While
            Rtn = True
        Else
            Rtn = False
        End If
        If Not mdrdMate Is Nothing Then
            mdrdMate.Close()
        End If
        FncTRTZM_Data_Get = Rtn

    End Function

    '***************************************************************************
    '明細の最終行の取得
    '***************************************************************************
    Private Function FncTRTZMLast_Gyo_Get() As Boolean

        ' Sets mintLast_GYO to the highest GYO of the slip, or 0 when there is none.
        ' All key fields must match exactly; zero is not treated as "any" here.
        Dim Rtn As Boolean = True

        mstrSQL = " SELECT "
        mstrSQL &= "    MAX(NVL(GYO ,0 )) AS GYO"
        mstrSQL &= "   FROM TRTZM "
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL &= "   AND KYAKU  = " & mudtKey.lngKYAKU
        mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        ' DELDATE and BGYO are not filtered, so soft-deleted lines and child lines are counted
        ' too. A new line therefore never reuses the GYO of a deleted or child line.

        '確定されたSQL文をOracleに渡し実行する
        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .Read = True Then
                    ' MAX over no matching rows still returns one row holding NULL. That is why
                    ' the DBNull test, not the missing-row branch, handles a slip with no lines.
                    If IsDBNull(.Item("GYO")) Then
                        mintLast_GYO = 0
                    Else
                        mintLast_GYO = CInt(.Item("GYO"))
                    End If
                Else
                    mintLast_GYO = 0
                End If
            End With
        Else
            Rtn = False
        End If
        If Not mdrdMate Is Nothing Then
            mdrdMate.Close()
        End If

        Return Rtn

    End Function

    ''' <summary>
    ''' Builds, into mstrSQL, the TRTZM insert for Item under the current key and mlngTANTO, but
    ''' runs nothing. The column list and the values list must stay in the same order, and PACKFLAG
    ''' is added to both under the same mblnPackFlag test. CCD comes from mudtKey.lngCCD, which
    ''' FncTRTZT_Data_Get sets from the first header row.
    ''' </summary>
    Private Sub subMakeSQL_Insert_M(ByVal Item As Data_M)
        Dim StrCOLONAME As String = ""
        Dim StrSIZENAME As String = ""

        StrCOLONAME = Fncバイトカット(Item.strCOLONAME, 10)
        StrSIZENAME = Fncバイトカット(Item.strSIZENAME, 10)

        'ファイルへの書込み
        mstrSQL = ""
        mstrSQL &= " INSERT   INTO  TRTZM  ( "
        mstrSQL &= "  KAISYA  "
        mstrSQL &= " ,S_DATE  "
        mstrSQL &= " ,TENPO   "
        mstrSQL &= " ,REGNO   "
        mstrSQL &= " ,KUBN    "
        mstrSQL &= " ,KYAKU   "
        mstrSQL &= " ,DDATE   "
        mstrSQL &= " ,DENP    "

        mstrSQL &= " ,MKUBN      "
        mstrSQL &= " ,CCD        "
        mstrSQL &= " ,GYO        "
        mstrSQL &= " ,BGYO       "
        mstrSQL &= " ,TANTO      "
        mstrSQL &= " ,SIIRE      "
        mstrSQL &= " ,MAKER      "
        mstrSQL &= " ,BUMON      "
        mstrSQL &= " ,KYKSU      "
        mstrSQL &= " ,JAN        "
        mstrSQL &= " ,MIX        "
        mstrSQL &= " ,ITAK       "
        mstrSQL &= " ,TOKUBAI    "
        mstrSQL &= " ,TAXKUBN    "
        mstrSQL &= " ,KOSU       "
        mstrSQL &= " ,DKIN       "
        mstrSQL &= " ,DKINS      "
        mstrSQL &= " ,UKIN       "
        mstrSQL &= " ,UKINS      "
        mstrSQL &= " ,URKIN      "
        mstrSQL &= " ,URKINS     "
        mstrSQL &= " ,DKEI       "
        mstrSQL &= " ,DKEIS      "
        mstrSQL &= " ,UKEI       "
        mstrSQL &= " ,UKEIS      "
        mstrSQL &= " ,URKEI      "
        mstrSQL &= " ,URKEIS     "
        mstrSQL &= " ,NKUBN      "
        mstrSQL &= " ,NEBK       "
        mstrSQL &= " ,NEBKS      "
        mstrSQL &= " ,SKEIANBN   "
        mstrSQL &= " ,MIXANBN    "
        mstrSQL &= " ,TAXANBN    "
        mstrSQL &= " ,KYKSO      "
        mstrSQL &= " ,KYKSO1     "
        mstrSQL &= " ,UTIME      "
        mstrSQL &= " ,ZKOSIN     "

        mstrSQL &= " ,SETDATE "
        mstrSQL &= " ,HENDATE "
        mstrSQL &= " ,DELDATE "
        mstrSQL &= " ,KOSDATE "
        mstrSQL &= " ,KOSTIME "
        mstrSQL &= " ,TNMTNO  "
        mstrSQL &= " ,PGMID   "
        mstrSQL &= " ,HINBAN  "
        mstrSQL &= " ,COLONO  "
        mstrSQL &= " ,SIZENO  "
        mstrSQL &= " ,KISETU  "

        mstrSQL &= "  ,SSIZE "
        mstrSQL &= "  ,COLOR "

        If mblnPackFlag = True Then
            mstrSQL &= " ,PACKFLAG "
        End If
        mstrSQL &= " ,TAXNO "
        mstrSQL &= " ,TAXRATE "
        mstrSQL &= " ,TAXNO_D "
        mstrSQL &= " ,TAXRATE_D "
        mstrSQL &= " ,TAXSWITCHFLAG "

        mstrSQL &= "     )  VALUES (  "    '2006/7/27追記

        mstrSQL &= "   " & mintKaisya
        mstrSQL &= " , " & mudtKey.intS_DATE
        mstrSQL &= " , " & mudtKey.intTENPO
        mstrSQL &= " , " & mudtKey.intREGNO
        mstrSQL &= " , " & mudtKey.intKUBN
        mstrSQL &= " , " & mudtKey.lngKYAKU
        mstrSQL &= " , " & mudtKey.intDDATE
        mstrSQL &= " , " & mudtKey.intDENP

        mstrSQL &= " , " & Item.intMKUBN
        mstrSQL &= " , " & mudtKey.lngCCD
        mstrSQL &= " , " & Item.intGYO
        mstrSQL &= " , " & Item.intBGYO
        mstrSQL &= " , " & mlngTANTO
        mstrSQL &= " , " & Item.intSIIRE
        mstrSQL &= " , " & Item.intMAKER
        mstrSQL &= " , " & Item.intBUMON
        mstrSQL &= " , " & Item.intKYKSU
        mstrSQL &= " , " & Item.lngJAN
        mstrSQL &= " , " & Item.intMIX
        mstrSQL &= " , " & Item.intITAK
        mstrSQL &= " , " & Item.intTOKUBAI
        mstrSQL &= " , " & Item.intTAXKUBN
        ' Only KOSU, the six *KEI totals (by mintSign) and the five fields from NEBK to TAXANBN
        ' (by mintSign * -1) are sign-adjusted here. DKIN through URKINS are written as held.
        mstrSQL &= " , " & (Item.decKOSU * mintSign)
        mstrSQL &= " , " & Item.decDKIN
        mstrSQL &= " , " & Item.decDKINS
        mstrSQL &= " , " & Item.decUKIN
        mstrSQL &= " , " & Item.decUKINS
        mstrSQL &= " , " & Item.decURKIN
        mstrSQL &= " , " & Item.decURKINS
        mstrSQL &= " , " & Item.decDKEI * mintSign
        mstrSQL &= " , " & Item.decDKEIS * mintSign
        mstrSQL &= " , " & Item.decUKEI * mintSign
        mstrSQL &= " , " & Item.decUKEIS * mintSign
        mstrSQL &= " , " & Item.decURKEN * mintSign
        mstrSQL &= " , " & Item.decURKES * mintSign
        mstrSQL &= " , " & Item.intNKUBN
        mstrSQL &= " , " & Item.decNEBK * mintSign * -1
        mstrSQL &= " , " & Item.decNEBKS * mintSign * -1
        mstrSQL &= " , " & Item.decSKEIANBN * mintSign * -1
        mstrSQL &= " , " & Item.decMIXANBN * mintSign * -1
        mstrSQL &= " , " & Item.decTAXANBN * mintSign * -1
        mstrSQL &= " , " & Item.intKYKSO
        mstrSQL &= " , " & Item.intKYKSO1
        mstrSQL &= " , " & Item.intUTIME
        mstrSQL &= " , " & Item.intZKOSIN

        ' SETDATE and KOSDATE take mintSysDate, while HENDATE and DELDATE start at 0. Every query
        ' here treats DELDATE 0 as a live row.
        mstrSQL &= " , " & mintSysDate
        mstrSQL &= " , 0 "
        mstrSQL &= " , 0 "
        mstrSQL &= " , " & mintSysDate
        mstrSQL &= " , " & mintSysTime
        mstrSQL &= " , " & mintTNMTNO
        mstrSQL &= " , " & "'" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL &= " , " & "'" & Replace(Item.strHINBAN, "'", "''") & "'"
        mstrSQL &= " , " & Item.intCOLONO
        mstrSQL &= " , " & Item.intSIZENO
        mstrSQL &= " , " & Item.intKISETU
        mstrSQL &= " ,'" & Replace(StrSIZENAME, "'", "''") & "'"
        mstrSQL &= " ,'" & Replace(StrCOLONAME, "'", "''") & "'"
        If mblnPackFlag = True Then
            mstrSQL &= " , " & Item.intPACKFLAG
        End If
        mstrSQL &= " ,  " & Item.intTAXNO
        mstrSQL &= " ,  " & Item.decTAXRATE
        mstrSQL &= " ,  " & Item.intTAXNO_D
        mstrSQL &= " ,  " & Item.decTAXRATE_D
        mstrSQL &= " ,  " & Item.intTAXSWITCHFLAG
        mstrSQL &= "     ) "


    End Sub

    ''' <summary>
    ''' Builds an update of every column of one stored line, matched by the full slip key plus its
    ''' GYO and limited to live rows. Sign handling follows the same field-by-field rules as
    ''' subMakeSQL_Insert_M. HENDATE and the KOS stamps take mintSysDate and mintSysTime, and
    ''' SETDATE and DELDATE are left alone.
    ''' </summary>
    Private Sub subMakeSQL_UpDate_M(ByVal intLine As Integer)
        Dim StrCOLONAME As String = ""
        Dim StrSIZENAME As String = ""

        StrCOLONAME = Fncバイトカット(mudtM(intLine).strCOLONAME, 10)
        StrSIZENAME = Fncバイトカット(mudtM(intLine).strSIZENAME, 10)

        With mudtM(intLine)
            mstrSQL = " UPDATE TRTZM SET "
            mstrSQL &= "  MKUBN   = " & .intMKUBN
            mstrSQL &= " ,CCD     = " & mudtKey.lngCCD
            mstrSQL &= " ,DDATE   = " & mudtKey.intDDATE
            mstrSQL &= " ,GYO     = " & .intGYO
            mstrSQL &= " ,BGYO    = " & .intBGYO
            mstrSQL &= " ,TANTO   = " & mlngTANTO
            mstrSQL &= " ,SIIRE   = " & .intSIIRE
            mstrSQL &= " ,MAKER   = " & .intMAKER
            mstrSQL &= " ,BUMON   = " & .intBUMON
            mstrSQL &= " ,KYKSU   = " & .intKYKSU
            mstrSQL &= " ,JAN     = " & .lngJAN
            mstrSQL &= " ,MIX     = " & .intMIX
            mstrSQL &= " ,ITAK    = " & .intITAK
            mstrSQL &= " ,TOKUBAI = " & .intTOKUBAI
            mstrSQL &= " ,TAXKUBN = " & .intTAXKUBN
            mstrSQL &= " ,KOSU    = " & (.decKOSU * mintSign)
            mstrSQL &= " ,DKIN    = " & .decDKIN
            mstrSQL &= " ,DKINS   = " & .decDKINS
            mstrSQL &= " ,UKIN    = " & .decUKIN
            mstrSQL &= " ,UKINS   = " & .decUKINS
            mstrSQL &= " ,URKIN   = " & .decURKIN
            mstrSQL &= " ,URKINS  = " & .decURKINS
            mstrSQL &= " ,DKEI    = " & (.decDKEI * mintSign)
            mstrSQL &= " ,DKEIS   = " & (.decDKEIS * mintSign)             '2005/12/08
            mstrSQL &= " ,UKEI    = " & (.decUKEI * mintSign)              '2005/12/08
            mstrSQL &= " ,UKEIS   = " & (.decUKEIS * mintSign)             '2005/12/08
            mstrSQL &= " ,URKEI   = " & (.decURKEN * mintSign)             '2005/12/08
            mstrSQL &= " ,URKEIS  = " & (.decURKES * mintSign)             '2005/12/08
            mstrSQL &= " ,NKUBN   = " & .intNKUBN
            mstrSQL &= " ,NEBK    = " & (.decNEBK * mintSign) * -1     '符号のチェック 2005/10/05  2005/12/08
            mstrSQL &= " ,NEBKS   = " & (.decNEBKS * mintSign) * -1    '符号のチェック 2005/10/05  2005/12/08
            mstrSQL &= " ,SKEIANBN = " & (.decSKEIANBN * mintSign) * -1
            mstrSQL &= " ,MIXANBN = " & (.decMIXANBN * mintSign) * -1      '2005/11/03
            mstrSQL &= " ,TAXANBN = " & (.decTAXANBN * mintSign) * -1
            mstrSQL &= " ,KYKSO   = " & .intKYKSO
            mstrSQL &= " ,KYKSO1  = " & .intKYKSO1
            mstrSQL &= " ,UTIME   = " & .intUTIME
            mstrSQL &= " ,ZKOSIN  = " & .intZKOSIN
            '処理ステータス
            mstrSQL &= " ,HENDATE    = " & mintSysDate
            mstrSQL &= " ,KOSDATE    = " & mintSysDate
            mstrSQL &= " ,KOSTIME    = " & mintSysTime
            '対象プログラム
            mstrSQL &= " ,PGMID      = " & "'" & Replace(mstrPGMID, "'", "''") & "'"

            mstrSQL &= " ,HINBAN     = " & "'" & Replace(.strHINBAN, "'", "''") & "'"

            mstrSQL &= " ,COLONO     = " & .intCOLONO
            mstrSQL &= " ,SIZENO     = " & .intSIZENO
            mstrSQL &= " ,KISETU     = " & .intKISETU
            mstrSQL &= " ,SSIZE    = " & "'" & Replace(StrSIZENAME, "'", "''") & "'"
            mstrSQL &= " ,COLOR    = " & "'" & Replace(StrCOLONAME, "'", "''") & "'"

            If mblnPackFlag = True Then
                mstrSQL &= " ,PACKFLAG     = " & .intPACKFLAG
            End If
            mstrSQL &= "  ,TAXNO = " & .intTAXNO
            mstrSQL &= "  ,TAXRATE = " & .decTAXRATE
            mstrSQL &= "  ,TAXNO_D = " & .intTAXNO_D
            mstrSQL &= "  ,TAXRATE_D = " & .decTAXRATE_D
            mstrSQL &= "  ,TAXSWITCHFLAG = " & .intTAXSWITCHFLAG
            mstrSQL &= " WHERE "
            mstrSQL &= "       KAISYA = " & mintKaisya
            mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
            mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
            mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
            mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
            mstrSQL &= "   AND KYAKU  = " & mudtKey.lngKYAKU
            mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
            mstrSQL &= "   AND GYO    = " & .intGYO
            mstrSQL &= "   AND DELDATE= 0 "
        End With
    End Sub

    ''' <summary>
    ''' Builds a soft delete that sets DELDATE and the KOS stamps to today's values on live rows of
    ''' the slip key. With blnGYO_Delete True only the line with mudtM(intLine).intGYO is hit; with
    ''' False every live line of the slip would be marked.
    ''' </summary>
    Private Sub subMakeSQL_Delete_M(ByVal blnGYO_Delete As Boolean, ByVal intLine As Integer)
        '処理ステータス
        mstrSQL = " UPDATE TRTZM SET "
        mstrSQL &= "  DELDATE    = " & mintSysDate
        mstrSQL &= " ,KOSDATE    = " & mintSysDate
        mstrSQL &= " ,KOSTIME    = " & mintSysTime
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL &= "   AND KYAKU  = " & mudtKey.lngKYAKU
        mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        If blnGYO_Delete = True Then
            mstrSQL &= "  AND GYO  = " & mudtM(intLine).intGYO
        End If
        mstrSQL &= "  AND DELDATE  = 0 "
    End Sub
    ''' <summary>
    ''' Builds the update that moves all live lines of the slip to mudtKey.intKUBN and intDDATE. The
    ''' WHERE leaves out KUBN and KYAKU, so lines are found whatever their current KUBN is. The
    ''' stamps use Now.
    ''' </summary>
    Private Sub subMakeSQL_TORIOKI_M()
        '処理ステータス
        mstrSQL = " UPDATE TRTZM SET "
        mstrSQL &= "  KUBN       = " & mudtKey.intKUBN
        mstrSQL &= " ,DDATE      = " & mudtKey.intDDATE
        mstrSQL &= " ,KOSDATE    = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSTIME    = " & Format(Now, "HHmmss")

        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        mstrSQL &= "  AND DELDATE  = 0 "
    End Sub

    '***************************************************************************
    'ヘッドデータの取得（TRTZT）
    '***************************************************************************
    Private Function FncTRTZT_Data_Get() As Boolean
        ' Reads live header rows with KUBN 1, plus the key KUBN when it is positive, into
        ' mudtT(1..n); each other key field filters only when it is above 0. The first row copies
        ' its CCD, REGNO and DDATE into mudtKey, and later writes use them. Each row sets its own
        ' sign (subSign_Check's value when DKUBN is 10 or less, otherwise 1), and all thirteen
        ' DATA values are multiplied by it.
        Dim Rtn As Boolean

        Rtn = True

        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL &= "  NVL(CCD              , 0  ) AS  CCD    "
        mstrSQL &= " ,NVL(REGNO            , 0  ) AS  REGNO  "
        mstrSQL &= " ,NVL(DDATE            , 0  ) AS  DDATE  "
        mstrSQL &= " ,NVL(GYO              , 0  ) AS  GYO    "
        mstrSQL &= " ,NVL(TANTO            , 0  ) AS  TANTO  "
        mstrSQL &= " ,NVL(KYKSO            , 0  ) AS  KYKSO  "
        mstrSQL &= " ,NVL(UTIME            , 0  ) AS  UTIME  "
        mstrSQL &= " ,NVL(DKUBN            , 0  ) AS  DKUBN  "
        mstrSQL &= " ,NVL(DATA1            , 0  ) AS  DATA1  "
        mstrSQL &= " ,NVL(DATA2            , 0  ) AS  DATA2  "
        mstrSQL &= " ,NVL(DATA3            , 0  ) AS  DATA3  "
        mstrSQL &= " ,NVL(DATA4            , 0  ) AS  DATA4  "
        mstrSQL &= " ,NVL(DATA5            , 0  ) AS  DATA5  "
        mstrSQL &= " ,NVL(DATA6            , 0  ) AS  DATA6  "
        mstrSQL &= " ,NVL(DATA7            , 0  ) AS  DATA7  "
        mstrSQL &= " ,NVL(DATA8            , 0  ) AS  DATA8  "
        mstrSQL &= " ,NVL(DATA9            , 0  ) AS  DATA9  "
        mstrSQL &= " ,NVL(DATA10           , 0  ) AS  DATA10 "
        mstrSQL &= " ,NVL(DATA11           , 0  ) AS  DATA11 "
        mstrSQL &= " ,NVL(DATA12           , 0  ) AS  DATA12 "
        mstrSQL &= " ,NVL(DATA13           , 0  ) AS  DATA13 "
        mstrSQL &= " ,NVL(MEMO1            , ' ') AS  MEMO1  "
        mstrSQL &= " ,NVL(MEMO2            , ' ') AS  MEMO2  "
        mstrSQL &= "   FROM TRTZT "
        mstrSQL &= "  WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND DELDATE = 0 "
        mstrSQL &= "   AND KUBN    = 1 "

        If mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intREGNO > 0 Then
            mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.lngKYAKU > 0 Then
            mstrSQL &= "   AND KYAKU  = " & mudtKey.lngKYAKU
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        End If
        mstrSQL &= " ORDER BY S_DATE , TENPO , REGNO , DENP "

        '確定されたSQL文をOracleに渡し実行する
        If fncSQL_Read_Exec() = True Then
            mintMax = 0
            ReDim mudtT(-1)

            While mdrdMate.Read = True
                mintMax = mintMax + 1
                ReDim Preserve mudtT(mintMax)          '配列オーバーフロー対策
                With mudtT(mintMax)
                    '読み込みキー情報のセット
                    If mintMax = 1 Then
                        mudtKey.lngCCD = mdrdMate.Item("CCD")
                        mudtKey.intREGNO = mdrdMate.Item("REGNO")
                        mudtKey.intDDATE = mdrdMate.Item("DDATE")
                    End If

                    .intGYO = mdrdMate.Item("GYO")
                    .lngTANTO = mdrdMate.Item("TANTO")
                    .intKYKSO = mdrdMate.Item("KYKSO")
                    .intUTIME = mdrdMate.Item("UTIME")
                    .intDKUBN = mdrdMate.Item("DKUBN")
                    If .intDKUBN <= 10 Then
                        Call subSign_Check()
                    Else
                        mintSign = 1
                    End If
                    .DecDATA1 = CDec(mdrdMate.Item("DATA1")) * mintSign
                    .DecDATA2 = CDec(mdrdMate.Item("DATA2")) * mintSign
                    .DecDATA3 = CDec(mdrdMate.Item("DATA3")) * mintSign
                    .DecDATA4 = CDec(mdrdMate.Item("DATA4")) * mintSign
                    .DecDATA5 = CDec(mdrdMate.Item("DATA5")) * mintSign
                    .DecDATA6 = CDec(mdrdMate.Item("DATA6")) * mintSign
                    .DecDATA7 = CDec(mdrdMate.Item("DATA7")) * mintSign
                    .DecDATA8 = CDec(mdrdMate.Item("DATA8")) * mintSign
                    .DecDATA9 = CDec(mdrdMate.Item("DATA9")) * mintSign
                    .DecDATA10 = CDec(mdrdMate.Item("DATA10")) * mintSign
                    .DecDATA11 = CDec(mdrdMate.Item("DATA11")) * mintSign
                    .DecDATA12 = CDec(mdrdMate.Item("DATA12")) * mintSign
                    .DecDATA13 = CDec(mdrdMate.Item("DATA13")) * mintSign
                    .strMEMO1 = mdrdMate.Item("MEMO1")
                    .strMEMO2 = mdrdMate.Item("MEMO2")
                End With
            End While
            Rtn = True
        Else
            Rtn = False
        End If
        If Not mdrdMate Is Nothing Then
            mdrdMate.Close()
        End If
        FncTRTZT_Data_Get = Rtn

    End Function

    ''' <summary>
    ''' Physically deletes every header row of the exact slip key, whether soft-deleted or not,
    ''' inside mtrnOracle; callers then insert fresh rows from mudtT. A key that matches no row
    ''' still returns True.
    ''' </summary>
    Private Function FncTRTZT_Delete() As Boolean
        Dim Rtn As Boolean = True

        mstrSQL = " DELETE FROM TRTZT "

        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        mstrSQL &= "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL &= "   AND KYAKU  = " & mudtKey.lngKYAKU
        mstrSQL &= "   AND DENP   = " & mudtKey.intDENP

        '2006 / 08 / 30 TRTZTの物理削除
        If FncSQL_Write_Exec() = True Then
        Else
            Rtn = False
        End If

        Return Rtn
    End Function

    ''' <summary>
    ''' Builds the TRTZT insert for mudtT(intLine), first setting mintSign for that row by the same
    ''' DKUBN rule the read uses. GYO is written as intLine. DATA1 and DATA2 always carry the sign;
    ''' when DKUBN is 0, DATA3 to DATA13 carry it too, otherwise only DATA5 among them does and the
    ''' rest are written as held.
    ''' </summary>
    Public Sub subMakeSQL_Insert_T(ByVal intLine As Integer)
        If mudtT(intLine).intDKUBN <= 10 Then
            Call subSign_Check()
        Else
            mintSign = 1
        End If
        mstrSQL = ""

        mstrSQL &= " INSERT   INTO  TRTZT  ( "
        mstrSQL &= "  KAISYA  "
        mstrSQL &= " ,S_DATE  "
        mstrSQL &= " ,TENPO   "
        mstrSQL &= " ,REGNO   "
        mstrSQL &= " ,KUBN    "
        mstrSQL &= " ,KYAKU   "
        mstrSQL &= " ,CCD     "
        mstrSQL &= " ,DDATE   "
        mstrSQL &= " ,DENP    "

        mstrSQL &= " ,GYO     "
        mstrSQL &= " ,TANTO   "
        mstrSQL &= " ,KYKSO   "
        mstrSQL &= " ,UTIME   "
        mstrSQL &= " ,DKUBN   "
        mstrSQL &= " ,DATA1   "
        mstrSQL &= " ,DATA2   "
        mstrSQL &= " ,DATA3   "
        mstrSQL &= " ,DATA4   "
        mstrSQL &= " ,DATA5   "
        mstrSQL &= " ,DATA6   "
        mstrSQL &= " ,DATA7   "
        mstrSQL &= " ,DATA8   "
        mstrSQL &= " ,DATA9   "
        mstrSQL &= " ,DATA10  "
        mstrSQL &= " ,DATA11  "
        mstrSQL &= " ,DATA12  "
        mstrSQL &= " ,DATA13  "
        mstrSQL &= " ,MEMO1         "
        mstrSQL &= " ,MEMO2         "
        mstrSQL &= " ,SETDATE       "
        mstrSQL &= " ,HENDATE       "
        mstrSQL &= " ,DELDATE       "
        mstrSQL &= " ,KOSDATE       "
        mstrSQL &= " ,KOSTIME       "
        mstrSQL &= " ,TNMTNO        "
        mstrSQL &= " ,PGMID         "
        mstrSQL &= "     )  Values (  "

        mstrSQL &= "   " & mintKaisya
        mstrSQL &= " , " & mudtKey.intS_DATE
        mstrSQL &= " , " & mudtKey.intTENPO
        mstrSQL &= " , " & mudtKey.intREGNO
        mstrSQL &= " , " & mudtKey.intKUBN
        mstrSQL &= " , " & mudtKey.lngKYAKU
        mstrSQL &= " , " & mudtKey.lngCCD
        mstrSQL &= " , " & mudtKey.intDDATE
        mstrSQL &= " , " & mudtKey.intDENP

        mstrSQL &= " , " & intLine
        mstrSQL &= " , " & mlngTANTO
        mstrSQL &= " , " & mudtT(intLine).intKYKSO
        mstrSQL &= " , " & mudtT(intLine).intUTIME
        mstrSQL &= " , " & mudtT(intLine).intDKUBN
        mstrSQL &= " , " & (mudtT(intLine).DecDATA1 * mintSign)
        mstrSQL &= " , " & (mudtT(intLine).DecDATA2 * mintSign)

        If mudtT(intLine).intDKUBN = 0 Then
            mstrSQL &= " , " & (mudtT(intLine).DecDATA3 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA4 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA5 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA6 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA7 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA8 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA9 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA10 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA11 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA12 * mintSign)
            mstrSQL &= " , " & (mudtT(intLine).DecDATA13 * mintSign)
        Else
            mstrSQL &= " , " & mudtT(intLine).DecDATA3
            mstrSQL &= " , " & mudtT(intLine).DecDATA4
            mstrSQL &= " , " & (mudtT(intLine).DecDATA5 * mintSign)
            mstrSQL &= " , " & mudtT(intLine).DecDATA6
            mstrSQL &= " , " & mudtT(intLine).DecDATA7
            mstrSQL &= " , " & mudtT(intLine).DecDATA8
            mstrSQL &= " , " & mudtT(intLine).DecDATA9
            mstrSQL &= " , " & mudtT(intLine).DecDATA10
            mstrSQL &= " , " & mudtT(intLine).DecDATA11
            mstrSQL &= " , " & mudtT(intLine).DecDATA12
            mstrSQL &= " , " & mudtT(intLine).DecDATA13
        End If

        mstrSQL &= " , " & "'" & Replace(mudtT(intLine).strMEMO1, "'", "''") & "'"
        mstrSQL &= " , " & "'" & Replace(mudtT(intLine).strMEMO2, "'", "''") & "'"

        mstrSQL &= " , " & mintSysDate
        mstrSQL &= " , 0 "
        mstrSQL &= " , 0 "
        mstrSQL &= " , " & mintSysDate
        mstrSQL &= " , " & mintSysTime
        mstrSQL &= " , " & mintTNMTNO
        mstrSQL &= " , " & "'" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL &= "     ) "
    End Sub

    Private Sub subMakeSQL_TORIOKI_T()
        '処理ステータス
        mstrSQL = " UPDATE TRTZT SET "
        mstrSQL &= "  KUBN       = " & mudtKey.intKUBN
        mstrSQL &= " ,DDATE      = " & mudtKey.intDDATE
        mstrSQL &= " ,KOSDATE    = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSTIME    = " & Format(Now, "HHmmss")

        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL &= "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL &= "   AND REGNO  = " & mudtKey.intREGNO
        mstrSQL &= "   AND DENP   = " & mudtKey.intDENP
        mstrSQL &= "  AND DELDATE  = 0 "
    End Sub

    ''' <summary>
    ''' Moves every row of the company with KYAKU lngOldKyaku to lngNewKyaku in TRTZM, TRTZT and
    ''' REQODR, in that order, and also sets CCD to lngNewCCD in the first two. It begins no
    ''' transaction: it runs in mtrnOracle as the caller set it, stops at the first failure (which
    ''' FncSQL_Write_Exec has already rolled back) and leaves Commit to the caller. Soft-deleted
    ''' rows are moved as well, because DELDATE is not filtered.
    ''' </summary>
    Public Function Fnc顧客番号変更(ByVal lngNewKyaku As Long, ByVal lngNewCCD As Long, ByVal lngOldKyaku As Long) As Boolean

        'TRTZMの更新
        If Fnc顧客番号変更_TRTZM(lngNewKyaku, lngNewCCD, lngOldKyaku) = False Then
            Fnc顧客番号変更 = False
            Exit Function
        End If

        'TRTZTの更新
        If Fnc顧客番号変更_TRTZT(lngNewKyaku, lngNewCCD, lngOldKyaku) = False Then
            Fnc顧客番号変更 = False
            Exit Function
        End If

        'REQODRの更新
        If Fnc顧客番号変更_REQODR(lngNewKyaku, lngOldKyaku) = False Then
            Fnc顧客番号変更 = False
            Exit Function
        End If

        Fnc顧客番号変更 = True


    End Function
    ''' <summary>
    ''' The stamps come from Now here. sub初期設定 is not called on this path, so mintSysDate could be
    ''' unset or left over from an earlier call.
    ''' </summary>
    Private Function Fnc顧客番号変更_TRTZM(ByVal lngNewKyaku As Long, ByVal lngNewCCD As Long, ByVal lngOldKyaku As Long) As Boolean

        mstrSQL = ""
        mstrSQL = " UPDATE TRTZM SET "
        mstrSQL &= "  KYAKU   = " & lngNewKyaku
        mstrSQL &= " ,CCD     = " & lngNewCCD      '2007/10/24
        mstrSQL &= " ,HENDATE = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSDATE = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSTIME = " & Format(Now, "HHmmss")
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND KYAKU    = " & lngOldKyaku

        Return FncSQL_Write_Exec()

    End Function

    ''' <summary>
    ''' Same update on TRTZT. If no header row has the old number, nothing is updated and True is
    ''' still returned.
    ''' </summary>
    Private Function Fnc顧客番号変更_TRTZT(ByVal lngNewKyaku As Long, ByVal lngNewCCD As Long, ByVal lngOldKyaku As Long) As Boolean

        mstrSQL = ""
        mstrSQL = " UPDATE TRTZT SET "
        mstrSQL &= "  KYAKU   = " & lngNewKyaku
        mstrSQL &= " ,CCD     = " & lngNewCCD      '2007/10/24
        mstrSQL &= " ,HENDATE = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSDATE = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSTIME = " & Format(Now, "HHmmss")
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND KYAKU    = " & lngOldKyaku

        Return FncSQL_Write_Exec()

    End Function

    ''' <summary>
    ''' Only KYAKU and the stamps change in REQODR; it gets no CCD.
    ''' </summary>
    Private Function Fnc顧客番号変更_REQODR(ByVal lngNewKyaku As Long, ByVal lngOldKyaku As Long) As Boolean

        mstrSQL = ""
        mstrSQL = " UPDATE REQODR SET "
        mstrSQL &= "  KYAKU   = " & lngNewKyaku
        mstrSQL &= " ,HENDATE = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSDATE = " & Format(Now, "yyyyMMdd")
        mstrSQL &= " ,KOSTIME = " & Format(Now, "HHmmss")
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND KYAKU    = " & lngOldKyaku

        Return FncSQL_Write_Exec()

    End Function



    '処理選択キー
    Public Structure Data_Key
        ''' <summary>
        ''' Slip key shared by every statement. In the read and count queries a field of 0 means no
        ''' filter on that column; in the write, delete and last-GYO statements each field used is
        ''' matched exactly, 0 included. intKAISYA is not read here, because mintKaisya supplies the
        ''' company.
        ''' </summary>
        Public intKAISYA As Integer              '会社
        Public intS_DATE As Integer              '売上日
        Public intTENPO As Integer              '売上店番
        Public intREGNO As Integer              'レジ
        ''' <summary>
        ''' This value drives mintSign (2, 11 and 24 negate) and the hand-over log label (2 and 3).
        ''' FncTRTZ_Torioki_Syori writes it as the new KUBN.
        ''' </summary>
        Public intKUBN As Integer              '区分
        Public lngKYAKU As Long                '顧客番号
        Public lngCCD As Long                '顧客カード番号
        Public intDDATE As Integer             '対象日
        Public intDENP As Integer               '伝票番号

    End Structure

    'Mレコード用
    Public Structure Data_M
        ''' <summary>
        ''' One line of mudtM, held with signs already applied by FncTRTZM_Data_Get. An intGYO of 0
        ''' marks a line not yet stored, which the update path numbers and inserts.
        ''' </summary>
        Public intLine As Integer               'Ｍレコード含め、TRTZM配列の何番目
        Public intMKUBN As Integer              '行区分
        Public intGYO As Integer               '口数
        Public intBGYO As Integer              '子品明細行
        Public lngTANTO As Long                '担当者コード
        Public intSIIRE As Integer             '仕入先
        Public intMAKER As Integer             'メーカー
        Public intBUMON As Integer             '部門コード
        Public intKYKSU As Integer             '教育数
        Public lngJAN As Long                '商品コード
        Public intMIX As Integer               '商品の明細数
        Public intITAK As Integer              '委託区分
        Public intTOKUBAI As Integer           '特売区分
        Public intTAXKUBN As Integer           '税区分

        Public decKOSU As Decimal             '個数
        Public decDKIN As Decimal             '伝票上の発生金額
        Public decDKINS As Decimal             '伝票上の発生金額 消費税
        Public decUKIN As Decimal             '売上計上対象金額
        Public decUKINS As Decimal             '売上計上対象金額 消費税
        '
        Public decURKIN As Decimal            '売上返品計上対象金額
        Public decURKINS As Decimal            '売上返品計上対象金額 消費税
        '
        Public decDKEI As Decimal             '伝票上の計上額(実際に発生した金額)
        Public decDKEIS As Decimal             '伝票上の計上額(実際に発生した金額)消費税
        Public decUKEI As Decimal             '売上計上額(売上対象となる金額)
        Public decUKEIS As Decimal             '売上計上額(売上対象となる金額)消費税
        ''' <summary>
        ''' The read, insert and update map this to column URKEI, and decURKES to URKEIS.
        ''' </summary>
        Public decURKEN As Decimal             '売上返品計上金額
        Public decURKES As Decimal             '売上返品計上金額
        '
        Public intNKUBN As Integer             'ねぎり区分
        Public decNEBK As Decimal             'ねぎり額(金額)
        Public decNEBKS As Decimal             'ねぎり額(金額)消費税転嫁
        Public decSKEIANBN As Decimal         'ML券按分対象計上額
        Public decMIXANBN As Decimal          '複数商品按分値
        Public decTAXANBN As Decimal          '外税額の按分値
        '
        Public intKYKSO As Decimal             '教育用行数
        Public intKYKSO1 As Decimal             '教育用行数

        Public intUTIME As Decimal             '売上時刻
        Public intZKOSIN As Integer             '前回処理年月日
        ''' <summary>
        ''' 0 keeps the line. Any other value soft-deletes a stored line in FncTRTZ_Update_Syori and
        ''' excludes the line from inserts and from IDOTZ rows.
        ''' </summary>
        Public intchkDelete As Integer          '削除用
        '2005/05/25追加
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        'JANMSA必要項目
        Public intKIKAKCD1 As Integer '規格コード 1
        Public intKIKAKCD2 As Integer '規格コード 2
        Public intKIKAKCD3 As Integer '規格コード 3
        Public intKIKAKCD4 As Integer '規格コード 4
        Public intKIKAKCD5 As Integer '規格コード 5
        Public intKIKAKCD6 As Integer '規格コード 6
        Public intHINKUBN1 As Integer '品区分 1
        Public intHINKUBN2 As Integer '品区分 2
        'JANMSA付属項目
        Public intGENKA As Integer               '原価
        Public intPRES As Integer               '本体価格
        Public intJAN_Flag As Integer           '正規品区分
        Public strNAME As String               '商品名
        ''' <summary>
        ''' Cut to 10 Shift_JIS bytes before being written to COLOR; strSIZENAME goes to SSIZE in
        ''' the same way.
        ''' </summary>
        Public strCOLONAME As String               'カラー名
        Public strSIZENAME As String               'サイズ名
        Public intSIRTAX As Integer 'Ｊ税率
        Public lngJan_Old As Long '誤登録ＪＡＮコード
        Public decZKOSU_Old As Decimal '誤登録前数量   2007/10/10
        Public decZDKEI_Old As Decimal '誤登録前数量   2007/10/10
        Public decZUKEI_Old As Decimal '誤登録前数量   2007/10/10
        '2007/07/10
        Public intPACKFLAG As Integer           '詰合フラグ
        ''' <summary>
        ''' The tax fields are always selected with COALESCE(..., 0) and written back without any
        ''' column probe, unlike PACKFLAG.
        ''' </summary>
        Public intTAXNO As Integer
        Public decTAXRATE As Decimal
        Public intTAXNO_D As Integer
        Public decTAXRATE_D As Decimal
        Public intTAXSWITCHFLAG As Integer

    End Structure

    'Tレコード用
    Public Structure Data_T
        '実際に登録される項目
        Public intGYO As Integer
        ''' <summary>
        ''' One header row of mudtT, with DATA1 to DATA13 already multiplied by that row's sign.
        ''' intGYO and lngTANTO are read but not written back: subMakeSQL_Insert_T uses the array
        ''' position and mlngTANTO instead.
        ''' </summary>
        Public lngTANTO As Long
        Public intKYKSO As Integer
        Public intUTIME As Integer
        ''' <summary>
        ''' DKUBN 0 signs all thirteen DATA values on write, DKUBN 1 to 10 use the sign from the key
        ''' KUBN, and DKUBN above 10 forces a sign of 1.
        ''' </summary>
        Public intDKUBN As Integer

        Public DecDATA1 As Decimal
        Public DecDATA2 As Decimal
        Public DecDATA3 As Decimal
        Public DecDATA4 As Decimal
        Public DecDATA5 As Decimal
        Public DecDATA6 As Decimal
        Public DecDATA7 As Decimal
        Public DecDATA8 As Decimal
        Public DecDATA9 As Decimal
        Public DecDATA10 As Decimal
        Public DecDATA11 As Decimal
        Public DecDATA12 As Decimal
        Public DecDATA13 As Decimal
        Public strMEMO1 As String
        Public strMEMO2 As String

    End Structure


End Class
