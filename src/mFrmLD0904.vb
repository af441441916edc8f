' Builds a customer ledger for each store and customer over a date range, with an opening balance
' row, slip total rows and optional slip line rows, and sends it to preview, printer, PDF or CSV.
' Load shares one database connection with the global helper objects, reads the settings and the
' screen definition XML, and lays out gdtbMain. Shown hands the definitions to the shared range
' form gFrmプリント範囲, subscribes to its events and shows it modally, so all later work runs in its
' handlers. A run checks the input, merges three queries made through gFrm買掛売掛明細 into gdtbMain by
' primary key, then sorts and filters it, and mdecRec_Cnt decides whether output follows.
Imports System.Drawing.Printing
Imports ActiveReports
Imports ActiveReports.Export
Imports ActiveReports.Export.Pdf
Imports System.Runtime.CompilerServices
Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports System.Collections.Generic
Imports System.Reflection
Imports System.ComponentModel
Imports System.IO


Public Class mFrmLD0904
    ''' <summary>
    ''' True only when Load opened the connection itself, in which case FormClosed closes it; a
    ''' connection the caller opened is left open.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' Relative to the application folder: subXml_画面定義_Read puts gstrAPL_PATH in front of it, and
    ''' subXML_NoFile writes the default definition to that same full path.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\LD0904_売掛元帳.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The definition file is read and written with this encoding, so a file saved by subXML_NoFile
    ''' can be read back on the next start.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the screen definition as comma-separated lines, one per field, which subXml_to_項目Data
    ''' splits into the global item, check box, radio and header arrays.
    ''' </summary>
    Public mXml画面定義 As XmlData = New XmlData
    ''' <summary>
    ''' Serializes XmlData as a whole, so every public field of the structure becomes an element of
    ''' the definition file.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))
    ''' <summary>
    ''' Set to 1 after each query step that was not cancelled, to 0 by subErr_Syori, and at the end
    ''' of a run to the row count of gdtbMain; gFrmプリント範囲_Out makes output only when it is above 0.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0
    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    Private mstrCommand As String
    Private mintStepCo As Integer
    Private mintZan_S As Integer
    Private mintSiire As Integer
    Private mintHenpin As Integer
    Private mintTax As Integer
    Private mintSonota As Integer
    Private mintHarai As Integer
    Private mintZan_E As Integer
    ''' <summary>
    ''' Last control index passed to gFrmプリント範囲_Got, so a repeated event for the same index returns
    ''' at once.
    ''' </summary>
    Private mintBakGot_e As Integer
    '****************************************************
    'Form Module
    '　参照呼出元
    '****************************************************
#Region "売上集計表 Duty"
    '************************************************************************************************
    '共通クラスの宣言及びインスタンス
    '************************************************************************************************
    Public Shared Sub Main()
        ' Entry point: the program lives as long as this form's message loop runs.
        System.Windows.Forms.Application.Run(New mFrmLD0904)
    End Sub
#End Region
    '************************************************************************************************
    '共通クラスの宣言及びインスタンス
    '************************************************************************************************
#Region "Frm Close  処理"

    ''' <summary>
    ''' Writes the operator number (zero padded to five digits, so 12 becomes "00012"), the operator
    ''' level and the last CSV path back into the shared settings, ends the common class, and then
    ''' releases the global helpers.
    ''' </summary>
    Private Sub mFrmLD0904_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed


        '初期設定を書き込み
        gobjCommDB.Xml初期設定.Xml担当者 = Format$(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format$(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        ' The three settings values are assigned before this call, so it sees this session's
        ' operator, level and CSV path.
        gobjCommDB.psb共通終了()

        'オープンしていた場合
        If mblnDBOpen = True Then
            ' When mblnDBOpen is False the caller opened the connection, and it stays open for
            ' that caller.
            gobjCommDB.mcnnMate.Close()
        End If

        'インスタンス変数を解放
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjSystm = Nothing
        gobjSname = Nothing
        gFrmMs_Get = Nothing
        gFrm買掛売掛明細 = Nothing
        gFrmプリント範囲 = Nothing
    End Sub
#End Region
#Region "FORMLoad  処理"
    ''' <summary>
    ''' Order matters here. The common start and the connection come first because every helper
    ''' object and master lookup below uses the connection. The definition XML is read before
    ''' subMainDataTable_Set and before Shown hands gudt項目Data to the range form. The system record
    ''' supplies 期首 and 締日 for the date handling.
    ''' </summary>
    Private Sub mFrmLD0904_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gstrVER = "Ver " & Me.ProductVersion
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH


        'CommonClass初期処理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            ' End stops the program at once, without the close handling in FormClosed, so no
            ' settings are written back.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'ライン監視からの起動時
        If mcnnMate.State = ConnectionState.Closed Then

            'DBのオープン
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            Else
                ' This form opened the connection, so it is copied to mcnnMate and marked for
                ' closing in FormClosed.
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            ' The caller had already opened mcnnMate, so it is reused here and not closed when
            ' this form closes.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Each helper object and each shared form gets the same connection and gobjCommDB, so all
        ' master lookups and queries run on one connection.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate

        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        'メニュー内でインスタンスするFrm（shared宣言）にコネクション（States）を渡す
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm買掛売掛明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB

        'システム日付及び時刻の取得
        gobjCommDB.pfcGetSysdate()
        ' The start date and time come from gobjCommDB.pfcGetSysdate, not from the local clock.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' The settings are stored as text and converted here; the rest of the program reads these
        ' converted globals.
        gintIni会社 = CType(gobjCommDB.Xml初期設定.Xml会社, Integer)
        gintIni店舗 = CType(gobjCommDB.Xml初期設定.Xml店舗, Integer)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CType(gobjCommDB.Xml初期設定.Xml端末, Integer)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CType(gobjCommDB.Xml初期設定.Xml担当者, Long)
        gintIni複数起動 = CType(gobjCommDB.Xml初期設定.Xml複数起動, Integer)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CType(gobjCommDB.Xml初期設定.XmlCSV_READ_Last, Integer)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CType(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last, Integer)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CType(gobjCommDB.Xml初期設定.Xml端末Level, Integer)
        gintIni担当Level = CType(gobjCommDB.Xml初期設定.Xml担当Level, Integer)
        gintIniメンテMode = CType(gobjCommDB.Xml初期設定.XmlメンテMode, Integer)
        gblnIni実行chk = CType(gobjCommDB.Xml初期設定.Xml実行チェック, Boolean)
        gintIniSuperPassWord = CType(gobjCommDB.Xml初期設定.XmlSuperPassWord, Integer)
        gintIniPrintNo = CType(gobjCommDB.Xml初期設定.XmlPrintNo, Integer)
        gintIni検索 = CType(gobjCommDB.Xml初期設定.Xml検索, Integer)
        gintIni処理店舗 = CType(gobjCommDB.Xml初期設定.Xml処理店舗, Integer)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CType(gobjCommDB.Xml初期設定.Xml週開始曜日, Integer)
        gintIniTotalPage = CType(gobjCommDB.Xml初期設定.XmlTotalPage, Integer)

        'その他・商品の店舗条件（固定）
        gintSyohnTenpoLock = 0
        ' Looks up the その他名 record with main 999 and sub 40 for the company. Its VALUE1 becomes
        ' the store lock passed to gobjSyohn, and if no record is found the lock stays 0.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get = True Then
                gintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock

        '----------------------------------------
        'パラメータ取得時
        mstrCommand = Command()

        ' Runs after mstrCommand is set, because subXml_to_項目Data ends by splitting mstrCommand
        ' into gudtCommandData.
        subXml_画面定義_Read()

        'その他。共通の参照店舗を得る
        gintParTenpoFlag = 0
        ' Same lookup with sub 234; if no record is found, gintParTenpoFlag stays 0.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 234
            If .fncその他名_get = True Then
                gintParTenpoFlag = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        ' The system record buffer is cleared, keyed by company and read. Its HAJIME and SIME
        ' become gint期首 and gint締日, which subDate_get passes on to gobj日付管理.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        ' Builds the columns and primary key once. Later runs only clear the rows or replace the
        ' table with a sorted clone that has the same schema.
        subMainDataTable_Set()

    End Sub

#End Region

#Region "FORMShown  処理"
    ''' <summary>
    ''' Runs after Load, so the definition arrays are already filled. From here on, work is driven
    ''' by the modal range form: its events call back into this form, and when the dialog returns
    ''' this form closes too.
    ''' </summary>
    Private Sub FrmLD0904_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim intCo As Integer
        With gFrmプリント範囲
            ' gFrmプリント範囲_Out receives the function key numbers and does the work of each key; the
            ' other three handlers deal with field entry, the first display and focus loss.
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost


            .PblnRbn2_Date_Syori = False

            .mstr画面定義_File = mstr画面定義_File
            '画面を割るデータを受け渡し
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)
            ' The ReDim is replaced at once by the assignment. Unlike gudt項目Data below, these
            ' three arrays are passed without Clone.
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)
            ' Clone gives the range form its own array, so FncTenpo_Nm_Get can change its item 1
            ' flag and then restore it from this form's gudt項目Data(1).
            .gudt項目Data = gudt項目Data.Clone()

            '*************************************************************************************************
            '　プロジェクトのプロパティからタイトルバーの表示に「ファイル名.text」を指定
            '*************************************************************************************************
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

            ' The title bar shows the program id followed by the title line's Memo1 with
            ' full-width and half-width spaces removed. In the default definition, Memo1 is "売掛元帳"
            ' padded with blanks, which TrimEnd drops.
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")
            With .CntHP
                'メニュー画面ヘッダー部分
                .mcntHP_Init()
                .mcntHP_NAME(0) = gHeaderTitle
                .mcntHP_NAME(1) = gstrName
                .mcntHP_NAME(2) = gstrVER

                .mcntHP_NAME(3) = "店舗番号:"
                ' "####0" still prints one digit for zero, so store 0 shows as "0". The operator
                ' is written again below with "00000".
                .mcntHP_NAME(4) = Format$(gintIni店舗, "####0")
                .mcntHP_NAME(5) = "端末番号:"
                .mcntHP_NAME(6) = Format$(gintIni端末, "####0")
                .mcntHP_NAME(7) = "担当者:"
                .mcntHP_NAME(8) = Format$(glngIni担当者, "####0")

                'プリンタ情報
                If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                    ' The header printer slot is set only when the definition names a printer;
                    ' otherwise it keeps the value left by mcntHP_Init.
                    .mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
                End If

                .mcntHP_Disp()

            End With

            With .CntFP
                'ファンクションキー
                .mcntFP_Init()
                '機能が有効の場合「True」、無効の場合「False」
                .mcntFPintF_FUNC(0) = True
                .mcntFPintF_FUNC(1) = True
                'ファンクションキーの表示名
                .mcntFPstrL_NAME(1) = "F1"
                .mcntFPstrB_NAME(1) = "終了"
                '終了 ..... 赤色｢&H6E91F8 ピンク色｣
                .mcntFPcolBColor(1) = Color.LightCoral
                .mcntFPcolFColor(1) = Color.Black

                ' F3, F8, F12, F13 and F17 start disabled in the footer. The Fkey assignments
                ' after the loop turn F3, F8, F13 and F17 back on for the range form, while F12
                ' stays off.
                .mcntFPintF_FUNC(3) = False
                .mcntFPstrL_NAME(3) = "F3"
                .mcntFPstrB_NAME(3) = "中止"
                '中止 ..... 赤色｢&H6E91F8 ピンク色｣
                .mcntFPcolBColor(3) = Color.LightPink
                .mcntFPcolFColor(3) = Color.Red

                .mcntFPintF_FUNC(5) = True
                .mcntFPstrL_NAME(5) = "F5"
                .mcntFPstrB_NAME(5) = "表示"
                .mcntFPcolBColor(5) = gcolB表示
                .mcntFPcolFColor(5) = gcolF表示

                .mcntFPintF_FUNC(6) = True
                .mcntFPstrL_NAME(6) = "F6"
                .mcntFPstrB_NAME(6) = "即印字"
                .mcntFPcolBColor(6) = gcolB即印字
                .mcntFPcolFColor(6) = gcolF即印字

                .mcntFPintF_FUNC(7) = True
                .mcntFPstrL_NAME(7) = "F7"
                .mcntFPstrB_NAME(7) = "ＰＤＦ"
                .mcntFPcolBColor(7) = gcolBＰＤＦ
                .mcntFPcolFColor(7) = gcolFＰＤＦ

                .mcntFPintF_FUNC(8) = False
                .mcntFPstrL_NAME(8) = "F8"
                .mcntFPstrB_NAME(8) = "ＣＳＶ"
                .mcntFPcolBColor(8) = gcolBＣＳＶ
                .mcntFPcolFColor(8) = gcolFＣＳＶ

                .mcntFPintF_FUNC(12) = False
                .mcntFPstrL_NAME(12) = "F12"
                .mcntFPstrB_NAME(12) = "実行"
                .mcntFPcolBColor(12) = System.Drawing.Color.White
                .mcntFPcolFColor(12) = System.Drawing.Color.Black

                .mcntFPintF_FUNC(13) = False
                .mcntFPstrL_NAME(13) = "F1 "
                .mcntFPstrB_NAME(13) = "担当者"
                .mcntFPcolBColor(13) = System.Drawing.Color.LightGray
                .mcntFPcolFColor(13) = System.Drawing.Color.Black

                .mcntFPintF_FUNC(17) = False
                .mcntFPstrL_NAME(17) = "F5 "
                .mcntFPstrB_NAME(17) = "設定"
                .mcntFPcolBColor(17) = System.Drawing.Color.LightGray
                .mcntFPcolFColor(17) = System.Drawing.Color.Black

                ' Copies footer flags 1 to 24 into the range form's Fkey array before the explicit
                ' values below override some of them.
                For intCo = 1 To 24
                    gFrmプリント範囲.Fkey(intCo) = .mcntFPintF_FUNC(intCo)
                Next

                .cntsubFP_Disp(1)


            End With

            ' gFrmプリント範囲_Lost acts only while this flag is False and resets it each time.
            .mblnChk_Cancel = False

            ' Reformatted with "00000" after the footer is built, so operator 12 shows as "00012"
            ' instead of "12" from the "####0" format above.
            .CntHP.mcntHP_NAME(8) = Format$(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These explicit values override the flags the loop copied from the footer, and they
            ' are in place before subFkey_Function is called.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(13) = True
            .Fkey(17) = True

            '生かす機能（Fkey)をセット
            .subFkey_Function()

            ' Overrides the check states read from the definition. In the default definition this
            ' ticks 店舗合計 in check group 1 and selects 顧客コード in radio group 1 and 取引有のみ in radio
            ' group 2.
            .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True

            .gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True
            .gudtラジオボックス項目Data(2).mblnchkNm1_Chk = True

            ' ShowDialog blocks until the range form closes. Every key pressed in between reaches
            ' this form through the handlers subscribed above.
            .ShowDialog()
            '終了時テーブルクリア処理
            ' Mono ignores Close on a disabled form, so the host form is enabled first.
            Me.Enabled = True
            ' Once the range form has closed, this form has nothing left to do, so it closes and
            ' Application.Run in Main returns.
            Me.Close()
        End With
    End Sub


#End Region
#Region "Command  処理"
    ''' <summary>
    ''' Maps the first command-line argument to an option of radio group 2 when that group is in use
    ''' (mintFlag 1). Values 1 to 6 select the matching option; an empty, non-numeric, zero or other
    ''' value selects option 6. For example, "3" checks option 3 and "9" checks option 6.
    ''' </summary>
    Private Sub subCommand_処理()
        '売掛商品構成比明細&グラフ　Duty
        With gFrmプリント範囲
            If .gudtラジオボックス項目Data(2).mintFlag = 1 Then
                ' In Visual Basic, comparing a string with = Nothing is also True for "", so an
                ' empty argument lands in this branch.
                If gudtCommandData(1).mstrCommand = Nothing Then
                    .gudtラジオボックス項目Data(2).mblnchkNm6_Chk = True


                Else
                    If IsNumeric(gudtCommandData(1).mstrCommand) = False Then
                        .gudtラジオボックス項目Data(2).mblnchkNm6_Chk = True


                    ElseIf CType(gudtCommandData(1).mstrCommand, Integer) = 0 Then
                        .gudtラジオボックス項目Data(2).mblnchkNm6_Chk = True

                    Else
                        ' IsNumeric also accepts text such as "2.5", which CType rounds to the
                        ' even integer 2, so it selects option 2.
                        Select Case CType(gudtCommandData(1).mstrCommand, Integer)
                            Case 1
                                .gudtラジオボックス項目Data(2).mblnchkNm1_Chk = True


                            Case 2
                                .gudtラジオボックス項目Data(2).mblnchkNm2_Chk = True


                            Case 3
                                .gudtラジオボックス項目Data(2).mblnchkNm3_Chk = True


                            Case 4
                                .gudtラジオボックス項目Data(2).mblnchkNm4_Chk = True


                            Case 5
                                .gudtラジオボックス項目Data(2).mblnchkNm5_Chk = True


                            Case 6
                                .gudtラジオボックス項目Data(2).mblnchkNm6_Chk = True

                            Case Else
                                .gudtラジオボックス項目Data(2).mblnchkNm6_Chk = True

                        End Select
                    End If
                End If
            End If
        End With


    End Sub
#End Region
    'Xmlファイル関連

#Region "XMLファイル定義宣言"

    ''' <summary>
    ''' One string field per screen element. A new field must also be filled in subXML_NoFile and
    ''' split in subXml_to_項目Data; otherwise it is saved but never reaches the global arrays.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        'チェックボックス
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String

        'ラジオボックス
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String

        ''' <summary>
        ''' Header lines A to D go to gudt帳票ヘッダー項目Data(1) to (4). Each is read from index 1 to 30.
        ''' </summary>
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String

        ''' <summary>
        ''' An empty value means no printer is named. subXml_to_項目Data copies it to gstrPrinterNm,
        ''' and Shown puts it in the header only when it is not blank.
        ''' </summary>
        Public Xmlプリンター As String               'プリンター名
    End Structure


    ''' <summary>
    ''' Reads the definition file when it exists; otherwise it writes a default file and uses those
    ''' defaults. In both cases subXml_to_項目Data then fills the global arrays and the command
    ''' arguments.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        ' gstrAPL_PATH is set at the start of Load, which therefore has to run before this.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        If File.Exists(mstrXml画面定義_File) = True Then

            ' The reader is opened before the Try and closed on both the success path and the
            ' error path.
            Dim sr As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)

            ' The Try also covers subXml_to_項目Data. A definition line with too few fields, or with
            ' a non-numeric number field, therefore takes the same error path as a malformed XML
            ' file.
            Try
                'XMLファイルの読込
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()


                '帳票ヘッダー項目定義の読込
                subXml_to_項目Data()

            Catch ex As System.Exception
                'エラー発生時の処理
                With gobjCommDB
                    ' Message 90 comes from the message table, and the box appears only if that
                    ' lookup succeeds.
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                ' Mono ignores Close on a disabled form.
                Me.Enabled = True
                ' After this sub returns, Load carries on with its remaining steps.
                Me.Close()

            End Try
        Else


            'ファイルなしの為の　テスト処理
            subXML_NoFile()
            ' The defaults are parsed exactly like a file that was read, so a missing file gives
            ' the same arrays as a default file.
            subXml_to_項目Data()


        End If


    End Sub

    ''' <summary>
    ''' Fills mXml画面定義 with built-in defaults and saves them to mstrXml画面定義_File, so later starts
    ''' read the file instead. Each item line follows the column list in Xml名称. Field 0 is the
    ''' Use/Notuse label, and fields 1 to 18 are Name, Flag, Key, PosX, PosY, Index, TabStop, Home,
    ''' Order, Note, NoteContents, ToTxtFlag, InitFrom, InitTo, NnsMaxByte, CopyFlag, Memo1 and
    ''' Memo2.
    ''' </summary>
    Private Sub subXML_NoFile()


        'メニュー　項目（名称＝Form名称＆項目名称）
        With mXml画面定義
            '各項目狭域条件に範囲指定を行う場合、開始、終了の２行必要とするため
            .Xml名称 = "Dummy,Name              ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

            ' Shown uses the Memo1 text of this line as gHeaderTitle, which names the screen, the
            ' CSV file and the PDF file.
            .Xmlタイトル = "Use   ,             ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,売掛元帳                                ,                  ,"
            ' Worked example: this line becomes gudt項目Data(1) with Flag 1, Key 1, position
            ' 220,110, range 0 to 99999 and at most 5 bytes. Its Flag of 1 makes sub買掛売掛明細_共通項目作成
            ' send a store condition.
            .Xml店舗 = "Use   　　,店舗コード*: ,0001,001,0220,0110,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
            .Xml年月 = "Use       ,基準年月*:   ,0000,002,0220,0176,0000,0000,0900,00000,0002,年月                  ,000000000,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
            ' Among the default item lines, only title, store, date and customer have a Flag of 1.
            .Xml日付 = "Use       ,基準日付*:   ,0001,003,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000008,00000000,日付を設定してください。                                   ,                  ,"
            .Xml大分類 = "Notuse  ,大分類*:     ,0000,004,0220,0232,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
            .Xml分類 = "Notuse    ,分類*:       ,0000,005,0220,0232,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
            .Xml部門 = "Notuse    ,部門*:       ,0000,006,0220,0282,0000,0000,0005,00001,0000,部門                  ,000000000,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
            .Xml仕入先 = "NotUse  ,仕入先*:     ,0000,007,0220,0293,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
            .Xmlメーカー = "Notuse,メーカー*:   ,0000,008,0220,0382,0000,0000,0009,00001,0000,メーカー              ,000000000,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
            .Xml商品 = "Notuse    ,商品*:       ,0000,009,0220,0332,0000,0000,0101,00001,0000,商品　　              ,000000000,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
            ' The customer line becomes gudt項目Data(10). Its range of 0 to 9999999999999 matches
            ' the whole-range test in sub買掛売掛明細_共通項目作成.
            .Xml得意先 = "Use     ,得意先*:     ,0001,010,0220,0210,0003,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xml担当者 = "Notuse  ,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xmlクラス = "Notuse  ,クラス*:   　,0000,012,0220,0432,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
            .Xml委託 = "Notuse    ,委託   :     ,0000,013,0220,0554,0000,0000,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
            ' The 締日 line and the レジ line both have key 015. They still land in separate slots, 14
            ' and 15, because subXml_to_項目Data chooses slots by position, not by Key.
            .Xmlレポート = "Use　 ,締日 :    　 ,0000,015,0220,0236,0000,0000,0999,00001,0001,00-基準日付 ??-締日基準 ,000000000,0000000000000,0000000009999,0000000002,00000001,締日を設定してください。０＝基準日付範囲　？？＝締日　９９＝月末,                  ,"
            .Xmlレジ = "NotUse    ,レジ番号 :   ,0000,015,0220,0480,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

            'チェックボックス項目
            '項目名称＋項目番号１～９の連番（チェックボックスのコントロール名）
            .Xmlチェック1 = "Use     ,1,プリント店舗  ,220,430,590,062,1,152,024,個別店舗  ,1,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
            ' Check lines follow the layout read by subチェックボックス定義変換処理. Field 1 is a flag, field 2
            ' the group caption, fields 3 to 6 position and size, and then each option has four
            ' fields: enabled flag, X, Y and caption. In チェック1, option 1 is 個別店舗 and option 2 is
            ' 店舗合計.
            .Xmlチェック2 = "Use     ,1,明細プリント  ,220,500,590,062,1,152,024,明細行プリントする,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"

            'ラジオボックス項目
            .Xmlラジオ1 = "　Use     ,1,出力順    　  ,820,110,180,150,1,030,040,顧客コード,1,030,080,顧  客  名,1,030,120,カナ名,0,040,150,クラス別  ,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
            ' Radio group 2 has flag 1 here, so sub問合せ実行処理 takes gblnZanariOnly from rbn2_1. ラジオ3
            ' has flag 0.
            .Xmlラジオ2 = "　Use     ,1,プリント条件  ,820,280,180,150,1,030,040,取引有のみ,1,030,080,全  て    ,0,040,120,メーカー  ,0,040,160,４半期    ,0,040,200,年　次    ,1,040,240,期間指定,,,"
            .Xmlラジオ3 = "　使用禁止,0,月範囲は      ,220,480,590,062,1,152,024,カレンダー,1,338,024,締日単位  ,0,040,110,NotUse    ,0,040,150,NotUse    ,0,040,190,NotUse    ,0,060,240,NotUse  ,,,"

            'ラジオボックスは 4項目のコントロール名を設定
            '項目名称＋項目番号１～９＋’＿N p1,p2,p3,p4'

            .Xml帳票ヘッダーA = "Dummy,伝票日付,伝票番号,取引区分,明細部（商・部）,売掛売上,売掛返品,売掛入金,残高,備考,,,,,,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"

            .Xml帳票ヘッダーC = "Dummy,商品,商品名称,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"


            ' An empty printer name, so Shown leaves the header printer slot unchanged.
            .Xmlプリンター = ""

            ' False means overwrite. This branch runs only when no file existed at that path.
            Dim sw As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
            serializer.Serialize(sw, mXml画面定義)   '　ＸＭＬファイルに書込みます
            sw.Close()

        End With
    End Sub

    ''' <summary>
    ''' Splits each definition line on commas and stores it in a fixed slot: items 0 to 15, check
    ''' groups 1 and 2, radio groups 1 to 3 and report headers 1 to 4. The split is plain, so a
    ''' caption that contains a comma shifts every later field of its line.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        gudt項目Data(0).mintHome = 14
        Dim strData() As String

        strData = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(strData, 4)

        strData = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(strData, 5)

        strData = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strData, 6)

        strData = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strData, 7)

        strData = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strData, 8)

        strData = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strData, 9)

        strData = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(strData, 10)

        strData = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strData, 11)

        strData = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(strData, 12)

        strData = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strData, 13)

        strData = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(strData, 14)

        strData = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(strData, 15)

        strData = Split(mXml画面定義.Xmlチェック1, ",")
        subチェックボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(strData, 2)


        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        subラジオボックス定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        subラジオボックス定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        sub帳票ヘッダー項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(strData, 2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(strData, 3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(strData, 4)

        ' gstrPrinterNm is set from the definition on every start, including the empty default.
        gstrPrinterNm = mXml画面定義.Xmlプリンター


        'コマンドパラメータの取得
        strData = Split(mstrCommand, ",")
        ' Runs after every definition line, so a definition error stops processing before the
        ' command is parsed.
        subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub

    ''' <summary>
    ''' Copies at most five arguments into gudtCommandData(1) to (5) and ignores the rest. With no
    ''' arguments, Split returns one empty string, so only gudtCommandData(1) is set, to "". For
    ''' example, "2,7" sets (1) to "2" and (2) to "7".
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0 : gudtCommandData(1).mstrCommand = strData(0)
                Case 1 : gudtCommandData(2).mstrCommand = strData(1)
                Case 2 : gudtCommandData(3).mstrCommand = strData(2)
                Case 3 : gudtCommandData(4).mstrCommand = strData(3)
                Case 4 : gudtCommandData(5).mstrCommand = strData(4)
                Case Else
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads indexes 1 to 30 into HeaderNm1 to HeaderNm30 and skips index 0 ("Dummy"). A line with
    ''' fewer than 31 fields raises an index error.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub

    ''' <summary>
    ''' Index 0, the Use/NotUse label, is not read. Worked example for チェック1: 220,430,590,062 gives
    ''' X 220, Y 430, width 590 and height 62, and option 1 is enabled ("1") at 152,24 with the
    ''' caption "個別店舗  ".
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudtチェックボックス項目Data(intI)
            .mintFlag = CType(strData(1), Integer)
            .mstrGbxNm = strData(2)
            .mintLocationX = CType(strData(3), Integer)
            .mintLocationY = CType(strData(4), Integer)
            .mintSizeWidth = CType(strData(5), Integer)
            .mintSizeHeight = CType(strData(6), Integer)
            ' Flags are "1" or "0" in the definition. Visual Basic converts numeric text to
            ' Boolean by value, so "1" becomes True and "0" becomes False.
            .mblnchkNm1Flag = CType(strData(7), Boolean)
            .mintchkNm1_X = CType(strData(8), Integer)
            .mintchkNm1_Y = CType(strData(9), Integer)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CType(strData(11), Boolean)
            .mintchkNm2_X = CType(strData(12), Integer)
            .mintchkNm2_Y = CType(strData(13), Integer)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CType(strData(15), Boolean)
            .mintchkNm3_X = CType(strData(16), Integer)
            .mintchkNm3_Y = CType(strData(17), Integer)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CType(strData(19), Boolean)
            .mintchkNm4_X = CType(strData(20), Integer)
            .mintchkNm4_Y = CType(strData(21), Integer)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CType(strData(23), Boolean)
            .mintchkNm5_X = CType(strData(24), Integer)
            .mintchkNm5_Y = CType(strData(25), Integer)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CType(strData(27), Boolean)
            .mintchkNm6_X = CType(strData(28), Integer)
            .mintchkNm6_Y = CType(strData(29), Integer)
            .mstrchkNm6 = strData(30)

        End With
    End Sub

    ''' <summary>
    ''' Same field layout as the check boxes. For ラジオ1, options 1 to 4 are 顧客コード, 顧  客  名, カナ名 and
    ''' クラス別 with flags 1, 1, 1 and 0.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudtラジオボックス項目Data(intI)
            .mintFlag = CType(strData(1), Integer)
            .mstrGbxNm = strData(2)
            .mintLocationX = CType(strData(3), Integer)
            .mintLocationY = CType(strData(4), Integer)
            .mintSizeWidth = CType(strData(5), Integer)
            .mintSizeHeight = CType(strData(6), Integer)
            .mblnchkNm1Flag = CType(strData(7), Boolean)
            .mintchkNm1_X = CType(strData(8), Integer)
            .mintchkNm1_Y = CType(strData(9), Integer)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CType(strData(11), Boolean)
            .mintchkNm2_X = CType(strData(12), Integer)
            .mintchkNm2_Y = CType(strData(13), Integer)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CType(strData(15), Boolean)
            .mintchkNm3_X = CType(strData(16), Integer)
            .mintchkNm3_Y = CType(strData(17), Integer)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CType(strData(19), Boolean)
            .mintchkNm4_X = CType(strData(20), Integer)
            .mintchkNm4_Y = CType(strData(21), Integer)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CType(strData(23), Boolean)
            .mintchkNm5_X = CType(strData(24), Integer)
            .mintchkNm5_Y = CType(strData(25), Integer)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CType(strData(27), Boolean)
            .mintchkNm6_X = CType(strData(28), Integer)
            .mintchkNm6_Y = CType(strData(29), Integer)
            .mstrchkNm6 = strData(30)
        End With
    End Sub


    ''' <summary>
    ''' Field 0 is skipped, and fields 1 to 18 fill the item record. Numbers such as "0001" convert
    ''' to 1, while text keeps its padding, so mstrName for the store line is "店舗コード*: " with its
    ''' trailing blank.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = CType(strData(2), Integer)
            .mintKey = CType(strData(3), Integer)
            .mintPosX = CType(strData(4), Integer)
            .mintPosY = CType(strData(5), Integer)
            .mintIndex = CType(strData(6), Integer)
            .mintTabStop = CType(strData(7), Integer)
            .mintHome = CType(strData(8), Integer)
            .mintOrder = CType(strData(9), Integer)
            .mintNoteFlag = CType(strData(10), Integer)
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = CType(strData(12), Integer)
            ' InitFrom and InitTo are Long because the ranges reach 13 digits, such as
            ' 9999999999999 for products and customers, which does not fit in Integer.
            .mlngInitFrom = CType(strData(13), Long)
            .mlngInitTo = CType(strData(14), Long)
            .mintNnsMaxByte = CType(strData(15), Integer)
            .mintCopyFlag = CType(strData(16), Integer)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub


#End Region


    ''' <summary>
    ''' Gets a store name through the range form even when the store item is off. The range form's
    ''' item 1 flag is forced to 1 for the lookup and then set back to this form's item 1 flag.
    ''' </summary>
    Public Function FncTenpo_Nm_Get(ByVal intCd As Integer) As String
        Dim strName As String = ""
        With gFrmプリント範囲
            .gudt項目Data(1).mintFlag = 1
            strName = .fncTenpo_Nm_Get(intCd)
            .gudt項目Data(1).mintFlag = gudt項目Data(1).mintFlag
        End With

        Return strName
    End Function
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Select Case e

            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Runs once the range form has shown. Unless gintIni処理店舗 is 99999, the store field's ToTxtFlag
    ''' is cleared. The From date then becomes the day after the closing date that Fnc前回締日取得 returns
    ''' for the To date, or "0000/00/00" when it returns 0.
    ''' </summary>
    Private Sub gFrmプリント範囲_ShownGo()
        Dim intDateSime As Integer

        With gFrmプリント範囲
            '起動時　カーソル設定

            If gintIni処理店舗 <> 99999 Then                '印刷のみ
                .gudt項目Data(1).mintToTxtFlag = 0

                .txt年月To.SelectAll()
            End If

            ' After the slashes are removed, the To date text must be all digits, because CType
            ' turns it into a yyyymmdd Integer.
            intDateSime = Fnc前回締日取得(CType(Replace(.txt日付To.Text, "/", ""), Integer))
            If intDateSime = 0 Then
                .txt日付From.Text = "0000/00/00"
            Else
                ' Format adds slashes to the yyyymmdd Integer (12345678 would become
                ' "1234/56/78"). The text is parsed to a Date, moved forward with AddDays(1),
                ' written back as "yyyyMMdd", converted to Integer and given slashes again.
                ' AddDays rolls over month and year ends, so a closing date on the last day of a
                ' month gives the first day of the next month.
                .txt日付From.Text = Format$(CType(Format(CType(Format(intDateSime, "0000/00/00"), Date).AddDays(1), "yyyyMMdd"), Integer), "0000/00/00")

            End If
            .txt日付From.SelectAll()
        End With
    End Sub

    ''' <summary>
    ''' Chooses where focus goes. With processing store 99999 it is the store From field when the
    ''' store item is on, or the year-month-day field when it is off. With a single configured
    ''' processing store it is the date From field.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲
            If gintIni処理店舗 = 99999 Then                '印刷のみ
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()

                End If
            Else

                .txt日付From.Focus()
            End If

        End With
    End Sub

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Acts only while mblnChk_Cancel is False and resets it to False every time; the Case 6 branch
    ''' has no statements.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        'Do Event ShowDialogを閉じた時に発生　ただし木目細かく処理する場合には以下の構文を使用
        If gFrmプリント範囲 Is Nothing Then Exit Sub
        With gFrmプリント範囲
            If .mblnChk_Cancel = False Then
                Select Case e
                    Case 6
                End Select
            End If
            .mblnChk_Cancel = False
        End With

    End Sub
    ''' <summary>
    ''' Sets the company on gFrm買掛売掛明細, which keeps its own value, and returns the closing date that
    ''' FncURL売掛締日_DownGet finds for the given yyyymmdd date. Callers treat 0 as no closing date.
    ''' </summary>
    Private Function Fnc前回締日取得(ByVal intDate As Integer) As Integer

        Dim intRtn As Integer = 0
        With gFrm買掛売掛明細
            .gintIni会社 = gintIni会社
            intRtn = .FncURL売掛締日_DownGet(intDate)
        End With
        Return intRtn

    End Function

    ''' <summary>
    ''' Option numbers follow the order in the Xmlラジオ1 definition, and no option has an action here.
    ''' </summary>
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        '1:キー/2:名称/3:カナ
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
    End Sub
    ''' <summary>
    ''' Ignores a repeated focus event for the same index through mintBakGot_e; no index has an
    ''' action.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)
        If mintBakGot_e = e Then Exit Sub
        mintBakGot_e = e

        With gFrmプリント範囲
            Select Case e
                Case 1

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Handles the function key number e from the range form: 17 settings, 1 end, 3 reset the From
    ''' date, 5 preview, 6 print, 7 PDF and 8 CSV. Keys 5 to 8 first check the input and rebuild
    ''' gdtbMain. gintPrintType is set to 1, 2 or 3 before mFrmRptPrint is shown for keys 5, 6 and
    ''' 7.
    ''' </summary>
    Public Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim FrmRptPrint As mFrmRptPrint
        Dim intDateSime As Integer
        Dim intRtn As Integer = 0

        FrmRptPrint = New mFrmRptPrint

        With gFrmプリント範囲

            With .CntFP
                ' The progress bar and message line are reset before every key, so nothing from an
                ' earlier run stays visible.
                .mcntFPintPbar(1) = 0
                .cntsubFP_Disp(6)
                .mcntFPstrMsg = ""
                .cntsubFP_Disp(5) 'メッセージ消去
            End With

            Select Case e
                Case 17 '設定

                    Dim sendfrm As FrmLD0904_設定
                    sendfrm = New FrmLD0904_設定
                    sendfrm.ShowDialog()
                    sendfrm = Nothing
                    .CntFP.cntsubFP_Disp(1)

                ' The operator number is taken from the range form so that FormClosed saves that
                ' value. Closing the range form also returns control to Shown.
                Case 1
                    '処理終了　（又は終了）
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                ' Recomputes the From date from the current To date, in the same way as
                ' gFrmプリント範囲_ShownGo.
                Case 3
                    '中止　(前画面への戻り）

                    intDateSime = Fnc前回締日取得(CType(Replace(.txt日付To.Text, "/", ""), Integer))
                    If intDateSime = 0 Then
                        .txt日付From.Text = "0000/00/00"
                    Else
                        .txt日付From.Text = Format$(CType(Format(CType(Format(intDateSime, "0000/00/00"), Date).AddDays(1), "yyyyMMdd"), Integer), "0000/00/00")

                    End If


                Case 5
                    '表示　or 即時印刷
                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        ' mdecRec_Cnt is the row count left by sub問合せ実行処理. A value of 0 covers
                        ' both an empty result and a cancelled query.
                        If mdecRec_Cnt > 0 Then

                            'FrmLD0904→FrmRptPrint
                            gintPrintType = 1
                            FrmRptPrint.ShowDialog()
                            FrmRptPrint.Dispose()
                        Else
                            ' When no rows remained, sub問合せ実行処理 has already shown message 15 in a
                            ' box; this branch also puts it on the footer line.
                            With gobjCommDB
                                If .FncGET_MSG(15, 15) = True Then     '15 10 対象データがありません。
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
                        End If
                    End If
                ' Same as key 5, but with gintPrintType 2 and no footer message when nothing was
                ' found.
                Case 6
                    '即印字  

                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        If mdecRec_Cnt > 0 Then

                            'FrmLD0904→FrmRptPrint
                            gintPrintType = 2
                            FrmRptPrint.ShowDialog()
                            FrmRptPrint.Dispose()
                        End If
                    End If


                Case 7
                    'その他形式
                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then     '28　データを書出してください。
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
                            ' The PDF target is chosen before the report form opens. mFrmRptPrint
                            ' is shown only when subPDFFile_Out returns status 0.
                            intRtn = subPDFFile_Out()
                            If intRtn = 0 Then
                                'FrmLD0904→FrmRptPrint
                                gintPrintType = 3
                                FrmRptPrint.ShowDialog()
                                FrmRptPrint.Dispose()
                            End If
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5) 'メッセージ消去
                        End If
                    End If

                ' The CSV is written straight from gdtbMain, without opening mFrmRptPrint.
                Case 8
                    'ＣＳＶ書出処理

                    If Fnc実行条件チェック() = True Then
                        Call sub問合せ実行処理()
                        If mdecRec_Cnt > 0 Then
                            Call subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5) 'メッセージ消去
                        End If
                    End If
            End Select

            ' Cleared after every key, so gFrmプリント範囲_Lost handles the next focus loss normally.
            .mblnChk_Cancel = False

        End With
    End Sub

    ''' <summary>
    ''' Copies the screen input into the globals that the query and output code read. It returns
    ''' False when the range form reports an input error, or when neither store option (per store or
    ''' all-store total) is ticked. The globals are set before the second test, so they hold the new
    ''' input even when that test fails.
    ''' </summary>
    Private Function Fnc実行条件チェック() As Boolean
        Fnc実行条件チェック = True

        With gFrmプリント範囲
            If .mblnERR_On = True Then

                Fnc実行条件チェック = False
                Exit Function
            End If

            ' chk1_1 decides whether per-store rows are built and chk1_2 whether the store 99999
            ' total rows are built in the *_Set methods; chk2_1 adds the slip line rows.
            gblnTenpo_Item = .chk1_1.Checked
            gblnTenpo_All = .chk1_2.Checked
            gblnItem = .chk2_1.Checked

            gintTenpo_S = CType(.txt店舗From.Text, Integer)
            ' When the To store field is hidden, the range collapses to the From store, so From 3
            ' gives stores 3 to 3.
            If .txt店舗To.Visible = True Then
                gintTenpo_E = CType(.txt店舗To.Text, Integer)

            Else
                gintTenpo_E = CType(.txt店舗From.Text, Integer)
            End If

            ' Dates become yyyymmdd Integers by removing the slashes from "yyyy/MM/dd" text.
            gintDate_S = CType(Replace(.txt日付From.Text, "/", ""), Integer)
            ' gintDate_SS is the closing date found for the start date. sub前残高取得 queries from it
            ' to gintDate_S to get the opening balances.
            gintDate_SS = Fnc前回締日取得(gintDate_S)
            gintDate_E = CType(Replace(.txt日付To.Text, "/", ""), Integer)

            ' Customer codes are Long because they can have 13 digits.
            glngKmf_S = CType(gFrmプリント範囲.txt得意先From.Text, Long)
            glngKmf_E = CType(gFrmプリント範囲.txt得意先To.Text, Long)

            ' At least one store option must be ticked; with neither ticked, no *_Set method would
            ' add a row.
            If gblnTenpo_Item = False And gblnTenpo_All = False Then
                '店舗毎
                '出力順が無指定
                'メッセージを表示する
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then 'もしくは 指定してください。　グループ化を指定してください。')"
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
                Fnc実行条件チェック = False
            End If
        End With
    End Function
    ''' <summary>
    ''' Asks gobjCommDB for a target file, then writes a title line, the column header and one line
    ''' per gdtbMain row. Status 0 means a file was chosen. Statuses 1 and 2 show messages 21 and
    ''' 22, and any other status shows message 20, without writing anything.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()
        Dim intWork As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then     '26　データを書出しています。
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        ' With gintIniCSV_WRITE_Last set to 1, the dialog starts in the last used folder. A
        ' successful write stores the chosen path in gstrIniCSV_WRITE_PATHLast, which FormClosed
        ' saves.
        If gintIniCSV_WRITE_Last = 1 Then      '最後に指定したパスの場合
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' The file name is the title without spaces, an underscore and the program id, followed by
        ' ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        gobjCommDB.pfcCSV_Write_Main()

        intWork = gobjCommDB.mintCSV_Write_Status

        Select Case intWork
            Case 0

                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) = True Then     '27　データを書出しました。
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
                        ' Updated only after the title line, the column header and every row have
                        ' been written, so a failed write keeps the previous last path.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If

                End If
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then '21 53 MsgStr & "CSVファイル以外はＣＳＶ書出しできません")
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then '22 54 MsgStr & "上書き禁止のファイル名です。")
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
            Case Else

                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
        End Select
    End Sub

    ''' <summary>
    ''' Writes the first line, "title(program id)", which already ends in vbCrLf. This call passes
    ''' False, while every later write to the file passes True.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strWork As String

        strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

        ' The column header is written only after the first line succeeds, and either failure
        ' returns False, so no rows are written.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWork) = True Then
            If fncCSV_Write_Title() = True Then
                Return True
            Else
                Return False
            End If

        Else

            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then     '20 52 ws_Read_Msg = " Call FncGET_MSG(" & "20, 52)
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function
    ''' <summary>
    ''' The header has 15 columns. The two unnamed columns hold the row kind (前残, 明細, 伝票計) and the
    ''' kind name KUBNNM.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strWork As String

        strWork = "店舗,店舗名称,得意先,得意先名称,,"
        strWork &= "伝票日付,伝票番号,取引区分,,明細名（商・部）,"
        strWork &= "売掛売上,売掛返品,売掛入金,残高,備考"

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) = True Then

            Return True
        Else

            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then     '20 52 ws_Read_Msg = " Call FncGET_MSG(" & "20, 52)
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If


    End Function

    ''' <summary>
    ''' Writes one CSV line per gdtbMain row in the table's current order, which sub問合せ実行処理 left
    ''' sorted. Each customer's opening row therefore comes before its slips, and the running
    ''' balance builds up per customer. The first failed write shows message 20 and returns False;
    ''' otherwise the initial True is returned.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim intRecCo As Integer = 0
        Dim decZan As Decimal = 0

        Dim strWork As String

        With gFrmプリント範囲.CntFP
            ' The progress bar runs from 0 to the row count, one step per row.
            .mcntFPintPbar(0) = gdtbMain.Rows.Count
            .mcntFPintPbar(1) = intRecCo
        End With

        fncCSV_Write_Item = True
        For Each pROW As DataRow In gdtbMain.Rows

            intRecCo = intRecCo + 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intRecCo
            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)


            strWork = ""
            '項目編集
            '店舗
            If CType(pROW.Item("TENPO"), Integer) = 99999 Then
                ' Rows with store 99999 are the all-store totals: the store column stays empty and
                ' the store name column reads 店舗合計.
                strWork &= ","
                strWork &= "店舗合計,"
            Else
                strWork &= pROW.Item("TENPO").ToString & ","
                strWork &= gFnc店舗名称取得(CType(pROW.Item("TENPO"), Integer)) & ","
            End If

            strWork &= pROW.Item("KYAKUCD").ToString & ","

            strWork &= gFnc顧客名称取得(CType(pROW.Item("KYAKUCD"), Long)) & ","

            ' Row kinds are 0 opening balance, 1 slip line and 2 slip total. Every line has 15
            ' fields so that the columns line up with the header; an opening row, for example,
            ' puts ZAN in column 14 (残高) after eight empty fields.
            Select Case CType(pROW.Item("TYPE"), Integer)
                Case 0
                    '前残
                    decZan = 0

                    strWork &= "前残,"
                    strWork &= ","
                    strWork &= ","
                    strWork &= ","
                    strWork &= ","
                    strWork &= ","
                    strWork &= ","
                    strWork &= ","
                    strWork &= ","
                    strWork &= pROW.Item("ZAN").ToString & ","
                    strWork &= ","

                    ' The running balance restarts at each opening row. Because the sort puts that
                    ' row first for each store and customer, the slip totals that follow add to
                    ' the right customer.
                    decZan = CType(pROW.Item("ZAN"), Decimal)


                ' Type 1 rows are only added when gblnItem is True. Their URIAGE and HENPIN are
                ' written but do not change the running balance.
                Case 1
                    '商品　（指定された場合）
                    If gblnItem = True Then

                        strWork &= "明細,"
                        strWork &= ","
                        strWork &= ","
                        strWork &= ","
                        strWork &= ","
                        strWork &= pROW.Item("JANNM").ToString & ","
                        strWork &= pROW.Item("URIAGE").ToString & ","
                        strWork &= pROW.Item("HENPIN").ToString & ","
                        strWork &= ","
                        strWork &= ","
                        strWork &= ","

                    End If

                Case 2
                    strWork &= "伝票計,"
                    strWork &= pROW.Item("SDATE").ToString & ","
                    strWork &= pROW.Item("DENP").ToString & ","
                    strWork &= pROW.Item("KUBN").ToString & ","
                    strWork &= pROW.Item("KUBNNM").ToString & ","

                    strWork &= ","
                    strWork &= pROW.Item("URIAGE").ToString & ","
                    strWork &= pROW.Item("HENPIN").ToString & ","
                    strWork &= pROW.Item("NYUKIN").ToString & ","


                    ' Worked example: an opening ZAN of 1000 and a slip total with URIAGE 500,
                    ' HENPIN -100 and NYUKIN 300 give 1000 + 500 + (-100) - 300 = 1100. HENPIN is
                    ' added with whatever sign it is stored with, while NYUKIN is subtracted.
                    decZan = decZan + CType(pROW.Item("URIAGE"), Decimal) + CType(pROW.Item("HENPIN"), Decimal) - CType(pROW.Item("NYUKIN"), Decimal)
                    strWork &= decZan & ","

                    strWork &= pROW.Item("MEMO").ToString & ","

            End Select


            '  ＣＳＶ書き出し
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) = True Then

            Else

                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then     '20 52 ws_Read_Msg = " Call FncGET_MSG(" & "20, 52)
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                ' Returning here leaves the remaining rows unwritten; the caller then skips the
                ' success message and keeps the old last path.
                Return False
            End If


        Next
    End Function
    '売掛売掛売掛明細
    '印字用データーテーブル作成
    Private Sub subMainDataTable_Set()
        ' Defines the schema of gdtbMain; Clear removes rows only. The first eight columns form
        ' the primary key, and each *_Set method finds an existing row with Rows.Find on an
        ' eight-value array in this order: TENPO, KYAKUCD, SDATE, DENP, TYPE, SEQ, LINE, KUBN.
        gdtbMain.Clear()

        ' Key value arrays built elsewhere must follow this exact column order, because Find
        ' matches the values by position.
        Dim pkc(7) As DataColumn  '主キー作成

        pkc(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0

        pkc(1) = gdtbMain.Columns.Add("KYAKUCD", GetType(Long))
        gdtbMain.Columns("KYAKUCD").DefaultValue = 0

        pkc(2) = gdtbMain.Columns.Add("SDATE", GetType(Integer))
        gdtbMain.Columns("SDATE").DefaultValue = 0

        pkc(3) = gdtbMain.Columns.Add("DENP", GetType(Integer))
        gdtbMain.Columns("DENP").DefaultValue = 0

        pkc(4) = gdtbMain.Columns.Add("TYPE", GetType(Integer))
        gdtbMain.Columns("TYPE").DefaultValue = 0

        pkc(5) = gdtbMain.Columns.Add("SEQ", GetType(Integer))
        gdtbMain.Columns("SEQ").DefaultValue = 0

        pkc(6) = gdtbMain.Columns.Add("LINE", GetType(Long))
        gdtbMain.Columns("LINE").DefaultValue = 0

        pkc(7) = gdtbMain.Columns.Add("KUBN", GetType(Long))
        gdtbMain.Columns("KUBN").DefaultValue = 0

        ' With a primary key set, Rows.Add rejects a second row with the same eight values, which
        ' is why every insert happens only after Find returned Nothing.
        gdtbMain.PrimaryKey = pkc


        ' The non-key columns hold display text and amounts. Default values fill any column a row
        ' builder leaves unset, such as LINE in opening rows.
        gdtbMain.Columns.Add("KUBNNM", GetType(String))
        gdtbMain.Columns("KUBNNM").DefaultValue = ""
        gdtbMain.Columns.Add("JAN", GetType(Long))
        gdtbMain.Columns("JAN").DefaultValue = 0
        gdtbMain.Columns.Add("JANNM", GetType(String))
        gdtbMain.Columns("JANNM").DefaultValue = ""

        gdtbMain.Columns.Add("KOSU", GetType(Long))
        gdtbMain.Columns("KOSU").DefaultValue = 0
        ' Amount columns are Long; the update methods add as Decimal and store the sum back into
        ' these Long columns.
        gdtbMain.Columns.Add("URIAGE", GetType(Long))
        gdtbMain.Columns("URIAGE").DefaultValue = 0
        gdtbMain.Columns.Add("HENPIN", GetType(Long))
        gdtbMain.Columns("HENPIN").DefaultValue = 0

        gdtbMain.Columns.Add("NYUKIN", GetType(Long))
        gdtbMain.Columns("NYUKIN").DefaultValue = 0

        gdtbMain.Columns.Add("ZAN", GetType(Long))
        gdtbMain.Columns("ZAN").DefaultValue = 0

        gdtbMain.Columns.Add("MEMO", GetType(String))
        gdtbMain.Columns("MEMO").DefaultValue = ""

        gdtbMain.Columns.Add("MEMO1", GetType(String))
        gdtbMain.Columns("MEMO1").DefaultValue = ""

        gdtbMain.Columns.Add("KYAKUNM", GetType(String))
        gdtbMain.Columns("KYAKUNM").DefaultValue = ""
        gdtbMain.Columns.Add("KYAKUKANA", GetType(String))
        gdtbMain.Columns("KYAKUKANA").DefaultValue = ""


    End Sub
    ''' <summary>
    ''' Adds an opening balance result row to the per-store row when per store is ticked, and to the
    ''' store 99999 row when totals are ticked. The key is store, customer and zeros, so several
    ''' result rows for one store and customer add up in one row. For example, TOT1_KURI values of
    ''' 300 and 200 for store 1, customer 5 give ZAN 500 for (1,5) and, with totals on, add 500 to
    ''' (99999,5).
    ''' </summary>
    Private Sub Sub前残データ_Set(ByVal dROW As DataRow)

        Dim intTenpo As Integer
        Dim lngkyaku As Long

        'バインド変数設定
        Dim paramValue(7) As Object

        intTenpo = CType(dROW.Item("GTENPO"), Integer)
        lngkyaku = CType(dROW.Item("GKYAKU"), Long)

        '-----------

        Dim pRow As DataRow

        If gblnTenpo_Item = True Then
            '    店舗毎指定
            paramValue(0) = intTenpo
            paramValue(1) = lngkyaku
            paramValue(2) = 0
            paramValue(3) = 0
            paramValue(4) = 0
            paramValue(5) = 0
            paramValue(6) = 0

            paramValue(7) = 0
            pRow = gdtbMain.Rows.Find(paramValue)

            If pRow Is Nothing Then
                subMain_Insert_前残(dROW, intTenpo, lngkyaku)
            Else
                subMain_Update_前残(pRow, dROW)
            End If

        End If

        '-----------
        If gblnTenpo_All = True Then
            ' 99999 marks the all-store total. With both options ticked, the same amount goes into
            ' the store row and into the total row.
            paramValue(0) = 99999   'TENPO
            paramValue(1) = lngkyaku
            paramValue(2) = 0
            paramValue(3) = 0
            paramValue(4) = 0
            paramValue(5) = 0
            paramValue(6) = 0
            paramValue(7) = 0

            pRow = gdtbMain.Rows.Find(paramValue)
            If pRow Is Nothing Then
                subMain_Insert_前残(dROW, 99999, lngkyaku)
            Else
                subMain_Update_前残(pRow, dROW)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Creates an opening row with zero amounts and the customer's name and kana, which the name
    ''' and kana sorts use. It then adds TOT1_KURI through subMain_Update_前残 before inserting the
    ''' row.
    ''' </summary>
    Private Sub subMain_Insert_前残(ByVal Row As DataRow, ByVal intTenpo As Integer, ByVal lngkyaku As Long)
        Dim pRow As DataRow

        pRow = gdtbMain.NewRow
        pRow.Item("TENPO") = intTenpo
        pRow.Item("KYAKUCD") = lngkyaku
        pRow.Item("SDATE") = 0
        pRow.Item("DENP") = 0
        pRow.Item("TYPE") = 0
        pRow.Item("SEQ") = 0


        pRow.Item("KUBN") = 0       '0     0        00         0         0      0      3       0       0
        pRow.Item("KUBNNM") = ""      '      取引区分  商品番号 　　        商品名                  売上数量 売上額 返品数量 返品額  粗利額   残高    備考          備考１
        pRow.Item("JAN") = 0
        pRow.Item("JANNM") = ""
        pRow.Item("KOSU") = 0
        pRow.Item("URIAGE") = 0
        pRow.Item("HENPIN") = 0
        pRow.Item("NYUKIN") = 0
        pRow.Item("ZAN") = 0

        pRow.Item("MEMO1") = ""
        pRow.Item("MEMO1") = ""

        pRow.Item("KYAKUNM") = gFnc顧客名称取得(lngkyaku)
        pRow.Item("KYAKUKANA") = gFnc顧客カナ氏名取得(lngkyaku)

        Call subMain_Update_前残(pRow, Row)
        gdtbMain.Rows.Add(pRow)
    End Sub

    Private Sub subMain_Update_前残(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        rowFind.Item("ZAN") = CType(rowFind.Item("ZAN"), Decimal) + CType(ROW.Item("TOT1_KURI"), Decimal)

    End Sub


    Private Sub Sub伝票合計データ_Set(ByVal dROW As DataRow)

        Dim intTenpo As Integer
        Dim lngkyaku As Long

        'バインド変数設定
        Dim paramValue(7) As Object

        intTenpo = CType(dROW.Item("GTENPO"), Integer)
        lngkyaku = CType(dROW.Item("GKYAKU"), Long)

        '-----------

        Dim pRow As DataRow

        If gblnTenpo_Item = True Then
            '    店舗毎指定
            sub前残行のチェック(intTenpo, lngkyaku)

            paramValue(0) = intTenpo
            paramValue(1) = lngkyaku
            paramValue(2) = CType(dROW.Item("GDATE"), Integer)
            paramValue(3) = CType(dROW.Item("GDENP"), Integer)
            paramValue(4) = 2
            paramValue(5) = CType(dROW.Item("GREGNO"), Integer)
            paramValue(6) = 0

            ' For kind 30 the key takes GDKUBN instead, so rows that differ in GDKUBN become
            ' separate slip totals. For example, GKUBN 30 with GDKUBN 31 is keyed as kind 31,
            ' while GKUBN 1 is keyed as kind 1.
            If CType(dROW.Item("GKUBN"), Integer) = 30 Then
                paramValue(7) = CType(dROW.Item("GDKUBN"), Integer)
            Else
                paramValue(7) = CType(dROW.Item("GKUBN"), Integer)
            End If

            pRow = gdtbMain.Rows.Find(paramValue)

            If pRow Is Nothing Then
                subMain_Insert_伝票合計(dROW, intTenpo, lngkyaku)
            Else
                subMain_Update_伝票合計(pRow, dROW)
            End If

        End If

        '-----------
        If gblnTenpo_All = True Then
            sub前残行のチェック(99999, lngkyaku)

            paramValue(0) = 99999   'TENPO
            paramValue(1) = lngkyaku
            paramValue(2) = CType(dROW.Item("GDATE"), Integer)
            paramValue(3) = CType(dROW.Item("GDENP"), Integer)
            paramValue(4) = 2
            paramValue(5) = CType(dROW.Item("GREGNO"), Integer)
            paramValue(6) = 0

            If CType(dROW.Item("GKUBN"), Integer) = 30 Then
                paramValue(7) = CType(dROW.Item("GDKUBN"), Integer)
            Else
                paramValue(7) = CType(dROW.Item("GKUBN"), Integer)
            End If

            pRow = gdtbMain.Rows.Find(paramValue)

            If pRow Is Nothing Then
                subMain_Insert_伝票合計(dROW, 99999, lngkyaku)
            Else
                subMain_Update_伝票合計(pRow, dROW)
            End If
        End If
    End Sub

    Private Sub subMain_Insert_伝票合計(ByVal Row As DataRow, ByVal intTenpo As Integer, ByVal lngkyaku As Long)
        Dim pRow As DataRow

        If gblnItem = True Then

            ''-----Sort Type =2 伝票時　　１行目は消費税が入っている場合
            If CType(Row.Item("URL_MEISAI_TAX"), Decimal) <> 0 Then
                'テーブルに上を作成
                pRow = gdtbMain.NewRow
                pRow.Item("TENPO") = intTenpo
                pRow.Item("KYAKUCD") = lngkyaku
                pRow.Item("SDATE") = CType(Row.Item("GDATE"), Integer)
                pRow.Item("DENP") = CType(Row.Item("GDENP"), Integer)
                pRow.Item("TYPE") = 1
                pRow.Item("SEQ") = CType(Row.Item("GREGNO"), Integer)
                pRow.Item("LINE") = 9999
                pRow.Item("KUBNNM") = Fnc区分名称(CType(Row.Item("GKUBN"), Integer))
                pRow.Item("JANNM") = "消費税等"
                ' URIAGE still holds its default of 0 here, so the tax row's sales become exactly
                ' the tax amount.
                pRow.Item("URIAGE") = CType(pRow.Item("URIAGE"), Decimal) + CType(Row.Item("URL_MEISAI_TAX"), Decimal)

                pRow.Item("KYAKUNM") = gFnc顧客名称取得(lngkyaku)
                pRow.Item("KYAKUKANA") = gFnc顧客カナ氏名取得(lngkyaku)
                gdtbMain.Rows.Add(pRow)

            End If
        End If

        pRow = gdtbMain.NewRow
        pRow.Item("TENPO") = intTenpo
        pRow.Item("KYAKUCD") = lngkyaku
        pRow.Item("SDATE") = CType(Row.Item("GDATE"), Integer)
        pRow.Item("DENP") = CType(Row.Item("GDENP"), Integer)
        pRow.Item("TYPE") = 2
        pRow.Item("SEQ") = CType(Row.Item("GREGNO"), Integer)
        pRow.Item("LINE") = 0

        ' Kind and kind name follow the same rule as the key: GDKUBN for kind 30, GKUBN otherwise.
        ' Fnc区分名称 turns 1 into 売上, 2 into 返品, and 30 to 39 into a name from the その他名 table.
        If CType(Row.Item("GKUBN"), Integer) = 30 Then
            pRow.Item("KUBN") = CType(Row.Item("GDKUBN"), Integer)
            pRow.Item("KUBNNM") = Fnc区分名称(CType(Row.Item("GDKUBN"), Integer))

        Else
            pRow.Item("KUBN") = CType(Row.Item("GKUBN"), Integer)       '0     0        00         0         0      0      3       0       0
            pRow.Item("KUBNNM") = Fnc区分名称(CType(Row.Item("GKUBN"), Integer))       '      取引区分  商品番号 　　        商品名                  売上数量 売上額 返品数量 返品額  粗利額   残高    備考          備考１
        End If

        pRow.Item("JAN") = 0
        pRow.Item("JANNM") = ""
        pRow.Item("KOSU") = 0
        pRow.Item("URIAGE") = 0
        pRow.Item("HENPIN") = 0
        pRow.Item("NYUKIN") = 0
        pRow.Item("ZAN") = 0

        pRow.Item("MEMO") = ""

        pRow.Item("MEMO1") = ""

        pRow.Item("KYAKUNM") = gFnc顧客名称取得(lngkyaku)
        pRow.Item("KYAKUKANA") = gFnc顧客カナ氏名取得(lngkyaku)

        ' Amounts go through subMain_Update_伝票合計, so a new row and a later update use the same
        ' summing.
        Call subMain_Update_伝票合計(pRow, Row)
        gdtbMain.Rows.Add(pRow)
    End Sub

    ''' <summary>
    ''' Adds sales, returns and payments to the row. MEMO and MEMO1 are not summed; they take the
    ''' values of the last result row merged into this row.
    ''' </summary>
    Private Sub subMain_Update_伝票合計(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        rowFind.Item("URIAGE") = CType(rowFind.Item("URIAGE"), Decimal) + CType(ROW.Item("URL_MEISAI_URI"), Decimal)
        rowFind.Item("HENPIN") = CType(rowFind.Item("HENPIN"), Decimal) + CType(ROW.Item("URL_MEISAI_HENPIN"), Decimal)

        rowFind.Item("NYUKIN") = CType(rowFind.Item("NYUKIN"), Decimal) + CType(ROW.Item("URL_MEISAI_NYUKIN"), Decimal)
        rowFind.Item("MEMO") = CType(ROW.Item("URL_MEISAI_BIKOU"), String)
        rowFind.Item("MEMO1") = CType(ROW.Item("URL_MEISAI_BIKOU1"), String)

    End Sub


    ''' <summary>
    ''' Adds a slip line result row (TYPE 1) per store and/or under store 99999, after making sure
    ''' the opening row exists. Its key uses GGYO as LINE and kind 0, so repeated result rows for
    ''' the same line add up in one row.
    ''' </summary>
    Private Sub Sub伝票明細データ_Set(ByVal dROW As DataRow)

        Dim intTenpo As Integer
        Dim lngkyaku As Long

        'バインド変数設定
        Dim paramValue(7) As Object

        intTenpo = CType(dROW.Item("GTENPO"), Integer)
        lngkyaku = CType(dROW.Item("GKYAKU"), Long)

        '-----------

        Dim pRow As DataRow

        If gblnTenpo_Item = True Then
            '    店舗毎指定
            sub前残行のチェック(intTenpo, lngkyaku)
            paramValue(0) = intTenpo
            paramValue(1) = lngkyaku
            paramValue(2) = CType(dROW.Item("GDATE"), Integer)
            paramValue(3) = CType(dROW.Item("GDENP"), Integer)
            paramValue(4) = 1
            paramValue(5) = CType(dROW.Item("GREGNO"), Integer)
            paramValue(6) = CType(dROW.Item("GGYO"), Integer)

            paramValue(7) = 0

            pRow = gdtbMain.Rows.Find(paramValue)
            If pRow Is Nothing Then
                subMain_Insert_伝票明細(dROW, intTenpo, lngkyaku)
            Else
                subMain_Update_伝票明細(pRow, dROW)
            End If

        End If

        '-----------
        If gblnTenpo_All = True Then
            sub前残行のチェック(99999, lngkyaku)

            paramValue(0) = 99999   'TENPO
            paramValue(1) = lngkyaku
            paramValue(2) = CType(dROW.Item("GDATE"), Integer)
            paramValue(3) = CType(dROW.Item("GDENP"), Integer)
            paramValue(4) = 1
            paramValue(5) = CType(dROW.Item("GREGNO"), Integer)
            paramValue(6) = CType(dROW.Item("GGYO"), Integer)

            paramValue(7) = 0

            pRow = gdtbMain.Rows.Find(paramValue)
            If pRow Is Nothing Then
                subMain_Insert_伝票明細(dROW, 99999, lngkyaku)
            Else
                subMain_Update_伝票明細(pRow, dROW)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a slip line named from the product master when the JAN is nonzero, or otherwise from
    ''' the department master, in which case the department code is stored in the JAN column. The
    ''' lookups use the result row's own store (GTENPO), even for the 99999 total row.
    ''' </summary>
    Private Sub subMain_Insert_伝票明細(ByVal Row As DataRow, ByVal intTenpo As Integer, ByVal lngkyaku As Long)
        Dim pRow As DataRow

        Dim intTenpo_Com As Integer
        Dim lngJan_Com As Long, lngBumon_Com As Integer


        intTenpo_Com = CType(Row.Item("GTENPO"), Integer)
        lngJan_Com = CType(Row.Item("URL_URTZM_JAN"), Long)
        lngBumon_Com = CType(Row.Item("URL_URTZM_BUMON"), Integer)
        '-------------------------------------------------------------------------------------------
        pRow = gdtbMain.NewRow
        pRow.Item("TENPO") = intTenpo
        pRow.Item("KYAKUCD") = lngkyaku

        pRow.Item("SDATE") = CType(Row.Item("GDATE"), Integer)
        pRow.Item("DENP") = CType(Row.Item("GDENP"), Integer)
        pRow.Item("TYPE") = 1
        pRow.Item("SEQ") = CType(Row.Item("GREGNO"), Integer)
        pRow.Item("LINE") = CType(Row.Item("GGYO"), Integer)

        pRow.Item("KUBN") = 0       '0     0        00         0         0      0      3       0       0
        pRow.Item("KUBNNM") = ""      '      取引区分  商品番号 　　        商品名                  売上数量 売上額 返品数量 返品額  粗利額   残高    備考          備考１

        ' A product that is not found is named 商品未登録, while a department that is not found leaves
        ' the name empty.
        If lngJan_Com <> 0 Then '空白でない場合

            pRow.Item("JAN") = lngJan_Com

            gobjSyohn.mintKaisya = gintIni会社
            gobjSyohn.mintTenpo = intTenpo_Com
            gobjSyohn.mlngCd = lngJan_Com
            If gobjSyohn.fncSyohn_Check = True Then
                pRow.Item("JANNM") = gobjSyohn.mstrSyohn_Name
            Else
                pRow.Item("JANNM") = "商品未登録"
            End If
        Else
            pRow.Item("JAN") = lngBumon_Com

            gobjBumon.mintKaisya = gintIni会社
            gobjBumon.mintCd = lngBumon_Com
            If gobjBumon.fncBumon_Check = True Then
                pRow.Item("JANNM") = gobjBumon.mstrBumon_Name

            Else
                pRow.Item("JANNM") = ""
            End If
        End If

        ' Tax class 1 gets "*" appended to the name. subMain_Update_伝票明細 uses the same class to
        ' choose which amount columns to add.
        If CType(Row.Item("URL_URTZM_TAXKUBN"), Integer) = 1 Then
            pRow.Item("JANNM") = CType(pRow.Item("JANNM"), String) & "*"
        End If

        pRow.Item("KOSU") = 0
        pRow.Item("URIAGE") = 0
        pRow.Item("HENPIN") = 0
        pRow.Item("NYUKIN") = 0
        pRow.Item("ZAN") = 0

        pRow.Item("MEMO") = ""

        pRow.Item("MEMO1") = ""

        pRow.Item("KYAKUNM") = gFnc顧客名称取得(lngkyaku)
        pRow.Item("KYAKUKANA") = gFnc顧客カナ氏名取得(lngkyaku)


        Call subMain_Update_伝票明細(pRow, Row)
        gdtbMain.Rows.Add(pRow)
    End Sub

    ''' <summary>
    ''' Adds the quantity, and by tax class either URL_URTZM_URI and URL_URTZM_HENPIN (class 1) or
    ''' their _ZEINUKI columns (any other class). The class is checked on each merged result row.
    ''' </summary>
    Private Sub subMain_Update_伝票明細(ByVal rowFind As DataRow, ByVal ROW As DataRow)
        rowFind.Item("KOSU") = CType(rowFind.Item("KOSU"), Decimal) + CType(ROW.Item("URL_URTZM_KOSU"), Decimal)


        If CType(ROW.Item("URL_URTZM_TAXKUBN"), Integer) = 1 Then
            rowFind.Item("URIAGE") = CType(rowFind.Item("URIAGE"), Decimal) + CType(ROW.Item("URL_URTZM_URI"), Decimal)
            rowFind.Item("HENPIN") = CType(rowFind.Item("HENPIN"), Decimal) + CType(ROW.Item("URL_URTZM_HENPIN"), Decimal)
        Else
            rowFind.Item("URIAGE") = CType(rowFind.Item("URIAGE"), Decimal) + CType(ROW.Item("URL_URTZM_URI_ZEINUKI"), Decimal)
            rowFind.Item("HENPIN") = CType(rowFind.Item("HENPIN"), Decimal) + CType(ROW.Item("URL_URTZM_HENPIN_ZEINUKI"), Decimal)
        End If
    End Sub

    ''' <summary>
    ''' Makes sure a store and customer has an opening row (TYPE 0, all other key parts zero) with
    ''' ZAN 0. An existing row, such as one filled by Sub前残データ_Set, is left as it is. Every customer
    ''' with slips therefore starts with a 前残 row.
    ''' </summary>
    Private Sub sub前残行のチェック(ByVal intTenpo As Integer, ByVal lngKyaku As Long)

        Dim paramValue(7) As Object
        Dim pRow As DataRow = Nothing

        'バインド変数設定

        paramValue(0) = intTenpo
        paramValue(1) = lngKyaku
        paramValue(2) = 0
        paramValue(3) = 0
        paramValue(4) = 0
        paramValue(5) = 0
        paramValue(6) = 0
        paramValue(7) = 0

        pRow = gdtbMain.Rows.Find(paramValue)

        If pRow Is Nothing Then
            'テーブルに上を作成
            pRow = gdtbMain.NewRow()
            pRow.Item("TENPO") = intTenpo
            pRow.Item("KYAKUCD") = lngKyaku
            pRow.Item("SDATE") = 0
            pRow.Item("DENP") = 0
            pRow.Item("TYPE") = 0
            pRow.Item("SEQ") = 0

            pRow.Item("KUBN") = 0       '0     0        00         0         0      0      3       0       0
            pRow.Item("KUBNNM") = ""      '      取引区分  商品番号 　　        商品名                  売上数量 売上額 返品数量 返品額  粗利額   残高    備考          備考１

            pRow.Item("JAN") = 0
            pRow.Item("JANNM") = ""

            pRow.Item("KOSU") = 0
            pRow.Item("URIAGE") = 0
            pRow.Item("HENPIN") = 0
            pRow.Item("NYUKIN") = 0
            pRow.Item("ZAN") = 0

            pRow.Item("MEMO") = ""

            pRow.Item("MEMO1") = ""

            pRow.Item("KYAKUNM") = gFnc顧客名称取得(lngKyaku)
            pRow.Item("KYAKUKANA") = gFnc顧客カナ氏名取得(lngKyaku)

            gdtbMain.Rows.Add(pRow)
        End If


    End Sub
    ''' <summary>
    ''' Returns "" for any kind other than 1, 2 and 30 to 39. For 30 to 39 the name is read from the
    ''' その他名 table with main 2 and sub equal to the kind.
    ''' </summary>
    Private Function Fnc区分名称(ByVal intKUBN As Integer) As String
        Dim strWork As String = ""

        Select Case intKUBN
            Case 1
                strWork = "売上"
            Case 2
                strWork = "返品"

            Case 30 To 39
                With gobjSname
                    .mintKaisya = gintIni会社
                    .mintMain = 2
                    .mlngSub = intKUBN
                    .fncSname_Check()
                    strWork = .mstrSname_Name
                End With
        End Select
        Return strWork

    End Function

    ''' <summary>
    ''' Sets the conditions shared by all three queries on gFrm買掛売掛明細: hint slot 4, the store range
    ''' in gPara基本(2) and the customer range in gPara基本(4). A range that covers everything is sent
    ''' as no condition. Each query calls this after subPara_new.
    ''' </summary>
    Private Sub sub買掛売掛明細_共通項目作成()

        With gFrm買掛売掛明細
            '個別Syori項目
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "

            '基本項目
            If gudt項目Data(1).mintFlag = 1 Then
                ' With processing store 99999, the user's store range is used; with any other
                ' value, the query is fixed to that single store.
                If gintIni処理店舗 = 99999 Then                '印刷のみ
                    ' Example: From 0 and To 99999 means all stores and clears the condition,
                    ' while From 1 and To 5 sends a condition for stores 1 to 5.
                    If CType(gFrmプリント範囲.txt店舗From.Text, Long) = 0 And CType(gFrmプリント範囲.txt店舗To.Text, Long) >= 99999 Then

                        .gPara基本(2).blnWhereFlag = False
                    Else
                        .gPara基本(2).blnWhereFlag = True
                        .gPara基本(2).lngFrom = CType(gFrmプリント範囲.txt店舗From.Text, Long)
                        .gPara基本(2).lngTo = CType(gFrmプリント範囲.txt店舗To.Text, Long)
                    End If
                Else
                    .gPara基本(2).blnWhereFlag = True
                    .gPara基本(2).lngFrom = gintIni処理店舗
                    .gPara基本(2).lngTo = gintIni処理店舗
                End If

            End If

            ' Item 10 is the customer field. With From 0 and To 9999999999999 or more, no customer
            ' condition is sent.
            If gudt項目Data(10).mintFlag = 1 Then
                If CType(gFrmプリント範囲.txt得意先From.Text, Long) = 0 And CType(gFrmプリント範囲.txt得意先To.Text, Long) >= 9999999999999 Then

                    .gPara基本(4).blnWhereFlag = False
                Else
                    .gPara基本(4).blnWhereFlag = True
                    .gPara基本(4).lngFrom = CType(gFrmプリント範囲.txt得意先From.Text, Long)
                    .gPara基本(4).lngTo = CType(gFrmプリント範囲.txt得意先To.Text, Long)

                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Uses the file chooser on gobjCommDB with a PDF filter and the PDF folder, and returns its
    ''' status. Status 0 shows message 29 before the report is made; 1, 2 and any other value show
    ''' messages 21, 23 and 20. The caller makes the PDF only on 0.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer
        Dim intWork As Integer
        '項目編集

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()

        intWork = gobjCommDB.mintCSV_Write_Status

        Select Case intWork
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) = True Then     '29　ＰＤＦデータに書き込みました。
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then '21 53 MsgStr & "CSVファイル以外はＣＳＶ書出しできません")
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) = True Then     '23　PDFは上書き禁止のファイル名です。
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
            Case Else

                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去
        End Select

        Return intWork
    End Function

    ''' <summary>
    ''' Rebuilds gdtbMain in four progress steps: opening balances, slip totals, slip lines when
    ''' chk2_1 is ticked, and sorting with removal of empty customers. A cancelled query step calls
    ''' subErr_Syori, which sets mdecRec_Cnt to 0, so the run stops there and produces no output.
    ''' </summary>
    Private Sub sub問合せ実行処理()
        Dim ROW As DataRow
        Dim intCo As Integer
        Dim lngBakCode As Long
        Dim strSort As String
        Dim intTenpo As Integer
        Dim intBakTenpo As Integer
        Dim intType As Integer
        Dim lngKyaku As Long

        strSort = "TENPO , KYAKUCD , SDATE , SEQ , DENP , TYPE ,  LINE "
        mintStepCo = 1

        ' rbn1_1 sorts by code, rbn1_2 by name, rbn1_3 by kana.
        If gFrmプリント範囲.rbn1_1.Checked = True Then
            'キー
            gintRbn1_Type = 1
            gintSortType = SortType.コード
        ElseIf gFrmプリント範囲.rbn1_2.Checked = True Then
            '名称
            gintSortType = SortType.名称
            gintRbn1_Type = 2
        ElseIf gFrmプリント範囲.rbn1_3.Checked = True Then
            'カナ
            gintSortType = SortType.カナ
            gintRbn1_Type = 3
        End If

        ' When True, the filter after sorting removes customers whose only row is a zero opening
        ' balance. It stays True unless radio group 2 is in use and its first option is off.
        gblnZanariOnly = True
        If gudtラジオボックス項目Data(2).mintFlag = 1 Then

            ' In the default definition, rbn2_1 is 取引有のみ.
            gblnZanariOnly = gFrmプリント範囲.rbn2_1.Checked
            gintRbn2_Type = 1
        Else
            gintRbn2_Type = 2
        End If

        '1:キー/2:名称/3:カナ

        Dim dtbTable As DataTable
        Dim dtvTable As DataView
        Dim drvRow As DataRowView
        With gFrmプリント範囲
            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then     '37　見込データを作成しています。　"　条件に該当するデータを集計しています。し....")
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1

                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ消去


            ' The bar shows 1, 2, 3 and 4 as each part completes.
            .CntFP.mcntFPintPbar(0) = 4  '件数設定

            '  ''プログレスバー表示初期化
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            '印字データクリア
            gdtbMain.Clear()

            '共通開始引数設定
            gFrm買掛売掛明細.gintIni会社 = gintIni会社


            '前残の取得**************************************************************
            Call sub前残高取得()
            ' mdecRec_Cnt is 1 after a completed step and 0 after a cancelled one, in which case
            ' subErr_Syori has already reset the display. Rows added by earlier steps remain in
            ' gdtbMain.
            If mdecRec_Cnt = 0 Then Exit Sub

            '    ' ''プログレスバー表示
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            ''''画面の更新（再描画)
            .CntFP.Refresh()

            '伝票合計の取得**************************************************************

            Call sub伝票合計取得()
            If mdecRec_Cnt = 0 Then Exit Sub

            '    ' ''プログレスバー表示
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)

            ''''画面の更新（再描画)
            .CntFP.Refresh()


            ' Without slip lines, the table holds only opening and total rows, and no 消費税等 rows,
            ' because those also require gblnItem.
            If gblnItem = True Then

                '伝票明細の取得**************************************************************
                Call sub伝票明細取得()
                If mdecRec_Cnt = 0 Then Exit Sub
            End If

            ' ''プログレスバー表示
            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)

            ''''画面の更新（再描画)

            .CntFP.Refresh()

            ' Store always sorts first, so the 99999 total rows come after every single store.
            ' Within a customer, the opening row sorts first because its SDATE is 0. Within a
            ' slip, the TYPE 1 lines come before the TYPE 2 total, and the TYPE 1 lines are
            ' ordered by LINE. Name and kana are followed by the code, so customers that share
            ' them are not mixed.
            If gintSortType = SortType.コード Then
                strSort = "TENPO , KYAKUCD , SDATE , SEQ , DENP , TYPE ,  LINE "
            ElseIf gintSortType = SortType.名称 Then
                strSort = "TENPO , KYAKUNM , KYAKUCD , SDATE , SEQ , DENP , TYPE ,  LINE "
            ElseIf gintSortType = SortType.カナ Then
                strSort = "TENPO , KYAKUKANA , KYAKUCD , SDATE , SEQ , DENP , TYPE ,  LINE "

            End If

            ' Sorting DefaultView does not reorder the table itself, so the rows are copied in
            ' view order into an empty clone of the table.
            dtvTable = gdtbMain.DefaultView
            ' Clone copies the columns and the primary key but no rows.
            dtbTable = gdtbMain.Clone
            dtvTable.Sort = strSort

            For Each drvRow In dtvTable
                dtbTable.ImportRow(drvRow.Row)

            Next drvRow

            gdtbMain.Clear()
            ' gdtbMain now refers to the sorted copy. It has the same columns and key, so the next
            ' run's Clear and Find work on it.
            gdtbMain = dtbTable

            ' Walks from the last row upward, so removing a row does not shift any row still to be
            ' visited. A row is tested only when it is the last row of its store and customer in
            ' sort order, and it is removed if it is an opening row (TYPE 0) with ZAN 0. Because
            ' the opening row sorts first, this only happens when it is the customer's only row.
            If gblnZanariOnly = True Then

                ' Starting values for the comparison with the row below the current one; on the
                ' first pass they stand for "no such row".
                lngBakCode = 9999999999999
                intBakTenpo = 99999

                For intCo = gdtbMain.Rows.Count - 1 To 0 Step -1

                    ROW = gdtbMain.Rows(intCo)
                    lngKyaku = CType(ROW.Item("KYAKUCD"), Long)
                    intTenpo = CType(ROW.Item("TENPO"), Integer)
                    intType = CType(ROW.Item("TYPE"), Integer)

                    ' Example: customer 5 has an opening row with ZAN 0 and a slip total. Going
                    ' upward, the slip total is tested and kept, and the opening row shares its
                    ' customer so it is not tested. Customer 6 has only an opening row with ZAN 0,
                    ' which is tested and removed.
                    If intTenpo <> intBakTenpo Or lngKyaku <> lngBakCode Then

                        If intType = 0 And CType(ROW.Item("ZAN"), Decimal) = 0 Then
                            gdtbMain.Rows.Remove(ROW)

                        End If
                    End If

                    lngBakCode = lngKyaku
                    intBakTenpo = intTenpo


                Next
            End If

            ' ''プログレスバー表示

            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5) 'メッセージ消去

            ' The final count replaces the 1 set by the query steps (a step that failed has
            ' already ended the run with 0), and it decides whether any output follows.
            mdecRec_Cnt = gdtbMain.Rows.Count

            ' Also reached when the filter above removed every row.
            If mdecRec_Cnt = 0 Then
                With gobjCommDB
                    If .FncGET_MSG(15, 15) = True Then     '15 10 対象データがありません。
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                ' Focus goes back to the store From field if it is enabled, otherwise to the date
                ' From field, so the range can be changed.
                If .txt店舗From.Enabled = True Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If


                '件数設定
                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Inside one transaction on mcnnMate, calls FncKAURKAN_URInsert once per entry of gKyaku_Item
    ''' with the store range and that customer's closing date range. It commits only when every call
    ''' returned True; the loop stops at the first False, and the function then returns False.
    ''' </summary>
    Private Function FncKAURKAN_Set() As Boolean
        Dim intCo As Integer

        FncKAURKAN_Set = True
        '売変割引セット~！
        With gFrm買掛売掛明細
            .mtrnOracle = mcnnMate.BeginTransaction
            .gintIni会社 = gintIni会社

            For intCo = 0 To gKyaku_Max - 1


                If .FncKAURKAN_URInsert( _
                            gintIni店舗, _
                            gintIni端末, _
                            gKyaku_Item(intCo).lngKyaku, _
                            gintTenpo_S, _
                            gintTenpo_E, _
                            gKyaku_Item(intCo).intSime_DateS, _
                            gKyaku_Item(intCo).intSime_DateE _
                                            ) = False Then
                    FncKAURKAN_Set = False
                    Exit For
                End If
            Next
            If FncKAURKAN_Set = True Then
                .mtrnOracle.Commit()
            End If
        End With


    End Function

    ''' <summary>
    ''' Gets the first and last dates of the given year-month from gobj日付管理, using the fiscal start
    ''' and closing day read at Load, and stores them as Dates in gdtmS_Date and gdtmE_Date.
    ''' </summary>
    Private Sub subDate_get(ByVal intSouYyyyMm As Integer)
        With gobj日付管理

            .mint期首 = gint期首
            .mint締日 = gint締日

            '指定年月のMax-Min
            .mintStart年月度 = intSouYyyyMm
            .mintEnd年月度 = intSouYyyyMm


            '指定年月の年月期条件取得
            Call .Fnc年月範囲取得()

            ' Format adds slashes to the yyyymmdd Integers (12345678 would become "1234/56/78"),
            ' and the text is then parsed as a Date.
            gdtmS_Date = CType(Format(.mintStart月日付, "0000/00/00"), Date)
            gdtmE_Date = CType(Format(.mintEnd月日付, "0000/00/00"), Date)
        End With

    End Sub

    '店舗をDataTableへ	
    Private Sub subMain_Table_Date_set()

        ' Fills gdtbMain with the stores in the range form's From to To range through gobjTenpo.
        gobjTenpo.mintKAISYA = gintIni会社
        gobjTenpo.Fnc店舗をDataTableへ(gdtbMain, CType(gFrmプリント範囲.txt店舗From.Text, Integer), CType(gFrmプリント範囲.txt店舗To.Text, Integer))


    End Sub


    ''' <summary>
    ''' First query: opening balances, run without showing the query screen (gblnFrmDisp False).
    ''' Group positions 0 and 1 go to the store and customer entries, and the dates run from
    ''' gintDate_SS to gintDate_S. On success each result row goes to Sub前残データ_Set; on cancel
    ''' subErr_Syori runs.
    ''' </summary>
    Private Sub sub前残高取得()
        With gFrm買掛売掛明細

            Call .subPara_new()


            ' Result table 1 is read back as gudtOutTable_1 in sub前残取得処理_1.
            .gintDataTableNo = 1

            .gintBaraType = 0
            .gblnFrmDisp = False    '⇒画面呼出はせずに処理を行う場合False　画面を呼び出し条件指定を行う場合True()

            .WindowState = FormWindowState.Minimized    '画面をちらつかせない処理

            '個別Syori項目
            .gParaヒント(7).strHinto = " /* +INDEX(sitzt_idx_1) */ "

            'Mainの呼び出し
            sub買掛売掛明細_共通項目作成()

            .gPara基本(2).intGroup = 0

            .gPara基本(4).intGroup = 1
            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gintDate_SS
            .gPara基本(1).lngTo = gintDate_S

            .gPara取得(56).blnGetFlag = True
            .gPara取得(56).intTotal41 = 1

            .gPara取得(57).blnGetFlag = True
            .gPara取得(57).intTotal41 = 1

            .gPara取得(41).blnGetFlag = True

            .gPara明細(1).blnGetFlag = True

            '共通処理呼び出し
            Call .ShowDialog()

            ' gblnCancel is read after the modal call returns. Setting mdecRec_Cnt to 1 lets
            ' sub問合せ実行処理 go on to the next step.
            If .gblnCancel = False Then
                mdecRec_Cnt = 1

                ' ''表示取得処理
                Call sub前残取得処理_1()

            Else
                Call subErr_Syori()   '複数行にする場合ロールバックの問題
                Exit Sub
            End If
        End With

    End Sub
    ''' <summary>
    ''' Passes each row of result table 1 to Sub前残データ_Set. An empty table adds nothing and is not
    ''' treated as an error.
    ''' </summary>
    Private Sub sub前残取得処理_1()
        Dim intCo As Integer
        Dim intRec_Cnt As Integer

        Dim ROW1 As DataRow

        intRec_Cnt = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count

        With gFrm買掛売掛明細
            If intRec_Cnt = 0 Then
            Else
                For intCo = 0 To intRec_Cnt - 1
                    ROW1 = .gudtOutTable_1.Rows(intCo)
                    '伝票データへセット
                    Call Sub前残データ_Set(ROW1)
                Next
            End If
        End With

    End Sub


    ''' <summary>
    ''' Second query: slip totals from gintDate_S to gintDate_E, with the query screen shown
    ''' (gblnFrmDisp True). Group positions 0 to 6 go to gPara基本 2, 4, 1, 9, 5, 6 and 8, and the
    ''' rows are merged by sub伝票合計取得処理_1.
    ''' </summary>
    Private Sub sub伝票合計取得()
        With gFrm買掛売掛明細

            Call .subPara_new()

            .gintDataTableNo = 1

            .gintBaraType = 0
            .gblnFrmDisp = True

            '個別Syori項目
            .gParaヒント(5).strHinto = " /* +INDEX(urtzt_idx_1) */ "

            'Mainの呼び出し
            sub買掛売掛明細_共通項目作成()

            .gPara基本(2).intGroup = 0

            .gPara基本(4).intGroup = 1
            .gPara基本(1).intGroup = 2
            .gPara基本(9).intGroup = 3
            .gPara基本(5).intGroup = 4
            .gPara基本(6).intGroup = 5
            .gPara基本(8).intGroup = 6

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gintDate_S
            .gPara基本(1).lngTo = gintDate_E

            .gPara取得(58).blnGetFlag = True

            .gPara明細(3).blnGetFlag = True
            .gPara明細(7).blnGetFlag = True
            .gPara明細(8).blnGetFlag = True
            .gPara明細(16).blnGetFlag = True
            .gPara明細(17).blnGetFlag = True

            .gPara明細(4).blnGetFlag = True

            '共通処理呼び出し
            Call .ShowDialog()

            If .gblnCancel = False Then
                mdecRec_Cnt = 1

                ' ''表示取得処理
                Call sub伝票合計取得処理_1()

            Else
                Call subErr_Syori()   '複数行にする場合ロールバックの問題
                Exit Sub
            End If
        End With

    End Sub

    ''' <summary>
    ''' Skips result rows whose GDKUBN is 0, so only rows with a nonzero GDKUBN become slip totals.
    ''' </summary>
    Private Sub sub伝票合計取得処理_1()
        Dim intCo As Integer
        Dim intRec_Cnt As Integer

        Dim ROW1 As DataRow

        intRec_Cnt = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count

        With gFrm買掛売掛明細
            If intRec_Cnt = 0 Then
            Else

                For intCo = 0 To intRec_Cnt - 1

                    ROW1 = .gudtOutTable_1.Rows(intCo)

                    '伝票データへセット
                    If CType(ROW1.Item("GDKUBN"), Integer) <> 0 Then
                        Call Sub伝票合計データ_Set(ROW1)

                    End If

                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Third query: slip lines for the same dates, with group position 6 on gPara基本(10) instead of
    ''' (8); the rows are merged through sub伝票明細取得処理_1.
    ''' </summary>
    Private Sub sub伝票明細取得()
        With gFrm買掛売掛明細

            Call .subPara_new()


            .gintDataTableNo = 1

            .gintBaraType = 0
            .gblnFrmDisp = True    '⇒画面呼出はせずに処理を行う場合False　画面を呼び出し条件指定を行う場合True()

            '個別Syori項目
            .gParaヒント(6).strHinto = " /* +INDEX(sitzM_idx_1) */ "

            'Mainの呼び出し
            sub買掛売掛明細_共通項目作成()

            .gPara基本(2).intGroup = 0
            .gPara基本(4).intGroup = 1
            .gPara基本(1).intGroup = 2
            .gPara基本(9).intGroup = 3
            .gPara基本(5).intGroup = 4
            .gPara基本(6).intGroup = 5
            .gPara基本(10).intGroup = 6

            .gPara基本(1).blnWhereFlag = True
            .gPara基本(1).lngFrom = gintDate_S
            .gPara基本(1).lngTo = gintDate_E

            .gPara取得(59).blnGetFlag = True

            .gPara明細(7).blnGetFlag = True '部門マスターより
            .gPara明細(3).blnGetFlag = True '部門マスターより

            .gPara明細(9).blnGetFlag = True
            .gPara明細(10).blnGetFlag = True
            .gPara明細(11).blnGetFlag = True
            .gPara明細(12).blnGetFlag = True

            .gPara明細(21).blnGetFlag = True
            .gPara明細(22).blnGetFlag = True
            .gPara明細(23).blnGetFlag = True
            .gPara明細(24).blnGetFlag = True

            '共通処理呼び出し
            Call .ShowDialog()

            If .gblnCancel = False Then
                mdecRec_Cnt = 1

                ' ''表示取得処理
                Call sub伝票明細取得処理_1()

            Else
                Call subErr_Syori()   '複数行にする場合ロールバックの問題
                Exit Sub
            End If
        End With

    End Sub
    ''' <summary>
    ''' Passes every result row to Sub伝票明細データ_Set, without the GDKUBN test used for slip totals.
    ''' </summary>
    Private Sub sub伝票明細取得処理_1()
        Dim intCo As Integer
        Dim intRec_Cnt As Integer

        Dim ROW As DataRow

        intRec_Cnt = gFrm買掛売掛明細.gudtOutTable_1.Rows.Count

        With gFrm買掛売掛明細
            If intRec_Cnt = 0 Then
            Else

                For intCo = 0 To intRec_Cnt - 1
                    ROW = .gudtOutTable_1.Rows(intCo)
                    '伝票データへセット
                    Call Sub伝票明細データ_Set(ROW)
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Handles a cancelled query step. It shows a box, sets mdecRec_Cnt to 0 so that sub問合せ実行処理
    ''' stops and gFrmプリント範囲_Out skips output, and clears the progress bar and message line.
    ''' </summary>
    Private Sub subErr_Syori()
        MsgBox("エラーが発生しましたので、処理を中止してください。")

        mdecRec_Cnt = 0
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5) 'メッセージ消去

        End With

    End Sub

End Class
