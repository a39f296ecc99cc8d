' Converts one exercise from a diary file into a GPX track carrying altitude and heart rate, or
' into a CSV table of laps. Button1_Click scans the diary and fills the shared strFile table with
' an hrm path, a gpx path and a note for each exercise, then lists each exercise that has both
' files. Selecting an item runs subHrmSearch, which stores the start, peak and end altitude in
' Module1 fields and in the three spinners. genFile walks the gpx track points, moves through the
' hrm samples by time to attach altitude and heart rate, pins lap times to points and writes the
' result. Form1_Load restores the settings from the current user's registry and Form1_Closed saves
' them.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Partial Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reshapes one hrm altitude sample at row alCount so the profile's start, peak and end match
    ''' NumericUpDown1, 2 and 3. It reads altitudeStart, altitudeEnd, altitudePeak, altitudeCount
    ''' and altitudeCountPeak, so subHrmSearch must have run on the same hrm file first.
    ''' </summary>
    Private Function chgAltitude(ByVal altitude As String, ByVal alCount As Long) As String
        Dim iShifted As Integer, iResult As Integer
        Dim iPeakShifted As Integer, iBefore As Integer
        iBefore = CInt(altitude)
        ' iPeakShifted is the recorded peak after the straight start/end shift. Example: start 100
        ' set to 150, end 120 set to 150, peak 900 at row 500 of 1000. The shift is 50 at row 0 and
        ' 30 at row 1000, so iPeakShifted = 900 + 50 - 20*0.5 = 940.
        iPeakShifted = CInt(altitudePeak + (NumericUpDown1.Value - altitudeStart) + (NumericUpDown3.Value - altitudeEnd - (NumericUpDown1.Value - altitudeStart)) * (altitudeCountPeak / altitudeCount))
        ' iShifted applies the same straight start/end shift to this row. In the example, a sample
        ' at row 250 moves up by 50 - 20*0.25 = 45.
        iShifted = CInt(iBefore + (NumericUpDown1.Value - altitudeStart) + (NumericUpDown3.Value - altitudeEnd - (NumericUpDown1.Value - altitudeStart)) * (alCount / altitudeCount))
        ' Triangular lift: zero at the first and last row, full (NumericUpDown2 - iPeakShifted) at
        ' the peak row. The peak then lands on the entered value, 940 + 60 = 1000 in the example.
        If (alCount <= altitudeCountPeak) Then
            ' Before the peak, the lift grows linearly from the first row. At row 250 in the
            ' example it adds 250*60/500 = 30.
            iResult = CInt(iShifted + alCount * (NumericUpDown2.Value - iPeakShifted) / altitudeCountPeak)
        Else
            ' After the peak, the lift shrinks back to zero at row altitudeCount. At row 750 it
            ' adds (1000-750)*60/(1000-500) = 30.
            iResult = CInt(iShifted + (altitudeCount - alCount) * (NumericUpDown2.Value - iPeakShifted) / (altitudeCount - altitudeCountPeak))
        End If
        chgAltitude = iResult.ToString
    End Function

    ''' <summary>
    ''' Reads the selected exercise's hrm file from its [HRData] header to the end, taking altitude
    ''' from the last tab-separated field of each row. It records the first, highest and last
    ''' altitude, the row count and the peak's row number in the Module1 fields that chgAltitude
    ''' reads, copies them into the spinners and logs them.
    ''' </summary>
    Private Sub subHrmSearch()
        Dim strFileName1 As String
        Dim srLine As String, srTmp As String
        Dim srAlBegin As String

        ' This runs on every selection change, so an empty selection (index -1) just returns.
        If ListBox1.SelectedIndex < 0 Then
            Exit Sub
        End If
        strFileName1 = strFile(ListBox1.SelectedIndex, 0)
        If File.Exists(strFileName1) = False Then
            TextBox1.Text = TextBox1.Text & "hrmファイルが存在しません。" & vbCrLf
            Exit Sub
        End If

        Dim srHrm As New StreamReader(strFileName1, System.Text.Encoding.Default)
        '[HRData]まで探す
        Do While srHrm.Peek <> -1
            srLine = srHrm.ReadLine()
            If srLine = "[HRData]" Then
                Exit Do
            End If
        Loop
        ' Starting from the spinner's minimum means the peak is never below what NumericUpDown2
        ' accepts.
        altitudePeak = NumericUpDown2.Minimum
        altitudeCount = 0
        altitudeCountPeak = 0
        ' The first data row is row 1, and it gives the start altitude.
        srLine = srHrm.ReadLine()
        altitudeCount = altitudeCount + 1
        altitudeStart = CInt(srLine.Substring(srLine.LastIndexOf(vbTab) + 1))

        ' Each pass examines the row read in the previous pass before it reads the next one, so
        ' the final row is handled after the loop. Only a strictly greater value replaces the
        ' peak, so on a tie the earliest row is kept.
        Do While srHrm.Peek <> -1
            srTmp = srLine.Substring(srLine.LastIndexOf(vbTab) + 1)
            If CInt(srTmp) > altitudePeak Then
                altitudePeak = CInt(srTmp)
                altitudeCountPeak = altitudeCount
            End If
            srLine = srHrm.ReadLine()
            altitudeCount = altitudeCount + 1
        Loop
        ' altitudeCount now equals the number of data rows. With 1000 rows, the last row is number
        ' 1000.
        altitudeEnd = CInt(srLine.Substring(srLine.LastIndexOf(vbTab) + 1))
        If altitudeEnd > altitudePeak Then
            altitudePeak = altitudeEnd
            altitudeCountPeak = altitudeCount
        End If
        srHrm.Close()

        ' Setting Value outside a spinner's Minimum..Maximum throws, so the file's start, peak and
        ' end altitudes must fit the designer ranges.
        NumericUpDown1.Value = altitudeStart
        NumericUpDown2.Value = altitudePeak
        NumericUpDown3.Value = altitudeEnd
        ' The "#,###" format prints zero as an empty string and 1234 as 1,234, using the culture's
        ' group separator.
        srAlBegin = "開始　：" & altitudeStart.ToString("#,###") & "(m)" & _
             vbCrLf & "最高点：" & altitudePeak.ToString("#,###") & "(m)" & vbCrLf & "終了　：" & altitudeEnd.ToString("#,###") & "(m)"
        TextBox1.Text = TextBox1.Text & "高度情報" & vbCrLf & srAlBegin & vbCrLf
        TextBox1.Text = TextBox1.Text & "高度データ数：" & altitudeCount & "  最高点：" & altitudeCountPeak & vbCrLf
    End Sub

    ''' <summary>
    ''' Builds the output for the selected exercise: iClick 1 saves a GPX file and 2 saves a CSV
    ''' file, and both run the full merge first. It reads the sample interval, lap times, rest flags
    ''' and lap notes from the hrm header. It then walks every gpx track point, advancing an hrm
    ''' cursor until it reaches the point's time, and copies the point with that sample's altitude
    ''' and heart rate. Lap times are matched to points to give each lap a position, and laps can be
    ''' folded into rests before writing.
    ''' </summary>
    Private Sub genFile(ByVal iClick As Integer)
        Dim strFileName1 As String, strFileName2 As String
        Dim srLine As String

        '---hrmファイル読み込み用変数
        Dim srHrm As StreamReader
        Dim intMod As Integer
        Dim nmbInterval As Integer
        Dim cntLap As Integer, ltbLap() As TimeSpan
        Dim lpNote() As Boolean
        Dim cntLapR As Integer
        Dim cntNote As Integer
        Dim strLapNote() As String

        '---gpxファイル読み込み用変数
        Dim xmlGpx As XmlDocument
        Dim nodeMain As XmlElement

        '---gpxファイル生成していく変数
        Dim elsTrack As XmlElement
        Dim pdPointDate As DateTime, pdStartDate As DateTime
        Dim cntLapSearch As Integer
        Dim inLat As String()
        Dim inLon As String()
        Dim inAltitude As String()
        Dim childPoint As XmlElement

        Dim strLatW As String, strLonW As String, strAltitudeW As String
        Dim strLat1 As String, strLon1 As String, strAltitude1 As String
        Dim strHeartRateW As String
        Dim sPointDate1 As DateTime
        Dim dtHrmDate As DateTime
        Dim intHrmRow As Long
        Dim cntLapW1 As Integer

        Dim childExtensions As XmlElement

        Dim tbR(,) As Object, diLapDateW() As DateTime, diLapDateW1() As DateTime
        Dim tbRmod As Integer
        Dim dblTmp As Double, dblDiff As Double
        Dim dtTmp1 As TimeSpan
        Dim intTime0 As Integer, intTime1 As Integer, intTime2 As Integer
        Dim strTime0 As String
        Dim bTime As Boolean
        Dim bLongitude As Boolean
        Dim bLatitude As Boolean
        Dim xdoc As XmlDocument
        Dim xe0 As XmlElement, xe1 As XmlElement
        Dim xt As XmlText
        Dim xeTime As XmlElement
        Dim xtTime As XmlText
        Dim xtAltitude As XmlText
        Dim xeTmp As XmlElement
        Dim xeRoot As XmlElement, xeTrack As XmlElement, xeTrackSegment As XmlElement
        ' Hour offset added to every time that is written.
        Dim cgTimeZone As Integer
        Dim strLine As String
        Dim strRes As String

        TextBox1.Text = ""
        ' With CheckBox1 checked, written times are the gpx times minus nine hours. Unchecked,
        ' they are copied unchanged.
        cgTimeZone = -9
        If CheckBox1.Checked = False Then
            cgTimeZone = 0
        End If

        If CheckBox5.Checked = True Then
            ' This is the angle whose tangent is the spinner end-minus-start change per hrm row.
            ' For a 30 m rise over 1000 rows, it is atan(0.03).
            altitudeTheta = Math.Atan((NumericUpDown3.Value - NumericUpDown1.Value) / CDbl(altitudeCount))
        End If

        '選択チェック
        If ListBox1.SelectedItem = Nothing Then
            MsgBox("エクササイズが選択されていません")
            Exit Sub
        End If
        '---hrmファイル読み込み
        strFileName1 = strFile(ListBox1.SelectedIndex, 0)
        strFileName2 = strFile(ListBox1.SelectedIndex, 1)
        ' The diary note is the default track name. A non-empty hrm [Note] line below replaces it.
        strNote = strFile(ListBox1.SelectedIndex, 2)
        If File.Exists(strFileName1) = False Then
            TextBox1.Text = TextBox1.Text & "hrmファイルが存在しません。" & vbCrLf
            Exit Sub
        End If
        If File.Exists(strFileName2) = False Then
            TextBox1.Text = TextBox1.Text & "gpxファイルが存在しません。" & vbCrLf
            Exit Sub
        End If

        srHrm = New StreamReader(TextBox2.Text, System.Text.Encoding.Default)
        srHrm.Close()

        Dim srLineNo As Long = 0

        '---hrmファイルから情報を取得する処理始め
        srHrm = New StreamReader(strFileName1, System.Text.Encoding.Default)

        '調査対象ファイル
        'V120ファイル Polar RS400.hrm
        '         Interval=1
        '----------
        's103ファイル Polar s103.hrm
        '         Interval=60(s103_01.csv)
        'V120ファイル Polar Ftx40,RS800.hrm
        '         Interval=5(v120_01.csv)

        '---各ラップデータを格納する配列を生成
        ReDim ltbLap(1000)
        ' Slot 0 stands for the start (offset zero, never a rest), so laps fill from index 1 and
        ' cntLap points at the next free slot. Up to 1000 laps fit.
        cntLap = 1
        nmbInterval = 5 '初期値5秒
        ReDim lpNote(1000)
        cntLapR = 1
        ltbLap(0) = TimeSpan.Zero
        lpNote(0) = False

        'hrmファイルから総ラップ数を数えるとともに、
        'ltbLap() の配列の中に、各ラップの時刻を格納する
        '休憩を判断

        Do While srHrm.Peek <> -1
            ' The header scan stops at [IntNotes], which leaves the reader on the lap note rows
            ' that the loop after this one consumes.
            srLine = srHrm.ReadLine()
            srLineNo = srLineNo + 1
            If srLine.IndexOf("Interval") = 0 Then
                TextBox1.Text = TextBox1.Text & "found [Interval] srLineNo:" & srLineNo & vbCrLf
                ' The value is the text after the last "=", so Interval=5 gives a 5-second step
                ' per hrm row.
                nmbInterval = Integer.Parse(srLine.Substring(srLine.LastIndexOf("=") + 1))
            End If
            If srLine = "[Note]" Then
                TextBox1.Text = TextBox1.Text & "found [Note] srLineNo:" & srLineNo & vbCrLf
                ' Only the line right after [Note] is used. An empty line keeps the diary note.
                srLine = srHrm.ReadLine()
                srLineNo = srLineNo + 1
                If srLine <> "" Then
                    strNote = srLine
                    TextBox1.Text = TextBox1.Text & "strNote:" & strNote & vbCrLf
                End If
            End If

            If srLine = "[IntTimes]" Then
                TextBox1.Text = TextBox1.Text & "found [IntTimes] srLineNo:" & srLineNo & vbCrLf
                'ラップ合計数分ループ
                Do While srLine <> Nothing
                    srLine = srHrm.ReadLine()
                    srLineNo = srLineNo + 1
                    If srLine = Nothing Then
                        Exit Do
                    End If

                    '21:42:39.0 84   144    169    2 .....
                    'のうち「21:42:39.0」を解釈してTimeSpanに格納
                    ltbLap(cntLap) = TimeSpan.Parse(srLine.Substring(0, srLine.IndexOf(".")))
                    ' Lap times are elapsed offsets cut at the first ".". The tenths digit then
                    ' rounds: 21:42:39.0 stays 21:42:39 and 21:42:39.5 becomes 21:42:40.
                    If Integer.Parse(srLine.Substring(srLine.IndexOf(".") + 1, 1)) >= 5 Then
                        '四捨五入
                        ltbLap(cntLap) = ltbLap(cntLap).Add(TimeSpan.Parse("00:00:01"))
                    End If
                    cntLap = cntLap + 1

                    ' The four lines after a lap's time line belong to the same lap. Running out
                    ' of data inside them leaves the whole lap loop, not just this For.
                    For intMod = 1 To 4
                        srLine = srHrm.ReadLine()
                        srLineNo = srLineNo + 1
                        If srLine = Nothing Then
                            Exit Do
                        End If

                        '休憩判定
                        If intMod = 4 Then
                            ' A 1 as the first character after the first tab on the fourth line
                            ' marks a rest. Anything else is a normal lap and bumps cntLapR.
                            If Integer.Parse(srLine.Substring(srLine.IndexOf(vbTab) + 1, 1)) = 1 Then
                                '休憩
                                lpNote(cntLap - 1) = True
                            Else
                                '通常ラップ
                                lpNote(cntLap - 1) = False
                                cntLapR = cntLapR + 1
                            End If
                        End If
                    Next

                    TextBox1.Text = TextBox1.Text & "lap time:" & ltbLap(cntLap - 1).Hours & ":" & ltbLap(cntLap - 1).Minutes & ":" & ltbLap(cntLap - 1).Seconds & vbCrLf
                Loop
            End If

            ' [IntNotes] ends the header scan. The per-lap note rows follow it directly.
            If srLine = "[IntNotes]" Then
                TextBox1.Text = TextBox1.Text & "found [IntNotes] srLineNo:" & srLineNo & vbCrLf
                '終わり
                Exit Do
            End If
        Loop

        '最終ラップ確認
        cntLap = cntLap - 1
        ' cntLap pointed one past the last lap, so it now equals the lap count. The arrays below
        ' run 0..cntLap, with 0 for the start.
        TextBox1.Text = TextBox1.Text & "lap数:" & cntLap & vbCrLf
        '通常ラップ数 + 1(開始)
        ReDim strLapNote(cntLap)
        ' cntLapSearch counts normal laps and cntNote counts rests. Both start at 1 so that a
        ' generated name is the 1-based number of its kind.
        cntLapSearch = 1
        cntNote = 1

        '最初に開始ノートを入れる
        strLapNote(0) = "Start"
        For intMod = 1 To cntLap
            srLine = srHrm.ReadLine()
            srLineNo = srLineNo + 1
            ' The i-th row after [IntNotes] is taken as lap i's note, namely everything after the
            ' first tab.
            strLapNote(intMod) = srLine.Substring(srLine.IndexOf(vbTab) + 1)
            'ノート情報が空なら自動生成
            If strLapNote(intMod) = "" Then
                ' Empty notes are named by kind. Laps normal, rest, normal, rest become 1, A1, 2,
                ' A2.
                If lpNote(intMod) = True Then
                    strLapNote(intMod) = "A" & cntNote
                Else
                    strLapNote(intMod) = CStr(cntLapSearch)
                End If
            End If

            If lpNote(intMod) = True Then
                cntNote = cntNote + 1
            Else
                cntLapSearch = cntLapSearch + 1
            End If
        Next
        ' Each counter ended one past its count, so these are the numbers of rests and normal
        ' laps. cntLapSearch later bounds the table when rests are dropped.
        cntNote = cntNote - 1
        cntLapSearch = cntLapSearch - 1

        ' The test comes before the read, so the loop ends with [HRData] consumed and the next
        ' ReadLine returns the first sample row.
        Do While srHrm.Peek <> -1
            If srLine = "[HRData]" Then
                TextBox1.Text = TextBox1.Text & "found [HRData] srLineNo:" & srLineNo & vbCrLf
                Exit Do
            End If
            srLine = srHrm.ReadLine()
            srLineNo = srLineNo + 1
        Loop

        '---hrmファイルから情報を取得する処理終わり

        '---gpxファイルから情報を取得する処理始め

        'gpx XmlDocumentで読み込み
        Dim nodeStart As XmlElement

        xmlGpx = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities that the gpx refers to.
        xmlGpx.XmlResolver = Nothing
        xmlGpx.Load(strFileName2)

        nodeStart = xmlGpx.DocumentElement
        ' The gpx is read by position. The root's first child must directly hold the start time
        ' text, and the element after it must be the track.
        nodeMain = nodeStart.FirstChild
        '開始用時刻を配列する。gpxに記録されている分。
        ReDim diLapDateW(cntLap)
        Dim st As Integer
        Dim en As Integer
        st = nodeMain.FirstChild.Value.IndexOf("T")
        en = nodeMain.FirstChild.Value.IndexOf("Z")
        ' The time is the text before "T" plus the text between "T" and "Z". A
        ' yyyy-MM-ddTHH:mm:ssZ value becomes yyyy-MM-dd HH:mm:ss with no zone conversion, parsed
        ' by CDate under the current culture.
        pdStartDate = CDate(nodeMain.FirstChild.Value.Substring(0, st) & " " & nodeMain.FirstChild.Value.Substring(st + 1, en - st - 1))
        TextBox1.Text = TextBox1.Text & "Start Time:" & pdStartDate & vbCrLf

        For intMod = 0 To cntLap
            'ラップタイムを加算
            'hrm、gpxでは休憩も加算すすめている
            diLapDateW(intMod) = pdStartDate.Add(ltbLap(intMod))
            TextBox1.Text = TextBox1.Text & "LapDate(" & intMod & "):" & diLapDateW(intMod) & vbCrLf
        Next

        'HRMデータを入れる配列
        '0)lap数
        '1)名称
        '2)着時間
        '3)発時間
        '4)休憩
        '5)このデータを使用するか
        '6)秒数の差
        '7)緯度
        '8)経度
        '9)高度

        'gpx作成
        'XmlDocumentで作成
        strLine = "<?xml version=""1.0"" encoding=""UTF-8""?><gpx version=""1.1"" creator=""Poor ProTrainer - http://gpxtools.example"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns=""http://www.topografix.com/GPX/1/1"" xsi:schemaLocation=""http://www.topografix.com/GPX/1/1 http://www.topografix.com/GPX/1/1/gpx.xsd""><trk><name>"
        If strNote = "" Then
            strLine = strLine & pdStartDate.ToString("yyyy-MM-dd HH:mm:ss")
        Else
            ' The name is parsed as XML by LoadXml, so Escape turns characters such as & and < in
            ' the note into entities.
            strLine = strLine & pdStartDate.ToString("yyyy-MM-dd ") & System.Security.SecurityElement.Escape(strNote)
        End If
        strLine = strLine & "</name><trkseg></trkseg></trk></gpx>"

        xdoc = New XmlDocument

        xdoc.LoadXml(strLine)

        xeRoot = xdoc.DocumentElement
        ' Elements are located by position: trk is the root's first child, and trkseg follows
        ' trk's name element.
        xeTrack = xeRoot.FirstChild
        xeTrackSegment = xeTrack.FirstChild.NextSibling

        ' tbRmod first serves as the lowest lap index not yet matched to a point. After the track
        ' walk it is reused as the last table row.
        tbRmod = 0
        ReDim inLat(cntLap)
        ReDim inLon(cntLap)
        cntLapW1 = 0
        ReDim inAltitude(cntLap)

        Dim nodeTrack As XmlElement
        Dim nodeSegment As XmlElement
        Dim nodePoint As XmlElement
        Dim nodeTmp As XmlElement
        nodeTrack = nodeMain.NextSibling
        nodeSegment = nodeTrack.FirstChild
        ' The first point of the first segment gives the time used to align lap 0.
        nodePoint = nodeSegment.FirstChild
        nodeTmp = nodePoint.FirstChild
        st = nodeTmp.FirstChild.Value.IndexOf("T")
        en = nodeTmp.FirstChild.Value.IndexOf("Z")
        pdPointDate = CDate(nodeTmp.FirstChild.Value.Substring(0, st) & " " & nodeTmp.FirstChild.Value.Substring(st + 1, en - st - 1))
        'hrmとgpxの開始が分ずれている場合
        If diLapDateW(0) <> pdPointDate Then
            ' Only lap 0 moves to the first point. The other laps keep start plus offset.
            diLapDateW(0) = pdPointDate
            TextBox1.Text = TextBox1.Text & "Change LapDate(0):" & diLapDateW(0) & vbCrLf
        End If
        ' This is the first sample row, taken as the sample at pdStartDate.
        srLine = srHrm.ReadLine()
        srLineNo = srLineNo + 1
        '秒を同期させる
        dtHrmDate = pdStartDate   '開始基準
        ' intHrmRow is the 1-based row number passed to chgAltitude, matching the row count in
        ' subHrmSearch.
        intHrmRow = 1
        'トラックポイント一覧をサーチ
        Do Until IsNothing(nodePoint) = True
            ' Lets the window repaint while a long track is processed.
            Application.DoEvents()
            'ポイント時刻
            nodeTmp = nodePoint.FirstChild
            st = nodeTmp.FirstChild.Value.IndexOf("T")
            en = nodeTmp.FirstChild.Value.IndexOf("Z")
            pdPointDate = CDate(nodeTmp.FirstChild.Value.Substring(0, st) & " " & nodeTmp.FirstChild.Value.Substring(st + 1, en - st - 1))
            strLatW = nodePoint.GetAttribute("lat")
            strLonW = nodePoint.GetAttribute("lon")

            'ノード追加
            'trk
            childPoint = xdoc.CreateElement("trkpt", xeRoot.NamespaceURI)
            childPoint.SetAttribute("lat", strLatW)
            childPoint.SetAttribute("lon", strLonW)
            xeTrackSegment.AppendChild(childPoint)
            childPoint.RemoveAttribute("xmlns")
            ' Points are only appended at the end, so stepping from the segment's first child by
            ' one sibling per point always lands on the point just added.
            If cntLapW1 = 0 Then
                elsTrack = xeTrackSegment.FirstChild
            Else
                elsTrack = elsTrack.NextSibling
            End If
            cntLapW1 = cntLapW1 + 1

            'GPXのポイント時刻まで、HRMデータのサーチ対象を動かす
            Do While pdPointDate > dtHrmDate
                dtHrmDate = dtHrmDate.AddSeconds(nmbInterval)
                srLine = srHrm.ReadLine()
                srLineNo = srLineNo + 1
                intHrmRow = intHrmRow + 1
            Loop
            '最後に来たときに、スキップ対象に
            If IsNothing(srLine) = True Then
                TextBox1.Text = TextBox1.Text & "srLineNo:" & srLineNo & vbCrLf
            Else
                strAltitudeW = srLine.Substring(srLine.LastIndexOf(vbTab) + 1)
                ' Heart rate is the first tab field of the row, and altitude is the last.
                strHeartRateW = srLine.Substring(0, srLine.IndexOf(vbTab))
                If CheckBox5.Checked = True Then
                    strAltitudeW = chgAltitude(strAltitudeW, intHrmRow)
                End If
            End If
            '高度を追加
            xtAltitude = xdoc.CreateTextNode(strAltitudeW)
            xeTmp = xdoc.CreateElement("ele", xeRoot.NamespaceURI)
            ' Children are reached by counting siblings from FirstChild, so the order ele, time,
            ' extensions must stay as it is.
            elsTrack.AppendChild(xeTmp)
            elsTrack.FirstChild.AppendChild(xtAltitude)
            '時間を記録する
            '設定値分戻す
            xtTime = xdoc.CreateTextNode(pdPointDate.AddHours(cgTimeZone).ToString("yyyy-MM-ddTHH:mm:ssZ"))
            xeTime = xdoc.CreateElement("time", xeRoot.NamespaceURI)
            elsTrack.AppendChild(xeTime)
            elsTrack.FirstChild.NextSibling.AppendChild(xtTime)
            'extensions
            xeTmp = xdoc.CreateElement("extensions", xeRoot.NamespaceURI)
            elsTrack.AppendChild(xeTmp)
            childExtensions = elsTrack.FirstChild.NextSibling.NextSibling
            xt = xdoc.CreateTextNode(strHeartRateW)
            ' Heart rate goes in an aux1 element in its own namespace inside extensions.
            xeTmp = xdoc.CreateElement("kashmir3d", "aux1", "dummy")
            childExtensions.AppendChild(xeTmp)
            childExtensions.FirstChild.AppendChild(xt)

            ' Each point is compared with the laps from tbRmod upward. A lap whose time equals the
            ' point's takes this point. A lap already in the past takes the previous point, or
            ' this one when there is none. For example, with points at 10:29:58 and 10:30:03 and a
            ' lap at 10:30:00, the lap gets the 10:29:58 position.
            For intMod = tbRmod To cntLap
                dtTmp1 = diLapDateW(intMod).Subtract(pdPointDate)
                If dtTmp1.TotalSeconds = 0 Then
                    inLat(intMod) = strLatW
                    inLon(intMod) = strLonW
                    inAltitude(intMod) = strAltitudeW
                    TextBox1.Text = TextBox1.Text & "found:" & pdPointDate & " lat:" & strLatW & " lon:" & strLonW & " altitude:" & inAltitude(intMod) & " srLineNo:" & srLineNo & vbCrLf
                    tbRmod = tbRmod + 1
                End If

                If dtTmp1.TotalSeconds < 0 Then
                    If IsNothing(strLat1) Or IsNothing(strLon1) Or IsNothing(strAltitude1) Then
                        inLat(intMod) = strLatW
                        inLon(intMod) = strLonW
                        inAltitude(intMod) = strAltitudeW
                    Else
                        inLat(intMod) = strLat1
                        inLon(intMod) = strLon1
                        inAltitude(intMod) = strAltitude1
                    End If
                    TextBox1.Text = TextBox1.Text & "found:" & sPointDate1 & " lat:" & strLat1 & " lon:" & strLon1 & " altitude:" & strAltitude1 & " srLineNo:" & srLineNo & vbCrLf
                    tbRmod = tbRmod + 1
                End If
                ' These are overwritten inside the For loop. So only the first lap tested for a
                ' point sees the previous point's values, and later laps in the same pass see this
                ' point's.
                strLon1 = strLonW
                strLat1 = strLatW
                strAltitude1 = strAltitudeW
                sPointDate1 = pdPointDate
            Next
            nodePoint = nodePoint.NextSibling
        Loop

        srHrm.Close()

        '開始と終了はかならずgpxに存在する。
        For intMod = 0 To cntLap
            ' Laps that no point reached, such as laps after the last point, take the last point's
            ' position and altitude.
            If IsNothing(inLat(intMod)) Then
                inLat(intMod) = strLatW
                inLon(intMod) = strLonW
                inAltitude(intMod) = strAltitudeW
            End If
        Next

        '---gpxファイルから情報を取得する処理終わり

        '---gpx出力
        ReDim tbR(cntLap, 10)
        ReDim diLapDateW1(cntLap)
        ' With CheckBox6, every lap including rests gets a row. Otherwise only normal laps do, and
        ' tbRmod becomes the last row index in either case.
        If CheckBox6.Checked = True Then
            tbRmod = cntLap
        Else
            tbRmod = cntLapSearch
        End If
        ' cntLapR is reused here as the next free row.
        cntLapR = 0

        For intMod = 0 To cntLap
            If CheckBox6.Checked = True Then
                tbR(intMod, 0) = intMod
                tbR(intMod, 1) = strLapNote(intMod)
                tbR(intMod, 2) = diLapDateW(intMod).ToString("yyyy-MM-dd HH:mm:ss")
                tbR(intMod, 3) = ""
                tbR(intMod, 4) = ""
                tbR(intMod, 5) = True
                If intMod = 0 Then
                    tbR(intMod, 6) = 0
                Else
                    ' Column 6 holds the seconds since the previous lap. Laps at 10:00:00 and
                    ' 10:12:30 give 750.
                    tbR(intMod, 6) = diLapDateW(intMod).Subtract(diLapDateW(intMod - 1)).TotalSeconds
                End If
                tbR(intMod, 7) = inLat(intMod)
                tbR(intMod, 8) = inLon(intMod)
                tbR(intMod, 9) = inAltitude(intMod)
                diLapDateW1(intMod) = diLapDateW(intMod)

            Else
                ' lpNote(0) is False, so row 0 is always the start.
                If lpNote(intMod) = False Then
                    tbR(cntLapR, 0) = cntLapR
                    tbR(cntLapR, 1) = strLapNote(intMod)
                    tbR(cntLapR, 2) = diLapDateW(intMod).ToString("yyyy-MM-dd HH:mm:ss")
                    tbR(cntLapR, 3) = ""
                    tbR(cntLapR, 4) = ""
                    tbR(cntLapR, 5) = True
                    If intMod = 0 Then
                        tbR(cntLapR, 6) = 0
                    Else
                        ' Rests are skipped here, so a normal lap's duration runs from the
                        ' previous kept row and includes the rest in between.
                        tbR(cntLapR, 6) = diLapDateW(intMod).Subtract(diLapDateW1(cntLapR - 1)).TotalSeconds
                    End If
                    tbR(cntLapR, 7) = inLat(intMod)
                    tbR(cntLapR, 8) = inLon(intMod)
                    tbR(cntLapR, 9) = inAltitude(intMod)
                    diLapDateW1(cntLapR) = diLapDateW(intMod)
                    cntLapR = cntLapR + 1
                End If
            End If
        Next

        ' A row is folded into the one before it when it ended within TextBox4 minutes and its
        ' latitude and longitude each differ by at most TextBox3 degrees. With the defaults of 30
        ' and 0.0003, a row 900 s after the previous one and 0.0001 away on each axis qualifies.
        ' Rows are compared with their predecessor even when that row was folded itself.
        If CheckBox4.Checked = True Then
            '休憩を比較
            ' 時間、緯度、経度が定数以下なら休憩と判定する。
            For intMod = 1 To tbRmod

                bTime = False
                bLatitude = False
                bLongitude = False
                dblTmp = CDbl(tbR(intMod, 6))
                ' Double.Parse uses the current culture and throws on text it cannot read.
                If dblTmp <= Double.Parse(TextBox4.Text) * 60 Then
                    bTime = True
                End If
                dblDiff = Math.Abs(Double.Parse(CStr(tbR(intMod - 1, 7))) - Double.Parse(CStr(tbR(intMod, 7))))
                If dblDiff <= Double.Parse(TextBox3.Text) Then
                    bLatitude = True
                End If
                dblDiff = Math.Abs(Double.Parse(CStr(tbR(intMod - 1, 8))) - Double.Parse(CStr(tbR(intMod, 8))))
                If dblDiff <= Double.Parse(TextBox3.Text) Then
                    bLongitude = True
                End If
                If bTime = True And bLatitude = True And bLongitude = True Then
                    'trueなデータは使用しないにして、休憩前の行の発時間に次の行の着時間を入れる
                    tbR(intMod, 5) = False
                    tbR(intMod - 1, 3) = tbR(intMod, 2)
                    ' The folded row's arrival time becomes the previous row's departure, and its
                    ' duration becomes that row's rest time as hh:mm:ss. For example, 3725 s gives
                    ' 01:02:05.
                    intTime0 = Int(dblTmp / 60 / 60)
                    intTime1 = Int((dblTmp - (intTime0 * 60 * 60)) / 60)
                    intTime2 = CInt(dblTmp - (intTime0 * 60 * 60) - (intTime1 * 60))
                    strTime0 = intTime0.ToString("00") & ":" & intTime1.ToString("00") & ":" & intTime2.ToString("00")
                    tbR(intMod - 1, 4) = strTime0
                End If
            Next
        End If

        '---to csv
        strFileName2 = strPath & pdStartDate.ToString("yyyyMMdd_HHmmss") & ".csv"
        '保存
        If iClick = 2 Then
            Dim saWriter As StreamWriter
            ' The CSV goes into the diary file's folder, named after the start time and written in
            ' Shift_JIS, replacing any file with that name.
            saWriter = New StreamWriter(strFileName2, False, System.Text.Encoding.GetEncoding("shift_jis"))
            saWriter.WriteLine("No,名称,着時間,発時間,休憩時間,区間タイム")
            ' Rows kept after the rest merge are renumbered from 1, so the start row is numbered
            ' 1.
            cntLapR = 1
            For intMod = 0 To tbRmod
                If tbR(intMod, 5) = True Then
                    dblTmp = CDbl(tbR(intMod, 6))
                    intTime0 = Int(dblTmp / 60 / 60)
                    intTime1 = Int((dblTmp - (intTime0 * 60 * 60)) / 60)
                    intTime2 = CInt(dblTmp - (intTime0 * 60 * 60) - (intTime1 * 60))
                    strTime0 = intTime0.ToString("00") & ":" & intTime1.ToString("00") & ":" & intTime2.ToString("00")
                    ' The name is quoted with embedded quotes doubled. The other fields are
                    ' written as they are.
                    saWriter.WriteLine("{0},""{1}"",{2},{3},{4},{5}", cntLapR, CStr(tbR(intMod, 1)).Replace("""", """"""), tbR(intMod, 2), tbR(intMod, 3), tbR(intMod, 4), strTime0)
                    cntLapR = cntLapR + 1
                End If
            Next
            saWriter.Close()
            strRes = "csvファイルを作成しました。" & vbCrLf & strFileName2
            TextBox1.Text = TextBox1.Text & strRes & vbCrLf
            MsgBox(strRes)
        End If


        ' One waypoint is appended after trk for each kept row, with ele, time and name in that
        ' order.
        If CheckBox2.Checked = True Then
            'ラップ情報をウェイポイントとして出力
            For intMod = 0 To tbRmod
                If tbR(intMod, 5) = True Then
                    xe0 = xdoc.CreateElement("wpt", xeRoot.NamespaceURI)
                    xe0.SetAttribute("lat", CStr(tbR(intMod, 7)))
                    xe0.SetAttribute("lon", CStr(tbR(intMod, 8)))
                    xeRoot.AppendChild(xe0)
                    ' Row 0 is always kept, and its wpt is the root's second child after trk. Each
                    ' later wpt is the next sibling of the previous one because they are appended
                    ' in order.
                    If intMod = 0 Then
                        xe1 = xeRoot.FirstChild.NextSibling
                    Else
                        xe1 = xe1.NextSibling
                    End If
                    '高度
                    xt = xdoc.CreateTextNode(CStr(tbR(intMod, 9)))
                    xeTmp = xdoc.CreateElement("ele", xeRoot.NamespaceURI)
                    xe1.AppendChild(xeTmp)
                    xe1.FirstChild.AppendChild(xt)
                    '時間
                    xt = xdoc.CreateTextNode(diLapDateW1(intMod).AddHours(cgTimeZone).ToString("yyyy-MM-ddTHH:mm:ssZ"))
                    xeTime = xdoc.CreateElement("time", xeRoot.NamespaceURI)
                    xe1.AppendChild(xeTime)
                    xe1.FirstChild.NextSibling.AppendChild(xt)
                    If CheckBox3.Checked = True Then
                        xt = xdoc.CreateTextNode(CStr(tbR(intMod, 1)))
                    Else
                        ' The index name is the table row, so folded rows leave gaps such as 0, 1,
                        ' 3.
                        xt = xdoc.CreateTextNode(intMod.ToString)
                    End If
                    'name
                    xeTmp = xdoc.CreateElement("name", xeRoot.NamespaceURI)
                    xe1.AppendChild(xeTmp)
                    xe1.FirstChild.NextSibling.NextSibling.AppendChild(xt)
                End If
            Next
        End If

        strFileName2 = strPath & pdStartDate.ToString("yyyyMMdd_HHmmss") & ".gpx"
        ' The gpx shares the CSV's base name. A save failure is reported in the log and a message
        ' box rather than thrown.
        If iClick = 1 Then
            Try
                xdoc.Save(strFileName2)
                strRes = "gpxファイルを作成しました。" & vbCrLf & strFileName2
            Catch ex As Exception
                strRes = "gpxファイルの作成に失敗しました。" & vbCrLf & strFileName2
            End Try
            TextBox1.Text = TextBox1.Text & strRes & vbCrLf
            MsgBox(strRes)
        End If
    End Sub

    ''' <summary>
    ''' Restores the settings saved by Form1_Closed. A value only replaces the control's state when
    ''' it is present, so a first run keeps the designer states and the defaults below.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox2.Text = ""
        TextBox1.Text = ""
        Dim regKey As RegistryKey

        regKey = Registry.CurrentUser
        regKey = regKey.OpenSubKey("software\PoorProTrainer")

        ' Defaults for TextBox3 and TextBox4; stored text3 and text4 replace them below.
        TextBox3.Text = "0.0003"
        TextBox4.Text = "30"
        If IsNothing(regKey) = False Then
            ' A missing value comes back as Nothing, which compares equal to "" here, so an empty
            ' or missing Path is skipped.
            If regKey.GetValue("Path") <> "" Then
                OpenFileDialog1.InitialDirectory = regKey.GetValue("Path")
            End If
            If IsNothing(regKey.GetValue("check1")) = False Then
                ' SetValue stored the Boolean as the string True or False, and VB converts it back
                ' on assignment.
                CheckBox1.Checked = regKey.GetValue("check1")
            End If
            If IsNothing(regKey.GetValue("check2")) = False Then
                CheckBox2.Checked = regKey.GetValue("check2")
            End If
            If IsNothing(regKey.GetValue("check3")) = False Then
                CheckBox3.Checked = regKey.GetValue("check3")
            End If
            If IsNothing(regKey.GetValue("check4")) = False Then
                CheckBox4.Checked = regKey.GetValue("check4")
            End If

            If IsNothing(regKey.GetValue("check6")) = False Then
                CheckBox6.Checked = regKey.GetValue("check6")
            End If
            If IsNothing(regKey.GetValue("text3")) = False Then
                TextBox3.Text = regKey.GetValue("text3")
            End If
            If IsNothing(regKey.GetValue("text4")) = False Then
                TextBox4.Text = regKey.GetValue("text4")
            End If
        End If

        ' CheckBox5 is not saved, so it starts in its designer state. This call makes the spinners
        ' match it.
        CheckBox5_Enable()
    End Sub

    ''' <summary>
    ''' Saves the settings. Path is written only when TextBox2 names an existing file; otherwise the
    ''' earlier stored Path stays.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Dim regKey As RegistryKey

        regKey = Registry.CurrentUser
        regKey = regKey.CreateSubKey("software\PoorProTrainer")

        If System.IO.File.Exists(TextBox2.Text) Then
            strPath = System.IO.Path.GetDirectoryName(TextBox2.Text) & "\"
            regKey.SetValue("Path", strPath)
        End If

        regKey.SetValue("check1", CheckBox1.Checked)
        regKey.SetValue("check2", CheckBox2.Checked)
        regKey.SetValue("check3", CheckBox3.Checked)
        regKey.SetValue("check4", CheckBox4.Checked)
        regKey.SetValue("check6", CheckBox6.Checked)
        regKey.SetValue("text3", TextBox3.Text)
        regKey.SetValue("text4", TextBox4.Text)
        regKey.Close()

    End Sub

    ''' <summary>
    ''' Loads a diary file. A DayInfo header gives the date (yyyyMMdd) as the first field two lines
    ''' below it. An ExerciseInfo header gives a start offset in seconds from the field between the
    ''' last two tabs two lines below, a note 24 lines after that, and then the hrm and gpx file
    ''' names. Only exercises with both files are listed.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strDaySearch As String
        Dim i As Integer
        Dim intIndex As Integer
        ' Cancelling the dialog keeps whatever path TextBox2 already holds.
        If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            TextBox2.Text = OpenFileDialog1.FileName
        End If

        If File.Exists(TextBox2.Text) = False Then
            TextBox1.Text = TextBox1.Text & "pddファイルが存在しません。" & vbCrLf
            Exit Sub
        End If
        strPath = System.IO.Path.GetDirectoryName(TextBox2.Text) & "\"
        intIndex = 0
        Dim sr As StreamReader
        sr = New StreamReader(TextBox2.Text, System.Text.Encoding.Default)
        Dim bNext As Boolean, strTmp As String

        bNext = True
        ListBox1.Items.Clear()
        TextBox1.Text = ""

        'データを読み込む
        Dim intHrmC As Integer
        Dim intHrmLC As Integer
        Dim intHrmRC As Integer


        Do While sr.Peek <> -1 '  End Of File

            ' When bNext is False, the last line read is processed again instead of reading a new
            ' one. This matters when the file search stopped on the next ExerciseInfo header.
            If bNext = True Then
                strTmp = sr.ReadLine()
            Else
                bNext = True
            End If

            ' The section name must start at the second character, as in a bracketed header line.
            If strTmp.IndexOf("DayInfo") = 1 Then
                strTmp = sr.ReadLine()
                strTmp = sr.ReadLine()
                strDaySearch = strTmp.Substring(0, strTmp.IndexOf(vbTab))
            End If

            If strTmp.IndexOf("ExerciseInfo") = 1 Then
                bNext = False
                intHrmC = 0 'hrmファイル用カウンタ
                TextBox1.Text = TextBox1.Text & "found " & strTmp & vbCrLf
                strTmp = sr.ReadLine()
                strTmp = sr.ReadLine()
                intHrmRC = strTmp.LastIndexOf(vbTab)
                intHrmLC = strTmp.LastIndexOf(vbTab, intHrmRC - 1)
                Dim wd1 As DateTime = DateSerial(CInt(strDaySearch.Substring(0, 4)), CInt(strDaySearch.Substring(4, 2)), CInt(strDaySearch.Substring(6, 2)))
                ' The offset is the field between the last two tabs. A value of 37800 seconds puts
                ' the exercise at 10:30:00 on the day.
                wd1 = wd1.AddSeconds(CInt(strTmp.Substring(intHrmLC + 1, intHrmRC - intHrmLC - 1)))

                For i = 0 To 23
                    strTmp = sr.ReadLine()
                Next

                'ノート情報を読み込む
                strNote = strTmp
                TextBox1.Text = TextBox1.Text & "strNote:" & strNote & vbCrLf

                Do While sr.Peek <> -1
                    strTmp = sr.ReadLine()

                    ' The "=" comparison here is case-sensitive, so names ending in .HRM are not
                    ' recognised.
                    If Path.GetExtension(strTmp) = ".hrm" Then
                        strFile(intIndex, 0) = strPath & strTmp
                        intHrmC = intHrmC + 1
                        TextBox1.Text = TextBox1.Text & "hrm file:" & strFile(intIndex, 0) & vbCrLf
                    End If
                    If Path.GetExtension(strTmp) = ".gpx" Then
                        strFile(intIndex, 1) = strPath & strTmp
                        intHrmC = intHrmC + 10
                        TextBox1.Text = TextBox1.Text & "gpx file:" & strFile(intIndex, 1) & vbCrLf
                        Exit Do 'この後、ルーチンがあるわけではないので、とりあえず抜ける
                    End If
                    '次のエクササイズに行ってしまったら
                    If strTmp.IndexOf("ExerciseInfo") = 1 Then
                        TextBox1.Text = TextBox1.Text & "hrmファイルとgpxファイル検索中次のエクササイズに行きました。" & vbCrLf

                        bNext = False
                        Exit Do
                    End If
                Loop

                ' intHrmC adds 1 for an hrm and 10 for a gpx, so 11 means one of each was found.
                ' An exercise that is dropped leaves its strFile row to be overwritten by the next
                ' one.
                If intHrmC = 11 Then

                    ListBox1.Items.Add(strNote & wd1.ToString(" yyyy/MM/dd ") & wd1.ToString("HH:mm:ss"))
                    strFile(intIndex, 2) = strNote
                    ' intIndex advances only for listed exercises, so strFile row i always matches
                    ' ListBox1 item i.
                    intIndex = intIndex + 1
                End If
            End If
        Loop

        sr.Close()

        If ListBox1.Items.Count < 1 Then
            MsgBox("このPolar Diary Data(PDD)ファイルには、有効なエクササイズがありません")
            Exit Sub
        End If

        ' Selecting the first item runs subHrmSearch for it.
        ListBox1.SelectedIndex = 0

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Saves the GPX file.
        genFile(1)

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' Saves the CSV file.
        genFile(2)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If TextBox2.Text = "" Then
            MsgBox("パスが指定されていません")
            Exit Sub
        End If
        ' The path is quoted so that Explorer selects a file whose name contains spaces.
        System.Diagnostics.Process.Start("EXPLORER.EXE", "/select,""" & TextBox2.Text & """")
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        subHrmSearch()
    End Sub

    Private Sub CheckBox5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        CheckBox5_Enable()
    End Sub

    ''' <summary>
    ''' The spinners are editable only while CheckBox5 is on, because genFile calls chgAltitude only
    ''' then.
    ''' </summary>
    Private Sub CheckBox5_Enable()
        If CheckBox5.Checked = True Then
            NumericUpDown1.Enabled = True
            NumericUpDown2.Enabled = True
            NumericUpDown3.Enabled = True
        Else
            NumericUpDown1.Enabled = False
            NumericUpDown2.Enabled = False
            NumericUpDown3.Enabled = False
        End If
    End Sub
End Class
