' Builds a one-day batch report from the command line. Main parses the parameters and opens the
' database. lprintReport then prepares the report layout, queries the day's batch records, writes
' a date header and 40 numbered detail lines, and prints or previews the result. Every step shares
' one LU_RPTINFO value passed by reference, plus the module-level database, string and report
' helpers; MclsRs carries the open result set from lselectRecords to lrptDatNormal. The data
' stream must be opened before any line is written and closed before output, and lterm closes the
' connection whether or not the report succeeded.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices


Module NSPR5110Main

    '------------------------------------------------------------------------------------------------------

    Private Const MC_PID As String = "NSPR5110"
    Private Const MC_PID_NAME As String = "NSPR5110"
    ''' <summary>
    ''' Helper instances shared by every procedure in the module; MclsRs is the result set filled by
    ''' lselectRecords and advanced record by record in lrptDatNormal.
    ''' </summary>
    Private MclsStr As New z0string
    Private MclsRpt As New z0report
    Private MclsDb As New z0database
    Private lvcls_disp As New z0dispMessage
    Private lvcls_msg As New z0message
    Private MclsRs As New z0dbResultset
    Private MclsRs2 As New z0dbResultset
    Private MclsRs3 As New z0dbResultset

    ''' <summary>
    ''' Report state carried by reference through setup, query, writing and teardown. lngRet is set
    ''' to -1 in linit, 0 when there is no data and 1 after output. udtRpt must be created by
    ''' Initialize before lrptInit hands it to the report helper.
    ''' </summary>
    Private Structure LU_RPTINFO
        Dim lngRet As Integer                             '' リターンステータス
        Dim strParams() As String
        Dim udtRpt As z0repInfo
        Dim strPage As String                             '' 改頁NO用
        Dim lngRecCnt As Integer                          '' レコードカウント
        Dim lngRecCntPerPage As Integer                   '' １ページ内のレコードカウント
        Dim lngHedStartRow As Integer
        Dim lngHedStartCol As Integer
        Dim lngHedEndRow As Integer
        Dim lngHedEndCol As Integer
        Dim lngMeiStartRow As Integer
        Dim lngMeiStartCol As Integer
        Dim lngMeiEndRow As Integer
        Dim lngMeiEndCol As Integer
        Dim lngMeiRowSize As Integer                      '' 明細部縦方向サイズ
        Dim lngMeiLineSize As Integer                     '' 明細１行の縦方向サイズ

        '//*** 固有のパラメタ
        Dim strPrintMode As String          ' プリントモード ( 0:MAIN(PAGE) , 1:SUB(LIST) )    
        Dim stryearfr As String             ' 年(FR)
        Dim strmonthfr As String            ' 月(FR)
        Dim strdayfr As String              ' 日(FR)
        Dim stryearto As String             ' 年(TO)
        Dim strmonthto As String            ' 月(TO)
        Dim lngcdcustomerfr As String       ' 得意先CD(FR)
        Dim lngcdcustomerto As String       ' 得意先CD(TO)
        Dim lngcdderiveryfr As String         ' 納品先CD(FR)
        Dim lngcdderiveryto As String         ' 納品先CD(TO)
        Dim lngcdgrade As String            ' 品種CD()
        Dim lngsyutumode As String          ' 出力モード

        ''' <summary>
        ''' Main calls this first because a structure's reference field starts as Nothing, so the
        ''' report helper would otherwise receive no report object.
        ''' </summary>
        Public Sub Initialize()
            udtRpt = New z0repInfo()
        End Sub

    End Structure

    Private Structure WK_YMD
        Dim W_Year As String
        Dim W_Month As String
        Dim W_Day As String
    End Structure

    ' 日付取得
    Private Wk_year() As WK_YMD

    Private lZenZaiKazu As Integer          '前材稼働率の在庫
    Private lZenZaiGaku As Integer          '前材稼働率の在庫相当
    Private lukeKazu As Integer             '受入数量
    Private lukeGaku As Integer             '受入相当金額
    Private lHaraiKazu As Integer           '払出数量
    Private lharaiGaku As Integer           '払出相当金額
    Private ltanaKazu As Integer            '棚差数量
    Private ltanaGaku As Integer            '棚差相当金額

    '
    '   エラー出力
    '
    Private Sub lsetError(ByVal vpstr_value As Object, ByVal vpstr_function As String)

        ' Shows an exclamation box whose title combines the program id and the failing routine,
        ' for example NSPR5110(linit).
        MsgBox(vpstr_value, MsgBoxStyle.Exclamation, MC_PID & "(" & vpstr_function & ")")
    End Sub

    '
    '   エラー出力
    '
    Private Sub ldispErrorMessage(ByRef P_cErr As VB.ErrObject, ByVal P_sFuncName As String)

        ' The message text is taken from the global Err object's description; the passed error
        ' object itself is not read.
        Call lsetError(Err.Description, P_sFuncName)
    End Sub

    '/**************************************************************************************/
    '/*  ステータス設定                                                                    */
    '/**************************************************************************************/
    Private Sub lsetStateSuccess(ByRef rPudtInf As LU_RPTINFO)

        rPudtInf.lngRet = 1

    End Sub

    Private Sub lsetStateNoData(ByRef rPudtInf As LU_RPTINFO)

        ' Warns with the shared no-data message and records status 0; lprintReport still returns
        ' True in this case.
        Call lvcls_disp.dispWarning(lvcls_msg.getMessage("common", "info.nodata", True), "", 0)
        rPudtInf.lngRet = 0
    End Sub

    '
    '   初期処理
    '
    Private Function linit(ByRef rPudtInf As LU_RPTINFO, ByRef vPstrParams As String) As Boolean

        Dim cls_repUtil As New z0repUtils

        On Error GoTo lblError

        ' Status starts at -1 and stays there unless the no-data or success path later overwrites
        ' it.
        rPudtInf.lngRet = -1

        ' If the connection fails, the function returns False and Main goes straight to lterm.
        If Not MclsDb.connect() Then
            Call lsetError(MclsDb.getLastError(), "linit")
            Exit Function
        End If

        ' Splits the command-line string into strParams. Only the first four entries are read
        ' below, so an array with fewer entries raises an index error that lands in lblError and
        ' returns False.
        cls_repUtil.getParams(vPstrParams, rPudtInf.strParams)

        rPudtInf.strPrintMode = rPudtInf.strParams(0)            ' プリントモード ( 0:MAIN(PAGE) , 1:SUB(LIST) )
        rPudtInf.stryearfr = rPudtInf.strParams(1)               ' 年(FR)
        rPudtInf.strmonthfr = rPudtInf.strParams(2)              ' 月(FR)
        rPudtInf.strdayfr = rPudtInf.strParams(3)               ' 日(FR)


        linit = True
        Exit Function
lblError:
        Call ldispErrorMessage(Err, "linit")
    End Function

    '
    '   終了処理
    '
    Private Sub lterm(ByRef rPudtInf As LU_RPTINFO)

        On Error GoTo lblError

        ' Closes the connection opened in linit; an error here is only reported, not rethrown.
        MclsDb.disconnect()

        Exit Sub
lblError:
        Call ldispErrorMessage(Err, "lterm")
    End Sub

    '
    '   データ抽出
    '
    Private Function lselectRecords(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim strQueryParams As String

        On Error GoTo lblError

        ' Parameters are appended as print mode, year, month, day, starting from a null string so
        ' the first call begins a new list; the query receives them in this order.
        strQueryParams = MclsStr.addParam(vbNullString, rPudtInf.strPrintMode)
        strQueryParams = MclsStr.addParam(strQueryParams, rPudtInf.stryearfr)
        strQueryParams = MclsStr.addParam(strQueryParams, rPudtInf.strmonthfr)
        strQueryParams = MclsStr.addParam(strQueryParams, rPudtInf.strdayfr)


        ' Opens MclsRs using the program id and this routine's name; on failure the database's
        ' last error is shown and False is returned.
        If Not MclsDb.openResultsetFile(MclsRs, MC_PID, "lselectRecords", strQueryParams) Then
            Call lsetError(MclsDb.getLastError(), "lselectRecords")
            Exit Function
        End If

        lselectRecords = True
        Exit Function
lblError:
        Call ldispErrorMessage(Err, "lselectRecords")
    End Function

    '
    '   帳票オブジェクト生成
    '
    Private Function lrptInit(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' If the report object cannot be set up, False is returned at once; lprintReport's error
        ' path still calls lrptTerm.
        If Not MclsRpt.initReport(rPudtInf.udtRpt, MC_PID) Then
            Exit Function
        End If

        ' The define/blank string is kept in strPage and later passed to putCmdNewPage in
        ' lrptOpenGroup.
        If Not MclsRpt.getDefString(rPudtInf.udtRpt, "define", "blank", rPudtInf.strPage) Then
            GoTo lblError
        End If

        If Not MclsRpt.getDefRange(rPudtInf.udtRpt, "name", "hed", rPudtInf.lngHedStartRow, rPudtInf.lngHedStartCol, rPudtInf.lngHedEndRow, rPudtInf.lngHedEndCol) Then
            GoTo lblError
        End If

        ' The mei range marks the detail area; its start row anchors both the import position and
        ' the comment cells written in lrptDatNormal.
        If Not MclsRpt.getDefRange(rPudtInf.udtRpt, "name", "mei", rPudtInf.lngMeiStartRow, rPudtInf.lngMeiStartCol, rPudtInf.lngMeiEndRow, rPudtInf.lngMeiEndCol) Then
            GoTo lblError
        End If
        ' Inclusive row count, for example rows 5 to 44 give 44 - 5 + 1 = 40; each detail line
        ' takes one row.
        rPudtInf.lngMeiRowSize = rPudtInf.lngMeiEndRow - rPudtInf.lngMeiStartRow + 1
        rPudtInf.lngMeiLineSize = 1

        lrptInit = True
        Exit Function
lblError:
    End Function

    '
    '   帳票オブジェクト削除
    '
    Private Sub lrptTerm(ByRef rPudtInf As LU_RPTINFO)

        Call MclsRpt.termReport(rPudtInf.udtRpt)
    End Sub


    '
    ' 日付部データ
    '
    Private Function lrptDatHeader(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim strwork As String

        '開始日時
        strwork = "投入日付：" & rPudtInf.stryearfr & "年" & rPudtInf.strmonthfr & "月" & rPudtInf.strdayfr & "日"
        ' Writes the input-date caption at row 3, column 2. The function returns True only if both
        ' this call and the page name succeed; a failure simply falls through with False.
        If Not MclsRpt.putCmdSetValue(rPudtInf.udtRpt, 3, 2, strwork) Then
        Else

            ' The page is named with the same year, month and day text, without the caption.
            If Not MclsRpt.putCmdPageName(rPudtInf.udtRpt, rPudtInf.stryearfr & "年" & rPudtInf.strmonthfr & "月" & rPudtInf.strdayfr & "日") Then
            Else
                lrptDatHeader = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Fills 40 CSV lines, one per batch slot 1 to 40, by walking MclsRs in step: a record is
    ''' written into the slot whose index equals its NO_BATCH minus one, and then the cursor
    ''' advances. Records must arrive in ascending, non-repeating NO_BATCH order. A record whose
    ''' number is already behind the current slot never matches, so the cursor stays on it and no
    ''' later record is written. All lines go to the report in one putDatLineArray call after the
    ''' loop.
    ''' </summary>
    Private Function lrptDatNormal(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim lngIndex As Integer
        Dim lngNo As Integer
        Dim strLine(39) As String
        Dim strField As String

        '明細項目編集
        For lngIndex = 0 To 39

            ' Each slot begins with its 1-based number, so a slot without a record still shows
            ' that number.
            strLine(lngIndex) = MclsStr.getCsvNumber(lngIndex + 1, "")

            ' At end of data lngNo keeps its last decremented value and shrinks further on each
            ' pass, so it cannot match any later index and the remaining slots stay number-only.
            If MclsDb.isEOF(MclsRs) = False Then
                lngNo = MclsDb.getStringValue(MclsRs, "NO_BATCH")

            End If

            '一画面目
            If lngNo > 40 Then
                ' A batch number above 40 ends the loop; slots from this index onward are left
                ' unset rather than numbered.
                Exit For

            Else

                ' Converts the 1-based batch number to a slot index. For example, records with
                ' NO_BATCH 1 and 3 fill index 0, leave index 1 holding only "2", and fill index 2
                ' on the third pass.
                lngNo = lngNo - 1
                ' The fields appended below follow a fixed column order: staff, weight, a loading
                ' time equal to the sum of the five stage time columns read as longs, start and
                ' end times, temperature, the per-stage values, a blank manual-input column, three
                ' comment placeholders, and the remaining measurements.
                If lngIndex = lngNo Then
                    '作業人員
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "NAME_STAFF"), ""))
                    '重量
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "WEIGHT_WP"), ""))
                    '装入時間
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getLongValue(MclsRs, "TIME_SHIP_WP") _
                                                        + MclsDb.getLongValue(MclsRs, "TIME_MELT1") _
                                                        + MclsDb.getLongValue(MclsRs, "TIME_NEUTRALIZE") _
                                                        + MclsDb.getLongValue(MclsRs, "TIME_MELT2") _
                                                        + MclsDb.getLongValue(MclsRs, "TIME_SEND"), ""))
                    '開始時間
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "START_TIME"), ""))
                    '終了時間
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "END_TIME"), ""))
                    '温度
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "THERMO"), ""))
                    '時間_装入_W/P
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_SHIP_WP"), ""))
                    '薬品量_装入_W/P
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "CHEMICALS_SHIP_WP"), ""))
                    '電流量_装入_W/P
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "AMPERE_SHIP_WP"), ""))
                    '容量_装入_W/P 1削除
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "VOLUME_SHIP_WP"), ""))
                    '時間_溶解_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_MELT1"), ""))
                    '薬品量_溶解_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "CHEMICALS_MELT1"), ""))
                    '電流量_溶解_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_CHEMICALS_MELT1"), ""))
                    '容量_溶解_M/P
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "AMPERE_MELT1"), ""))
                    '容量_溶解_M/P 1削除
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "VOLUME_MELT1"), ""))
                    '時間_中和_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_NEUTRALIZE"), ""))
                    '薬品量_中和_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "CHEMICALS_MELT1"), ""))
                    '電流量_中和_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_MELT2"), ""))
                    '容量_中和_1
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "CHEMICALS_NEUTRALIZE"), ""))
                    '時間_溶解_2
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "AMPERE_MELT2"), ""))
                    '薬品量_溶解_2
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "VOLUME_MELT2"), ""))
                    '電流量_溶解_2
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "AMPERE_MELT2"), ""))
                    '容量_溶解_2
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "CHEMICALS_MELT2"), ""))
                    '時間_送液
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_SEND"), ""))
                    'R2データ(手動入力)
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvString(DBNull.Value, ""))
                    'コメント
                    strField = MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "COMMENT1"), "")
                    ' Comments are not put in the CSV text. Each is written as a cell command at
                    ' the slot's row offset from the detail start row, in columns 27 to 29 (start
                    ' row 5 and index 2 give row 7), while a blank CSV field keeps the column
                    ' count aligned.
                    If Not MclsRpt.putCmdSetFormula(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow + lngNo, 27, strField) Then
                        GoTo lblError
                    End If

                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvString(DBNull.Value, ""))
                    'コメント
                    strField = MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "COMMENT2"), "")
                    If Not MclsRpt.putCmdSetFormula(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow + lngNo, 28, strField) Then
                        GoTo lblError
                    End If

                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvString(DBNull.Value, ""))
                    'コメント
                    strField = MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "COMMENT3"), "")
                    If Not MclsRpt.putCmdSetFormula(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow + lngNo, 29, strField) Then
                        GoTo lblError
                    End If

                    '検定
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "TIME_VERIFICATION"), ""))
                    '純水ドラム
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "PUREWATER"), ""))
                    '回収槽
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "NO_DUST"), ""))
                    '改装数
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "DUST_COUNT"), ""))
                    '上貝堂
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "UP_KAIDO"), ""))
                    '休憩槽
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "REST_CHEST"), ""))
                    'PH
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "PH"), ""))
                    '状態
                    Call MclsStr.addCsv(strLine(lngNo), MclsStr.getCsvNumber(MclsDb.getStringValue(MclsRs, "CONDITION"), ""))

                    ' Advancing only after a match keeps the cursor on a record until its slot is
                    ' reached.
                    MclsDb.moveNext(MclsRs)

                End If
            End If
        Next
        '列条件
        If Not MclsRpt.putCmdCellsFit(rPudtInf.udtRpt) Then
        Else

            '明細を出力する
            If Not MclsRpt.putDatLineArray(rPudtInf.udtRpt, strLine) Then
                ' All 40 lines are sent in one call; a failure here, or a failed column fit above,
                ' makes the function return False.
                GoTo lblError
            End If

            rPudtInf.lngRecCntPerPage = rPudtInf.lngRecCntPerPage + 3

            lrptDatNormal = True

        End If
        Exit Function
lblError:

    End Function

    '
    '   空行
    '
    Private Function lrptDatSpace(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' A one-element array whose entry is Nothing produces a single empty line.
        Dim strLine(0) As String

        If Not MclsRpt.putDatLineArray(rPudtInf.udtRpt, strLine) Then
            Exit Function
        End If

        lrptDatSpace = True

    End Function

    '
    '   帳票出力開始
    '
    Private Function lrptOpenGroup(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' openDat must succeed before any command or line is written; if it fails, nothing else
        ' runs and False is returned.
        If Not MclsRpt.openDat(rPudtInf.udtRpt) Then
            Exit Function
        End If

        ' Starts the page using the strPage string read in lrptInit.
        If Not MclsRpt.putCmdNewPage(rPudtInf.udtRpt, rPudtInf.strPage) Then
            GoTo lblError
        End If

        ' Data lines are imported starting at the top-left cell of the detail range.
        If Not MclsRpt.putCmdImport(rPudtInf.udtRpt, rPudtInf.lngMeiStartRow, rPudtInf.lngMeiStartCol) Then
            GoTo lblError
        End If

        ' Counters are reset for the new group before any detail line is written.
        rPudtInf.lngRecCnt = 0
        rPudtInf.lngRecCntPerPage = 0

        lrptOpenGroup = True
        Exit Function
lblError:
    End Function

    '
    '   帳票出力終了
    '
    Private Function lrptCloseGroup(ByRef rPudtInf As LU_RPTINFO) As Boolean

        Dim lngItemCntPer1Page As Integer
        Dim lngPages As Integer
        Dim lngPageNo As Integer
        Dim strPageNo As String

        lngItemCntPer1Page = Int(rPudtInf.lngMeiRowSize / rPudtInf.lngMeiLineSize)
        lngPages = Int(rPudtInf.lngRecCnt / lngItemCntPer1Page) + 1

        ' Closes the data stream opened in lrptOpenGroup; closeDat's result is not checked, so
        ' this function returns True.
        Call MclsRpt.closeDat(rPudtInf.udtRpt)
        lrptCloseGroup = True

    End Function

    Private Function lrptRunOutput(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Sends the finished report to the printer; a failure returns False.
        If Not MclsRpt.doPrint(rPudtInf.udtRpt) Then
            Exit Function
        End If

        lrptRunOutput = True
    End Function

    Private Function lrptRunPreview(ByRef rPudtInf As LU_RPTINFO) As Boolean

        ' Shows the finished report on screen instead of printing it.
        If Not MclsRpt.doPreview(rPudtInf.udtRpt) Then
            Exit Function
        End If

        lrptRunPreview = True
    End Function

    '
    ' 帳票出力
    '
    Private Function lprintReport(ByRef rPudtInf As LU_RPTINFO) As Boolean

        '-----2004/3/23 追加ここから------------------------------------------
        Dim strStaff As String
        Dim intStaff_cnt As Integer
        '-----2004/3/23 追加ここまで------------------------------------------

        If Not lrptInit(rPudtInf) Then

            ' Any failure before output jumps to lblError, which releases the report object and
            ' returns False.
            GoTo lblError
        End If

        '
        '   一覧作成
        '
        If Not lselectRecords(rPudtInf) Then
            GoTo lblError
        End If

        ' An empty result is not an error: the no-data warning is shown, the report is released,
        ' and the function returns True without printing.
        If MclsDb.isEOF(MclsRs) Then
            Call lsetStateNoData(rPudtInf)
            GoTo lblEnd
        End If
        '
        ' 開始処理
        '
        If Not lrptOpenGroup(rPudtInf) Then
            GoTo lblError
        End If
        '
        '   日付部
        '
        If Not lrptDatHeader(rPudtInf) Then
            GoTo lblError
        End If

        '
        '   明細
        '
        If Not lrptDatNormal(rPudtInf) Then
            GoTo lblError
        End If

        ' 制御処理
        '
        If Not lrptCloseGroup(rPudtInf) Then
            Exit Function
        End If

        ' Mode 0 prints and mode 1 previews; any other value produces no output but is still
        ' marked successful.
        Select Case rPudtInf.strPrintMode
            Case "0"

                If Not lrptRunOutput(rPudtInf) Then
                    GoTo lblError
                End If

            Case "1"

                If Not lrptRunPreview(rPudtInf) Then
                    GoTo lblError
                End If

        End Select

        Call lsetStateSuccess(rPudtInf)

' Both the success and no-data paths release the report object here before returning True.
lblEnd:
        '
        ' 終了処理
        '
        Call lrptTerm(rPudtInf)

        lprintReport = True
        Exit Function

lblError:
        Call lrptTerm(rPudtInf)
    End Function

    '/******************************************************************************/
    '/* 機能 :   メイン処理                                                        */
    '/******************************************************************************/
    Sub Main()


        Dim udtInf As LU_RPTINFO

        ' Creates the report object inside the structure before any step uses it.
        Call udtInf.Initialize()

        ' Command() supplies the raw command-line argument string that linit splits into
        ' parameters.
        If Not linit(udtInf, Command()) Then
            GoTo lblError
        End If

        If Not lprintReport(udtInf) Then
            GoTo lblError
        End If


' Success and failure both reach this label, so lterm always closes the database connection.
lblError:

        Call lterm(udtInf)
    End Sub

End Module
