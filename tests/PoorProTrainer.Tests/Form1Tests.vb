''' <summary>
''' Drives Form1 through its buttons, list and check boxes, on a diary with four exercises written to a
''' temporary folder: Hike (a.hrm, a.gpx), NoGpx (no gpx, not listed), Summit (c.hrm, whose last row is
''' the highest; no c.gpx) and Lost (files missing). Hike has laps at 10 s (Bridge), 20.4 s (flagged,
''' no note, stopped where Bridge was) and 29.6 s (no note).
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own random temporary folder, and Dispose deletes it recursively,
    ''' so files written by one test never reach another.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly pdd As String = Path.Combine(dir, "d.pdd")
    ''' <summary>
    ''' The third line carries the diary date 20090101, which the list shows as 2009/01/01 and the
    ''' output files use in their names.
    ''' </summary>
    Private ReadOnly dayInfo As String() = {"[DayInfo]", "100", "20090101" & vbTab & "1"}
    Private form As Form1

    Public Sub New()
        Directory.CreateDirectory(dir)
        Dim diary As New List(Of String)(dayInfo)
        ' The first argument is seconds after midnight: 30600 s is 08:30:00, 50000 s is 13:53:20
        ' and 60000 s is 16:40:00, the times the exercise list is expected to show.
        diary.AddRange(Exercise(30600, "Hike", "a.hrm", "a.gpx"))
        diary.AddRange(Exercise(40000, "NoGpx", "b.hrm"))
        diary.AddRange(Exercise(50000, "Summit", "c.hrm", "c.gpx"))
        diary.AddRange(Exercise(60000, "Lost", "x.hrm", "x.gpx"))
        File.WriteAllLines(pdd, diary)

        ' With Interval=1, HRData row t pairs with gpx point t, both one second apart.
        Dim hrm As New List(Of String) From {"[Params]", "Interval=1", "[IntTimes]"}
        For Each lap In {"00:00:10.0", "00:00:20.4", "00:00:29.6"}
            ' Each lap adds five lines; the last field of the fifth line is 1 only for the 20.4 s
            ' lap, which gives the flagged lap.
            hrm.AddRange({lap & vbTab & "100", "0", "0", "0", "0" & vbTab & If(lap.EndsWith(".4"), "1", "0")})
        Next
        ' Lap 1 gets the note Bridge, while laps 2 and 3 get empty notes.
        hrm.AddRange({"", "[IntNotes]", "1" & vbTab & "Bridge", "2" & vbTab, "3" & vbTab, "", "[HRData]"})
        Dim gpx As New List(Of String) From {"<gpx xmlns=""http://www.topografix.com/GPX/1/0""><time>2009-01-01T08:30:00Z</time><trk><trkseg>"}
        For t = 0 To 39
            ' The third column rises 10 per second from 100 to 300 at t=20, then falls 5 per
            ' second to 300-5*19=205 at t=39, so start, peak and end are 100, 300 and 205. The
            ' first column, 100+t, reappears as the third child of each trackpoint.
            hrm.Add((100 + t) & vbTab & "0" & vbTab & If(t <= 20, 100 + 10 * t, 300 - 5 * (t - 20)))
            ' The position advances one step per second up to t=10, holds still until t=20 (the
            ' rest at Bridge), then advances again. At t=30 that is 10+10=20 steps, or lat
            ' 35.0020.
            Dim moved = Math.Min(t, 10) + Math.Max(t - 20, 0)
            gpx.Add(String.Format("<trkpt lat=""{0:0.0000}"" lon=""{1:0.0000}""><time>2009-01-01T08:30:{2:00}Z</time></trkpt>", 35 + moved / 10000, 139 + moved / 10000, t))
        Next
        gpx.Add("</trkseg></trk></gpx>")
        File.WriteAllLines(Path.Combine(dir, "a.hrm"), hrm)
        File.WriteAllLines(Path.Combine(dir, "a.gpx"), gpx)
        ' Summit's altitudes are 10, 30 and 40, so the peak is also the last row.
        File.WriteAllLines(Path.Combine(dir, "c.hrm"), {"[HRData]", "1" & vbTab & "10", "1" & vbTab & "30", "1" & vbTab & "40"})
        ' Removes stored settings so each test starts from the defaults; False means a missing key
        ' is not an error.
        Registry.CurrentUser.DeleteSubKeyTree("software\PoorProTrainer", False)
    End Sub

    ''' <summary>
    ''' Builds an [ExerciseInfo] block whose third line carries the start time in seconds. The note
    ''' and then the file names follow 23 lines of zeros.
    ''' </summary>
    Private Shared Function Exercise(seconds As Integer, note As String, ParamArray files As String()) As String()
        Dim lines As New List(Of String) From {"[ExerciseInfo]", "101", "0" & vbTab & seconds & vbTab & "0"}
        lines.AddRange(Enumerable.Repeat("0", 23))
        lines.Add(note)
        lines.AddRange(files)
        Return lines.ToArray()
    End Function

    Private Sub Start()
        ' Closing the previous form first is when the settings test expects its values to be
        ' stored.
        form?.Close()
        form = New Form1()
        form.Show()
        ' Lets the form finish loading before the test reads its controls.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks the button and answers each modal dialog that opens: the file dialog takes the given file
    ''' name and Open, or is closed when none is given; message boxes are closed. Returns the last message.
    ''' </summary>
    Private Function Answer(button As Button, Optional typed As String = Nothing) As String
        Dim message As String = Nothing
        Dim answered As Form = Nothing
        ' PerformClick blocks while a modal dialog runs, and the dialog's message loop still
        ' raises this timer's Tick, so the handler can answer from inside it.
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick,
                Sub()
                    ' Skipping the form already answered keeps a closing dialog that still sits in
                    ' OpenForms from being handled twice.
                    Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f IsNot answered)
                    If dialog Is Nothing Then Return
                    answered = dialog
                    ' A form with a private msgbox_text field is taken as a message box; any other
                    ' modal is taken as the file dialog.
                    Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text Is Nothing AndAlso typed IsNot Nothing Then
                        dialog.ActiveControl.Text = typed
                        dialog.AcceptButton.PerformClick()
                    Else
                        ' A file dialog with no typed name is simply closed, leaving message
                        ' Nothing.
                        message = text?.GetValue(dialog)
                        dialog.Close()
                    End If
                End Sub
            timer.Start()
            button.PerformClick()
        End Using
        Return message
    End Function

    ''' <summary>Starts the program and opens the diary with 参照.</summary>
    Private Sub Opened()
        Start()
        Answer(form.Button1, pdd)
    End Sub

    ''' <summary>Makes the GPX (GPXファイル作成) and returns its document.</summary>
    Private Function MakeGpx() As XmlDocument
        ' The output is named from the exercise start, 20090101_083000, so repeated calls
        ' overwrite the same file.
        Assert.StartsWith("gpxファイルを作成しました。", Answer(form.Button2))
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(dir, "20090101_083000.gpx"))
        Return doc
    End Function

    ''' <summary>Selects by a path whose prefix g stands for the namespace of the document's root.</summary>
    Private Shared Function Nodes(doc As XmlDocument, xpath As String) As XmlNodeList
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ' Taking the namespace from the root lets the same XPath work whatever GPX namespace the
        ' program writes.
        ns.AddNamespace("g", doc.DocumentElement.NamespaceURI)
        Return doc.SelectNodes(xpath, ns)
    End Function

    Private Shared Function Names(doc As XmlDocument) As String()
        Return Nodes(doc, "//g:wpt/g:name").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray()
    End Function

    <Fact>
    Public Sub SettingsHaveDefaultsAndAreStoredOnClose()
        Start()
        Assert.Equal({"0.0003", "30"}, {form.TextBox3.Text, form.TextBox4.Text})
        ' Opening the diary also sets the stored initial directory that is checked at the end.
        Answer(form.Button1, pdd)
        For Each box In {form.CheckBox1, form.CheckBox2, form.CheckBox3, form.CheckBox4, form.CheckBox6}
            box.Checked = False
        Next
        form.TextBox3.Text = "0.001"
        form.TextBox4.Text = "15"
        form.Button3.PerformClick()
        Start()
        Assert.False(form.CheckBox1.Checked Or form.CheckBox2.Checked Or form.CheckBox3.Checked Or form.CheckBox4.Checked Or form.CheckBox6.Checked)
        Assert.Equal({"0.001", "15"}, {form.TextBox3.Text, form.TextBox4.Text})
        Assert.Equal(dir & "\", form.OpenFileDialog1.InitialDirectory)
    End Sub

    <Fact>
    Public Sub ReadDiaryListsExercisesWithHrmAndGpx()
        Opened()
        ' NoGpx is absent because it has no gpx file name; Lost is listed even though its files
        ' are missing.
        Assert.Equal({"Hike 2009/01/01 08:30:00", "Summit 2009/01/01 13:53:20", "Lost 2009/01/01 16:40:00"}, form.ListBox1.Items.Cast(Of String))
        Assert.Equal(0, form.ListBox1.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ReadDiaryErrors()
        Start()
        ' The file dialog is closed without a name, so no file is read.
        Answer(form.Button1)
        Assert.Contains("pddファイルが存在しません。", form.TextBox1.Text)

        ' The diary is rewritten with only the gpx-less exercise, leaving nothing valid to list.
        File.WriteAllLines(pdd, dayInfo.Concat(Exercise(40000, "NoGpx", "b.hrm")))
        Assert.Equal("このPolar Diary Data(PDD)ファイルには、有効なエクササイズがありません", Answer(form.Button1, pdd))
    End Sub

    <Fact>
    Public Sub SelectExerciseReadsAltitudes()
        Opened()
        ' These are the start, peak and end altitudes of a.hrm traced above.
        Assert.Equal({100D, 300D, 205D}, {form.NumericUpDown1.Value, form.NumericUpDown2.Value, form.NumericUpDown3.Value})
        Assert.Contains("最高点：300(m)", form.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub SelectExerciseRules()
        Opened()
        form.ListBox1.SelectedIndex = 1
        ' Summit's peak is its last row, so peak and end are both 40.
        Assert.Equal({10D, 40D, 40D}, {form.NumericUpDown1.Value, form.NumericUpDown2.Value, form.NumericUpDown3.Value})
        form.ListBox1.SelectedIndex = 2
        Assert.EndsWith("hrmファイルが存在しません。" & vbCrLf, form.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub MakeGpxWritesTrackAndLaps()
        Opened()
        Dim doc = MakeGpx()
        Dim points = Nodes(doc, "//g:trkpt")
        Assert.Equal(40, points.Count)
        ' Point 5 holds ele 100+10*5=150, the time 08:30:05 written nine hours earlier, and
        ' 100+5=105.
        Assert.Equal("150,2008-12-31T23:30:05Z,105", String.Join(",", points(5).ChildNodes.Cast(Of XmlNode).Select(Function(n) n.InnerText)))
        ' The flagged lap without a note gets no waypoint under the default check boxes.
        Assert.Equal({"Start", "Bridge", "2"}, Names(doc))
        Assert.Equal("2009-01-01 Hike", Nodes(doc, "/g:gpx/g:trk/g:name")(0).InnerText)
        ' Bridge sits where the track stood still, at 35+10/10000.
        Assert.Equal("35.0010", Nodes(doc, "//g:wpt")(1).Attributes("lat").Value)
    End Sub

    <Fact>
    Public Sub MakeGpxRules()
        Start()
        Module1.altitudeCount = 0 ' no exercise has been read yet, as at the program's first start
        ' With CheckBox5 checked and no altitudes read, making the GPX stops with a message.
        form.CheckBox5.Checked = True
        Assert.Equal("エクササイズが選択されていません", Answer(form.Button2))

        Opened()
        form.CheckBox4.Checked = False
        ' Unchecking CheckBox4 adds the flagged lap as A1.
        Assert.Equal({"Start", "Bridge", "A1", "2"}, Names(MakeGpx()))
        form.CheckBox1.Checked = False
        form.CheckBox3.Checked = False
        form.CheckBox6.Checked = False
        Dim doc = MakeGpx()
        ' With these boxes off, the waypoints are named by number instead.
        Assert.Equal({"0", "1", "2"}, Names(doc))
        ' The 29.6 s lap appears as 08:30:30 here, with no shift from the diary clock.
        Assert.Equal("2009-01-01T08:30:30Z", Nodes(doc, "//g:wpt/g:time")(2).InnerText)

        ' Index 1 is Summit (no c.gpx) and index 2 is Lost, since NoGpx is not listed. TextBox1 is
        ' compared whole, so each click replaces its text.
        form.ListBox1.SelectedIndex = 1
        form.Button2.PerformClick()
        Assert.Equal("gpxファイルが存在しません。" & vbCrLf, form.TextBox1.Text)
        form.ListBox1.SelectedIndex = 2
        form.Button2.PerformClick()
        Assert.Equal("hrmファイルが存在しません。" & vbCrLf, form.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub AltitudeCorrectionMapsStartPeakAndEnd()
        Opened()
        form.CheckBox5.Checked = True
        ' Start, peak and end map 100→120, 300→320 and 205→215, checked at rows 0, 20 and 39.
        form.NumericUpDown1.Value = 120
        form.NumericUpDown2.Value = 320
        form.NumericUpDown3.Value = 215
        Dim ele = Nodes(MakeGpx(), "//g:trkpt/g:ele")
        Assert.Equal({"120", "320", "215"}, {ele(0).InnerText, ele(20).InnerText, ele(39).InnerText})
    End Sub

    <Fact>
    Public Sub ItineraryFoldsRestIntoLapBefore()
        Opened()
        Assert.StartsWith("csvファイルを作成しました。", Answer(form.Button4))
        ' The rest from 10 s to 20.4 s folds into Bridge as arrival 08:30:10, departure 08:30:20
        ' and a 10 s rest. The flagged lap gets no row, and lap 3's section runs from 20 s to 30
        ' s.
        Assert.Equal({"No,名称,着時間,発時間,休憩時間,区間タイム",
                      "1,""Start"",2009-01-01 08:30:00,,,00:00:00",
                      "2,""Bridge"",2009-01-01 08:30:10,2009-01-01 08:30:20,00:00:10,00:00:10",
                      "3,""2"",2009-01-01 08:30:30,,,00:00:10"},
                     Encoding.GetEncoding("shift_jis").GetString(File.ReadAllBytes(Path.Combine(dir, "20090101_083000.csv"))).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub OpenInFileManager()
        Start()
        ' With no diary opened, the button reports that no path is set.
        Assert.Equal("パスが指定されていません", Answer(form.Button5))

        Dim called = Path.Combine(dir, "called")
        ' A shell script named EXPLORER.EXE, put first on PATH, records its first argument to the
        ' file called.
        File.WriteAllText(Path.Combine(dir, "EXPLORER.EXE"), "#!/bin/sh" & vbLf & "echo ""$1"" > '" & called & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "EXPLORER.EXE")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Opened()
        form.Button5.PerformClick()
        ' The process runs on its own, so the test waits up to 50×100 ms for the file to appear.
        For i = 1 To 50
            If File.Exists(called) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("/select," & pdd, File.ReadAllText(called).Trim())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form?.Close()
        ' Removes the temporary folder and every file the test wrote.
        Directory.Delete(dir, True)
    End Sub
End Class
