'************************************************************************
'* 取置クラスの使用例                                                     *
'* 2 行の取置を登録し、読み直し、引渡 (KUBN 2) して結果を表示する         *
'************************************************************************
Module Program

    Sub Main()
        Dim objTRTZ As New clsTRTZ.ClsTRTZ
        Dim intLine As Integer

        '設定ファイル (Jouhou.xml) の接続文字列で接続
        objTRTZ.mcnnMate.ConnectionString = objTRTZ.mobjcommDB.Xml初期設定.Xml接続文字列
        ' Every ClsTRTZ call below runs on this connection, so it has to be open first; the
        ' class's own mclsCommDB has already read Jouhou.xml.
        objTRTZ.mcnnMate.Open()

        With objTRTZ
            .mintKaisya = CInt(.mobjcommDB.Xml初期設定.Xml会社)
            .mstrPGMID = "TRTZSample"
            .mlngTANTO = 1

            '取置のキー (伝票番号は実行ごとに変える)
            .mudtKey.intS_DATE = CInt(Format(Now, "yyyyMMdd"))
            .mudtKey.intTENPO = 1
            .mudtKey.intREGNO = 1
            .mudtKey.intKUBN = 1
            .mudtKey.lngKYAKU = 1001
            .mudtKey.lngCCD = 2001
            ' Using HHmmss as the slip number keeps runs in different seconds apart; two runs in
            ' the same second reuse the number.
            .mudtKey.intDENP = CInt(Format(Now, "HHmmss"))

            '明細 2 行とヘッド 1 行
            ReDim .mudtM(2)
            ' Elements are used from 1, element 0 stays unused, and mintM_udt_Max tells the class
            ' how many to process.
            .mudtM(1).strHINBAN = "A-100"
            .mudtM(1).strCOLONAME = "ネイビーブルー"
            .mudtM(1).decKOSU = 1
            .mudtM(1).decDKIN = 3000
            .mudtM(1).decDKEI = 3000
            .mudtM(2).strHINBAN = "B-200"
            .mudtM(2).strCOLONAME = "ホワイト"
            .mudtM(2).decKOSU = 2
            .mudtM(2).decDKIN = 1500
            ' DKEI is quantity times unit price, 2 × 1500 = 3000, and the header DATA1 of 6000 is
            ' the two lines' total.
            .mudtM(2).decDKEI = 3000
            .mintM_udt_Max = 2
            ReDim .mudtT(1)
            .mudtT(1).DecDATA1 = 6000
            .mintT_udt_Max = 1
            Console.WriteLine("取置登録 (伝票番号 " & .mudtKey.intDENP & "): " & .FncTRTZ_Insert_Syori())

            '読み直し
            Console.WriteLine("読込: " & .FncTRTZ_DATA_Get())
            For intLine = 1 To .mintM_Raed_Max
                With .mudtM(intLine)
                    Console.WriteLine("  GYO " & .intGYO & " " & .strHINBAN & " " & .strCOLONAME & " 数量 " & .decKOSU & " 計上額 " & .decDKEI)
                End With
            Next

            '引渡
            .mintM_udt_Max = .mintM_Raed_Max
            ' With mintM_udt_Max set to the read count, the hand-over works on every line read
            ' back; KUBN and DDATE give the new class and date.
            .mudtKey.intKUBN = 2
            .mudtKey.intDDATE = .mudtKey.intS_DATE
            Console.WriteLine("引渡: " & .FncTRTZ_Torioki_Syori())
            ' FncTRTZ_Check(False) counts headers under the current key, now KUBN 2, so 1 shows
            ' the header was moved.
            Console.WriteLine("引渡後のヘッド (区分 2): " & .FncTRTZ_Check(False) & " 件")
        End With

        objTRTZ.mcnnMate.Close()
    End Sub

End Module
