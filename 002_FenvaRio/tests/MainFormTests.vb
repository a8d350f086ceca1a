' the forms share one UI thread and the one sensor API
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's own MainForm, as a user would, against the sensors of a file of its own.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Each line describes one sensor; the tests show the first field shown as its COM port, the
    ''' second as its name, a third field of 0 for slow and 1 for fast sensors, the fourth as its
    ''' range in bar, two dates, then the pressure in bar and temperature in °C that it reads, so A1
    ''' reads 1.5 bar at 20 °C.
    ''' </summary>
    Private Const _sensors As String =
        "3, A1, 0, 2, 2019-04-12, 2024-01-15, 1.5, 20" & vbLf &
        "4, A2, 0, 10, 2020-08-03, 2024-06-20, 2.0, 25" & vbLf &
        "5, A3, 1, 5, 2021-02-25, 2025-03-11, 1.25, 30" & vbLf
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own temporary file, which
    ''' Dispose deletes.
    ''' </summary>
    Private ReadOnly _file As String = Path.GetTempFileName()
    Private _form As MainForm

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The closing test closes the form itself, so the form is closed here only if it still
        ' exists.
        If _form IsNot Nothing AndAlso Not _form.IsDisposed Then _form.Close()
        File.Delete(_file)
    End Sub

    ''' <summary>
    ''' Writes the file and points SENSORS_FILE at it before constructing the form, so the list the
    ''' form fills at start comes from these sensors.
    ''' </summary>
    Private Sub Open(ByVal sensors As String)
        File.WriteAllText(_file, sensors)
        Environment.SetEnvironmentVariable("SENSORS_FILE", _file)
        _form = New MainForm()
        _form.Show()
        ' Lets the pending load and paint messages run before any assertion reads the controls.
        Application.DoEvents()
    End Sub

    Private Function [Get](Of T As Control)(ByVal name As String) As T
        ' The search reaches nested containers, and Single throws on zero or several matches, so a
        ' misspelt control name fails the test.
        Return CType(_form.Controls.Find(name, True).Single(), T)
    End Function

    Private ReadOnly Property List As ListView
        Get
            Return [Get](Of ListView)("sensorsListView")
        End Get
    End Property

    Private ReadOnly Property Status As String
        Get
            Return [Get](Of Label)("statusLabel").Text
        End Get
    End Property

    Private Function Cell(ByVal row As Integer, ByVal column As Integer) As String
        ' Column 0 is the check box column and holds an empty string, as the start test shows.
        Return List.Items(row).SubItems(column).Text
    End Function

    Private Sub Choose(ByVal comboBox As String, ByVal index As Integer)
        [Get](Of ComboBox)(comboBox).SelectedIndex = index
    End Sub

    Private Sub Click(ByVal button As String)
        [Get](Of Button)(button).PerformClick()
    End Sub

    ' the API fills the rest of its 32-byte buffers with zeros, which the form keeps
    Private Shared Function Text(ByVal item As Object) As String
        Return item.ToString().TrimEnd(ChrW(0))
    End Function

    Private Function ReadingCount() As Integer
        ' Asserting the prefix first makes an unexpected status fail as an assertion rather than
        ' as a parse exception.
        Assert.StartsWith("Number of readings ", Status)
        Return Integer.Parse(Status.Substring("Number of readings ".Length))
    End Function

    ''' <summary>
    ''' Pumps messages instead of sleeping outright, so the form's timers and handlers keep running
    ''' on this same thread while the test waits.
    ''' </summary>
    Private Shared Sub Wait(ByVal milliseconds As Integer)
        Dim finish As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < finish
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ' Runs the action, closes the message box that it shows and returns its text (Nothing if none).
    Private Shared Function Message(ByVal action As Action) As String
        ' The message box is modal, so action only returns once the box closes; the timer ticks
        ' inside the box's own message loop, reads its text and closes it.
        Dim shown As String = Nothing
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub(sender, e)
                    ' Mono's message box is a form that keeps its text in a private field
                    Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                    ' Until the box is open the tick does nothing, and if action never shows one,
                    ' shown stays Nothing.
                    If box Is Nothing Then Return
                    shown = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                    box.Close()
                End Sub
            ' Disposing the timer at the end of the Using block stops it from ticking into later
            ' tests.
            timer.Start()
            action()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub StartShowsTheVersionUnitsSlowSensorsAndIntervals()
        Open(_sensors)

        ' The label must show the version of the assembly that holds API.
        Assert.Equal(GetType(API).Assembly.GetName().Version.ToString(), Text([Get](Of Label)("APIVersionValue").Text))
        Dim pressureUnits As String() = [Get](Of ComboBox)("pressureUnitsComboBox").Items.Cast(Of Object)().Select(AddressOf Text).ToArray()
        Assert.Equal(10, pressureUnits.Length)
        Assert.Equal({"bar", "mbar", "psi"}, pressureUnits.Take(3))
        Assert.Equal({"°C", "°F", "K"}, [Get](Of ComboBox)("temperatureUnitsComboBox").Items.Cast(Of Object)().Select(AddressOf Text))
        ' Only A1 and A2 are slow, so A3 is missing from the list.
        Assert.Equal(2, List.Items.Count)
        ' A1's first field 3 becomes COM3, its range 2 becomes 2 bar, and its dates are
        ' reformatted; the last three columns show dashes until readings arrive.
        Assert.Equal({"", "1", "COM3", "A1", "2 bar", "12 Apr 19 00:00", "15 Jan 24 00:00", "-", "-", "-"},
                     List.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) Text(s.Text)))
        ' The index column gives the sensor's position in the file, so A2 shows 2.
        Assert.Equal("2", Cell(1, 1))
        Assert.Equal(New Object() {0.5, 1.0, 1.5, 2.0, 2.5, 3.0}, [Get](Of ComboBox)("intervalComboBox").Items.Cast(Of Object)())
        Assert.False([Get](Of Label)("noSensorsLabel").Visible)
    End Sub

    <Fact>
    Public Sub FindSensorsFollowsTheSensorsFile()
        Open(_sensors)

        ' Find re-reads the file, so a single slow sensor with first field 7 gives one row on
        ' COM7.
        File.WriteAllText(_file, "7, B1, 0, 1, 2019-04-12, 2024-01-15, 0, 20" & vbLf)
        Click("findSensorsButton")
        Assert.Single(List.Items)
        Assert.Equal("COM7", Cell(0, 2))

        ' Only a fast sensor is left, so the slow list empties and the label appears.
        File.WriteAllText(_file, "5, A3, 1, 5, 2021-02-25, 2025-03-11, 1.25, 30" & vbLf)
        Click("findSensorsButton")
        Assert.Empty(List.Items)
        Assert.True([Get](Of Label)("noSensorsLabel").Visible)
        Assert.Equal("No slow sensors were detected", [Get](Of Label)("noSensorsLabel").Text)
        ' the label lies over the list
        Assert.True(_form.Controls.GetChildIndex([Get](Of Label)("noSensorsLabel")) < _form.Controls.GetChildIndex([Get](Of Panel)("panel1")))

        ' A first field this large makes detection fail with the code shown as (-1).
        File.WriteAllText(_file, "99999999999, B1, 0, 1, 2019-04-12, 2024-01-15, 0, 20" & vbLf)
        Assert.Equal("Unable to detect sensors (-1)", Message(Sub() Click("findSensorsButton")))

        File.Delete(_file)
        ' A missing file gives the same message.
        Assert.Equal("Unable to detect sensors (-1)", Message(Sub() Click("findSensorsButton")))
    End Sub

    <Fact>
    Public Sub FastListsTheFastSensorsAndIntervals()
        Open(_sensors)

        ' Index 1 selects the fast sensors, leaving only A3, the third line of the file.
        Choose("sensorTypeComboBox", 1)

        Assert.Single(List.Items)
        Assert.Equal("3", Cell(0, 1))
        Assert.Equal("COM5", Cell(0, 2))
        ' Fast sensors offer their own, much shorter intervals.
        Assert.Equal(New Object() {0.001, 0.01}, [Get](Of ComboBox)("intervalComboBox").Items.Cast(Of Object)())
    End Sub

    <Fact>
    Public Sub ColumnHeadersFollowTheUnits()
        Open(_sensors)
        Assert.Equal("Temperature °C", Text(List.Columns(7).Text))
        Assert.Equal("Pressure bar", Text(List.Columns(8).Text))

        ' Index 2 of both lists selects K and psi, and columns 7 and 8 follow.
        Choose("temperatureUnitsComboBox", 2)
        Choose("pressureUnitsComboBox", 2)

        Assert.Equal("Temperature K", Text(List.Columns(7).Text))
        Assert.Equal("Pressure psi", Text(List.Columns(8).Text))
    End Sub

    <Fact>
    Public Sub ZeroSelectedSensorsZeroesOnlyTheCheckedOnes()
        ' serials of their own: a zero stays with its sensor while the program runs
        Open("1, Z1, 0, 2, 2019-04-12, 2024-01-15, 1.5, 20" & vbLf & "2, Z2, 0, 2, 2019-04-12, 2024-01-15, 2.0, 20" & vbLf)
        List.Items(0).Checked = True

        Click("zeroSensorButton")
        List.Items(0).Checked = True
        List.Items(1).Checked = True
        Click("startStopButton")
        Wait(1000)

        ' Z1 was zeroed and now shows 0 instead of 1.5 bar, while the unzeroed Z2 keeps its 2.0
        ' bar.
        Assert.Equal("0.0000", Cell(0, 8))
        Assert.Equal("2.0000", Cell(1, 8))
    End Sub

    <Fact>
    Public Sub SlowAcquisitionShowsConvertedReadingsUntilStopped()
        Open(_sensors)
        Choose("pressureUnitsComboBox", 2) ' psi
        Choose("temperatureUnitsComboBox", 1) ' °F
        List.Items(0).Checked = True

        Click("startStopButton")
        Wait(1000)

        Assert.Equal("Stop", [Get](Of Button)("startStopButton").Text)
        ' 20 °C gives 68 °F, and 1.5 bar × 14.5038 gives 21.7557 psi.
        Assert.Equal("68.0000", Cell(0, 7))
        Assert.Equal("21.7557", Cell(0, 8))
        Assert.Equal("OK", Cell(0, 9))
        Assert.Equal({"-", "-"}, {Cell(1, 7), Cell(1, 8)})
        ' The unchecked A2 stays greyed out with dashes and is not read.
        Assert.Equal(Color.Gray, List.Items(1).ForeColor)
        Dim count As Integer = ReadingCount()
        Wait(600)
        ' The count grows while acquisition runs, so later readings keep arriving.
        Assert.True(ReadingCount() > count)

        ' Stopping returns the status to Idle and clears the readings back to dashes.
        Click("startStopButton")
        Assert.Equal("Idle", Status)
        Assert.Equal("Start", [Get](Of Button)("startStopButton").Text)
        Assert.Equal("-", Cell(0, 8))

        ' Absolute adds the gauge differential (1.00 bar) to the gauge reading
        Choose("readTypeComboBox", 1)
        Choose("pressureUnitsComboBox", 0)
        List.Items(0).Checked = True
        Click("startStopButton")
        Wait(1000)
        ' A1's gauge reading of 1.5 bar plus the 1.00 bar differential gives 2.5000 bar.
        Assert.Equal("2.5000", Cell(0, 8))
        Click("startStopButton")
    End Sub

    <Fact>
    Public Sub FastAcquisitionShowsTheLatestSampleUntilStopped()
        Open(_sensors)
        Choose("sensorTypeComboBox", 1)
        List.Items(0).Checked = True

        Click("startStopButton")
        Wait(600)

        ' A3 reads 30 °C and 1.25 bar.
        Assert.Equal("30.0000", Cell(0, 7))
        Assert.Equal("1.2500", Cell(0, 8))
        Dim count As Integer = ReadingCount()
        ' More than one reading within 600 ms shows that samples keep coming.
        Assert.True(count > 1)
        Wait(600)
        Assert.True(ReadingCount() > count)

        Click("startStopButton")
        Assert.Equal("Idle", Status)
        Assert.Equal("Start", [Get](Of Button)("startStopButton").Text)
    End Sub

    <Fact>
    Public Sub NothingCheckedWarnsAndStartsNothing()
        Open(_sensors)

        ' Without a checked row, Start only warns and the button keeps its Start text.
        Assert.Equal("No sensors have been selected", Message(Sub() Click("startStopButton")))
        Assert.Equal("Start", [Get](Of Button)("startStopButton").Text)
        Wait(600)
        Assert.Equal("Idle", Status)

        Assert.Equal("No sensors have been selected", Message(Sub() Click("zeroSensorButton")))
        ' Zero warns in the same way and stays usable.
        Assert.True([Get](Of Button)("zeroSensorButton").Enabled)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowReleasesEverySensor()
        Open(_sensors)
        List.Items(0).Checked = True
        List.Items(1).Checked = True
        Click("startStopButton")
        Dim used As Integer = 0
        ' After starting, the API reports sensor 0 as in use.
        API.IsSensorUsed(0, used)
        Assert.Equal(1, used)

        _form.Close()

        ' After the window closes, every index from 0 to 2, one for each line of the file, must
        ' report the sensor as free.
        For sensor As Integer = 0 To 2
            API.IsSensorUsed(sensor, used)
            Assert.Equal(0, used)
        Next
    End Sub
End Class
