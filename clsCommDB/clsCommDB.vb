'************************************************************************
'* システム名    : 共通 クラス                                              *
'* クラス名      : mclsCommDB                                             *
'* 概      要    : 設定ファイル・システム日付・シーケンス番号・ログ出力    *
'*                 の共通処理                                             *
'************************************************************************

Public Class mclsCommDB

    '設定ファイル (Jouhou.xml) の内容
    Public Xml初期設定 As Data_Xml

    '共通ルーチン用変数
    Public mintSYSDATE As Integer                   'システム日付 (yyyyMMdd)
    ''' <summary>
    ''' Filled only by pfcGetSysdate, as an Integer from the database clock, so the time loses its
    ''' leading zeros: 09:05:30 becomes 90530.
    ''' </summary>
    Public mintSYSDATE_Time As Integer              'システム時刻 (HHmmss)
    ''' <summary>
    ''' These two hold the last number fetched by pfcGetUritzSEQ_888 and pfcGetIdotzSEQ_888; a
    ''' failed fetch leaves the earlier number in place.
    ''' </summary>
    Public mintUritzSEQ_888 As Integer              '取置モニター用シーケンス
    Public mintIdotzSEQ_888 As Integer              '移動伝票用シーケンス

    '定数
    Private Const C_PGMID As String = "clsCommDB"       'プログラムＩＤ

    ''' <summary>
    ''' Jouhou.xml is read once at construction, and a missing file or element throws here, so every
    ''' mclsCommDB needs the file in the DLL's folder.
    ''' </summary>
    Public Sub New()
        'Shift_JIS を使えるようにする
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)

        '設定ファイルはこのクラスの DLL と同じフォルダーにある
        Dim strPath As String = IO.Path.GetDirectoryName(GetType(mclsCommDB).Assembly.Location)
        With XDocument.Load(IO.Path.Combine(strPath, "Jouhou.xml")).Root
            Xml初期設定.Xml会社 = .Element("会社").Value
            Xml初期設定.XmlMATE = .Element("MATE").Value
            Xml初期設定.Xml接続文字列 = .Element("接続文字列").Value
            ' Path.Combine keeps a rooted log path as given and puts a bare file name in the DLL's
            ' folder.
            Xml初期設定.Xmlログファイル = IO.Path.Combine(strPath, .Element("ログファイル").Value)
        End With
    End Sub

    '機能   ：データベースの SYSDATE から今日の日付と今現在の時刻を求める
    Public Function pfcGetSysdate() As Boolean
        ' A Nothing result means the query failed and was already logged; both date fields then
        ' keep their previous values.
        Dim objSysdate As Object = fncSQL_Scalar(" SELECT SYSDATE FROM DUAL ")
        If objSysdate Is Nothing Then
            Return False
        End If
        ' Format renders the returned Date with the pattern and CInt turns the digits into a
        ' number.
        mintSYSDATE = CInt(Format(objSysdate, "yyyyMMdd"))
        mintSYSDATE_Time = CInt(Format(objSysdate, "HHmmss"))
        Return True
    End Function

    '機能   ：取置モニター用シーケンスの次の番号
    Public Function pfcGetUritzSEQ_888() As Boolean
        Return fncGetSEQ("URITZSEQ_888", mintUritzSEQ_888)
    End Function

    '機能   ：移動伝票用シーケンスの次の番号
    Public Function pfcGetIdotzSEQ_888() As Boolean
        Return fncGetSEQ("IDOTZSEQ_888", mintIdotzSEQ_888)
    End Function

    '機能   ：シーケンス strSEQ の次の番号を intSEQ に
    Private Function fncGetSEQ(ByVal strSEQ As String, ByRef intSEQ As Integer) As Boolean
        ' The sequence name is placed straight into the SQL text; each successful call consumes a
        ' value, and an Oracle sequence value is not given back when a later transaction rolls
        ' back.
        Dim objSEQ As Object = fncSQL_Scalar(" SELECT " & strSEQ & ".NEXTVAL FROM DUAL ")
        If objSEQ Is Nothing Then
            Return False
        End If
        ' Written only after a non-Nothing result, so on False the ByRef target keeps its previous
        ' number.
        intSEQ = CInt(objSEQ)
        Return True
    End Function

    '機能   ：ログファイルに日時付きで一行追加
    Public Sub psbログ出力(ByVal strMSG As String)
        ' Each line is the date and time, a space and comma, then the message; AppendAllText
        ' creates the file when absent, and an I/O error is not caught here.
        IO.File.AppendAllText(Xml初期設定.Xmlログファイル, Format(Now, "yyyy/MM/dd HH:mm:ss") & " ," & strMSG & vbCrLf)
    End Sub

    '機能   ：エラーのログ (プログラムＩＤ・SQL 文・例外のメッセージ)
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal objException As Exception)
        ' The result reads 'ERR ,<program ID> ,SQL : <sql>', with ' ,<message>' appended only when
        ' an exception is passed.
        Dim strMSG As String = "ERR ," & strPGMID & " ,SQL : " & strSQL
        If Not objException Is Nothing Then
            strMSG &= " ," & objException.Message
        End If
        psbログ出力(strMSG)
    End Sub

    '***************************************************************************
    '自分の接続で SQL を実行し、1 行目 1 列目の値を返す (エラーの場合は Nothing)
    '***************************************************************************
    Private Function fncSQL_Scalar(ByVal strSQL As String) As Object
        ' A new connection is opened on every call, so the result is independent of any connection
        ' or transaction the caller holds; every failure is logged and reported as Nothing.
        Dim cnnCommDB As New OracleConnection
        Dim cmdCommDB As New OracleCommand
        Dim drdCommDB As OracleDataReader

        Try
            cnnCommDB.ConnectionString = Xml初期設定.Xml接続文字列
            cnnCommDB.Open()
            With cmdCommDB
                .CommandText = strSQL
                .Connection = cnnCommDB
            End With
            drdCommDB = cmdCommDB.ExecuteReader
            ' On an empty result Read returns False and Item(0) throws, which the Catch turns into
            ' Nothing; a database NULL comes back as DBNull.Value, not Nothing.
            drdCommDB.Read()
            fncSQL_Scalar = drdCommDB.Item(0)
            drdCommDB.Close()
        Catch objException As Exception
            psbログ出力ERR(C_PGMID, strSQL, objException)
            fncSQL_Scalar = Nothing
        Finally
            ' This runs on both paths; closing the connection also ends the reader when the Catch
            ' skipped its Close.
            cnnCommDB.Close()
        End Try
    End Function

    '設定ファイルの項目
    Public Structure Data_Xml
        Public Xml会社 As String                    '会社コード
        Public XmlMATE As String                    'MATEコード
        Public Xml接続文字列 As String              'データベースの接続文字列
        Public Xmlログファイル As String            'ログファイルのパス
    End Structure

End Class
