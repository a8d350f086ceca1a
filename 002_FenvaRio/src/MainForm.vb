' Drives attached pressure and temperature sensors through the API module from a single form.
' DetectSensors fills the list view, showing only sensors whose reported type matches the
' sensor-type combo box. Start hands the checked rows to SelectSensors and then runs a timer whose
' Tick handler is either OnReadSlowSensor (one polled reading per tick) or OnReadFastSensor
' (draining buffered monitor data). Every row stores its 1-based sensor number in sub-item 1,
' which each handler parses back into the API's 0-based index. Zeroing, stopping and failed starts
' all end with API.CleanUp followed by DetectSensors, which rebuilds the list from scratch.
Imports System.Text

Public Partial Class MainForm
    Inherits Form

    ' All methods will return with value.
    ' If the method succeeded, 0 or positive value will be returned. 
    ' The positive values are usually the expected value of the method or output value.
    ' If a negative value is returned, an error has occurred.
    Private Const _ok As Integer = 0

    ''' <summary>
    ''' Sub-item indexes in each list view row, matching the order DetectSensors adds them: 0 holds
    ''' the checkbox, then number, port, serial, range, manufacture date and calibration date at 1
    ''' to 6, then these three.
    ''' </summary>
    Private Const _temperatureColumn As Integer = 7
    Private Const _pressureColumn As Integer = 8
    Private Const _statusColumn As Integer = 9

    ' The date format to use when displaying sensor dates
    Private Const _dateFormat As String = "dd MMM yy HH:mm"

    ' The global timer object
    Private ReadOnly _timer As Timer = New Timer()

    ''' <summary>
    ''' Counts readings since the last start: slow mode adds one per timer tick, and fast mode adds
    ''' the number of samples returned for each sensor.
    ''' </summary>
    Private _readingCount As Integer

    ' For storing the Fast acquired information
    Private Const _maxFastReadings As Integer = 1000
    ''' <summary>
    ''' Shared scratch buffers that GetMonitorData fills for one sensor at a time, so their contents
    ''' are only valid until the next sensor in the loop is read.
    ''' </summary>
    Private ReadOnly _fastTimes(_maxFastReadings - 1) As Single
    Private ReadOnly _fastPressures(_maxFastReadings - 1) As Single
    Private ReadOnly _fastTemperatures(_maxFastReadings - 1) As Single

    ''' <summary>
    ''' Fills the unit lists, then selects the first entry in each combo box, which fires the change
    ''' handlers that detect sensors and set the column headers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Report the API version
        Dim buffer As Byte() = New Byte(31) {}
        ' The same 32-byte buffer is reused for the version string and for every unit name below.
        API.GetAPIVersion(buffer, 32)
        APIVersionValue.Text = Encoding.UTF7.GetString(buffer)

        ' Initialise the drop down lists...
        For unit As Integer = 0 To 9
            ' Allow the units to be selected
            API.GetPressureUnits(unit, buffer, 32)
            ' The position of each name in the list is the unit code, because the read methods
            ' later pass SelectedIndex straight to the API.
            pressureUnitsComboBox.Items.Add(Encoding.UTF7.GetString(buffer))
        Next

        ' Three temperature units are listed, against ten pressure units above.
        For unit As Integer = 0 To 2
            ' Allow the units to be selected
            API.GetTemperatureUnits(unit, buffer, 32)
            temperatureUnitsComboBox.Items.Add(Encoding.UTF7.GetString(buffer))
        Next

        ' Attached before SelectedIndex is set below, so that the first selection runs
        ' OnSensorTypeChanged and so performs the initial sensor scan and fills the interval list.
        AddHandler sensorTypeComboBox.SelectedIndexChanged, AddressOf OnSensorTypeChanged

        sensorTypeComboBox.SelectedIndex = 0
        readTypeComboBox.SelectedIndex = 0
        pressureUnitsComboBox.SelectedIndex = 0
        temperatureUnitsComboBox.SelectedIndex = 0
    End Sub

    ' Readonly properties
    Public ReadOnly Property IsFast() As Boolean
        Get
            ' Index 0 is slow and index 1 is fast; DetectSensors uses the same index as the sensor
            ' type it expects from the API.
            Return sensorTypeComboBox.SelectedIndex = 1
        End Get
    End Property

    ''' <summary>
    ''' Releases whatever the API still holds when the window closes, including sensors left in use
    ''' by a running acquisition.
    ''' </summary>
    Private Overloads Sub OnFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        API.CleanUp()
    End Sub

    ''' <summary>
    ''' Rescans for the newly chosen type and rebuilds the interval choices, which are all in
    ''' seconds.
    ''' </summary>
    Private Sub OnSensorTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
        DetectSensors()

        intervalComboBox.Items.Clear()

        ' Slow intervals become the timer period in StartSlowAcquire, so for example 1.5 gives
        ' 1500 ms.
        If sensorTypeComboBox.SelectedIndex = 0 Then
            intervalComboBox.Items.Add(0.5)
            intervalComboBox.Items.Add(1.0)
            intervalComboBox.Items.Add(1.5)
            intervalComboBox.Items.Add(2.0)
            intervalComboBox.Items.Add(2.5)
            intervalComboBox.Items.Add(3.0)
        Else
            ' Fast intervals are never used by the timer; StartFastAcquire passes them to
            ' StartMonitoring as the sampling interval.
            intervalComboBox.Items.Add(0.001)
            intervalComboBox.Items.Add(0.01)
        End If

        intervalComboBox.SelectedIndex = 0
    End Sub

    ' Detect any sensors that are attached
    Private Sub DetectSensors()
        ' Start/Stop is not covered by SetUserInterfaceState, so it is disabled separately while
        ' scanning.
        startStopButton.Enabled = False
        DisableUserInterface()
        Cursor = Cursors.WaitCursor

        ' The Finally block restores the cursor and controls even when the early Return below runs
        ' after FindSensors fails.
        Try
            sensorsListView.Items.Clear()

            Dim sensorCount As Integer = 0
            Dim result As Integer = API.FindSensors(sensorCount)
            If result <> _ok Then
                MessageBox.Show($"Unable to detect sensors ({result})", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' For each sensor get information about the sensor
            For sensorIndex As Integer = 0 To sensorCount - 1
                ' Out values filled in by GetSensorInfoEx.
                Dim port As Integer = 0
                Dim actualType As Integer = 0

                ' The current filter for the sensor type
                Dim expectedType As Integer = sensorTypeComboBox.SelectedIndex
                Dim serialNumber As Byte() = New Byte(31) {}
                result = API.GetSensorInfoEx(sensorIndex, port, serialNumber, 32, actualType)
                If result <> _ok Then
                    MessageBox.Show($"Unable to get sensor information for sensor {sensorIndex + 1} ({result})", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Continue For
                End If

                ' A failure in any of the next three calls skips the sensor, and the message
                ' reports all three as a pressure range problem.
                Dim fullScalePressure As Single = 0
                Dim manufactureDateInTicks As Long = 0
                Dim calibrationDateInTicks As Long = 0

                ' Get the pressure range information
                result = API.GetPressureRange(sensorIndex, fullScalePressure)

                ' Get the manufacture date
                If result = _ok Then
                    result = API.GetManufactureDate(sensorIndex, manufactureDateInTicks)
                End If

                ' Get the last recalibration date
                If result = _ok Then
                    result = API.GetCalibrationDate(sensorIndex, calibrationDateInTicks)
                End If

                If result <> _ok Then
                    MessageBox.Show($"Unable to get pressure range for sensor {sensorIndex + 1} ({result})", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Continue For
                End If

                ' Only display sensors of the expected type
                If actualType <> expectedType Then
                    Continue For
                End If

                ' Shown 1-based, so API index 0 appears as "1"; every handler subtracts 1 after
                ' parsing this back.
                Dim sensorNumber As String = (sensorIndex + 1).ToString()
                Dim portName As String = $"COM{port}"
                Dim serialNo As String = Encoding.ASCII.GetString(serialNumber)
                Dim range As String = $"{fullScalePressure} bar"
                ' The API's values are used directly as DateTime ticks.
                Dim manufactureDate As New DateTime(manufactureDateInTicks)
                Dim calibrationDate As New DateTime(calibrationDateInTicks)

                ' Empty first cell for the checkbox, then sub-items in the order the column
                ' constants expect; the last three are temperature, pressure and status
                ' placeholders.
                Dim item As New ListViewItem("")
                item.SubItems.Add(sensorNumber)
                item.SubItems.Add(portName)
                item.SubItems.Add(serialNo)
                item.SubItems.Add(range)
                item.SubItems.Add(manufactureDate.ToString(_dateFormat))
                item.SubItems.Add(calibrationDate.ToString(_dateFormat))
                item.SubItems.Add("-")
                item.SubItems.Add("-")
                item.SubItems.Add("-")

                sensorsListView.Items.Add(item)
            Next sensorIndex

            If sensorsListView.Items.Count > 0 Then
                ' Columns are sized to their headers only when there is at least one row;
                ' otherwise the label explains the empty list.
                sensorsListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
                noSensorsLabel.Visible = False
            Else
                Dim sensorTypeName As String = If(sensorTypeComboBox.SelectedIndex = 0, "slow", "fast")

                noSensorsLabel.Text = $"No {sensorTypeName} sensors were detected"
                noSensorsLabel.Visible = True
            End If
        Finally
            Cursor = Cursors.Default
            EnableUserInterface()
            startStopButton.Enabled = True
        End Try
    End Sub

    ' Zero any selected sensors
    Private Sub OnZeroSensorButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles zeroSensorButton.Click
        ' SelectSensors has already called UseSensor on every checked row, which ZeroSensor needs
        ' before it runs.
        If SelectSensors() Then
            DisableUserInterface()

            ' Zero any selected sensors.
            ' Note that is is driven from the check boxes
            ' and does not care about the other selection state
            For Each item As ListViewItem In sensorsListView.Items
                ' Converts the displayed 1-based number back to the API index.
                Dim sensorIndex As Integer = Integer.Parse(item.SubItems(1).Text) - 1

                If Not item.Checked Then
                    item.ForeColor = Color.Black
                    Continue For
                End If

                ' Zero the sensor
                Dim result As Integer = API.ZeroSensor(sensorIndex, 10, 0.2)
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to zero sensor ({result})"
                End If
            Next item

            ' Zeroing requires re-initialisation so release the sensors
            For Each item As ListViewItem In sensorsListView.Items
                Dim sensorIndex As Integer = Integer.Parse(item.SubItems(1).Text) - 1

                If Not item.Checked Then
                    item.ForeColor = Color.Black
                    Continue For
                End If

                Dim result As Integer = API.ReleaseSensor(sensorIndex)
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to release sensor ({result})"
                End If
            Next item
        End If

        ' Runs even when SelectSensors failed or nothing was checked, so every path leaves the API
        ' cleaned up and the list rebuilt.
        API.CleanUp()

        ' Detect sensors again so they are selected in the correct sequence
        DetectSensors()

        EnableUserInterface()
    End Sub

    ''' <summary>
    ''' Whether the timer is enabled is the only record of whether acquisition is running.
    ''' </summary>
    Private Sub OnStartStopButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles startStopButton.Click
        If Not _timer.Enabled Then
            If IsFast Then
                StartFastAcquire()
            Else
                StartSlowAcquire()
            End If
        Else
            StopAcquire()
        End If
    End Sub

    ''' <summary>
    ''' Polled acquisition: each timer tick reads every checked sensor once.
    ''' </summary>
    Private Sub StartSlowAcquire()
        ' Ensure we aren't hooked up...
        RemoveHandler _timer.Tick, AddressOf OnReadSlowSensor
        ' Removing both handlers first keeps repeated starts from stacking Tick subscriptions, and
        ' removing a handler that is not attached has no effect.
        RemoveHandler _timer.Tick, AddressOf OnReadFastSensor

        ' Select the sensors (will also disable the UI)
        If SelectSensors() Then
            DisableUserInterface()
            startStopButton.Text = "Stop"

            ' Hiding the checkbox column stops the user changing the checked set, which the Tick
            ' handlers read through CheckedItems.
            checkBoxColumnHeader.Width = 0

            ' Seconds to milliseconds, for example 0.5 gives 500.
            _timer.Interval = CInt((CDbl(intervalComboBox.SelectedItem) * 1000.0))
            AddHandler _timer.Tick, AddressOf OnReadSlowSensor
            _timer.Enabled = True

            _readingCount = 0
        Else
            ' Release all sensors
            API.CleanUp()

            ' Detect sensors again so they are selected in the correct sequence
            DetectSensors()
            EnableUserInterface()
        End If
    End Sub

    ''' <summary>
    ''' Buffered acquisition: the API samples continuously, and the timer only drains what has built
    ''' up.
    ''' </summary>
    Private Sub StartFastAcquire()
        ' Ensure we aren't hooked up...
        RemoveHandler _timer.Tick, AddressOf OnReadSlowSensor
        RemoveHandler _timer.Tick, AddressOf OnReadFastSensor

        ' Select the sensors (will also disable the UI)
        If SelectSensors() Then
            DisableUserInterface()

            ' Start monitoring with the selected sample interval and
            ' reading buffer of 1.0 seconds
            Dim result As Integer = API.StartMonitoring(CDbl(intervalComboBox.SelectedItem), 1.0)
            If result <> _ok Then
                MessageBox.Show("Unable to start monitoring", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                API.CleanUp()

                ' Detect sensors again so they are selected in the correct sequence
                DetectSensors()

                EnableUserInterface()
                Return
            End If

            startStopButton.Text = "Stop"

            checkBoxColumnHeader.Width = 0

            ' we need to query every 250 ms to ensure that we do not run out of buffer
            _timer.Interval = 250
            AddHandler _timer.Tick, AddressOf OnReadFastSensor
            _timer.Enabled = True

            _readingCount = 0
        Else
            ' Release all sensors
            API.CleanUp()

            ' Detect sensors again so they are selected in the correct sequence
            DetectSensors()
            EnableUserInterface()
        End If
    End Sub

    ''' <summary>
    ''' Slow mode has no API-side monitoring, so only fast mode calls StopMonitoring.
    ''' </summary>
    Private Sub StopAcquire()
        ' Only try to stop fast monitoring
        If IsFast AndAlso API.StopMonitoring() <> _ok Then
            MessageBox.Show("Unable to stop monitoring", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' On failure the timer stays enabled, so acquisition carries on and Stop can be
            ' pressed again.
            Return
        End If

        _timer.Enabled = False

        ' Releases checked sensors and clears the grey text on unchecked rows before the whole
        ' list is rebuilt.
        For Each item As ListViewItem In sensorsListView.Items
            Dim sensorIndex As Integer = Integer.Parse(item.SubItems(1).Text) - 1

            If item.Checked Then
                Dim result As Integer = API.ReleaseSensor(sensorIndex)
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to release sensor ({result})"
                End If
            Else
                item.ForeColor = Color.Black
            End If
        Next item

        startStopButton.Text = "Start"
        statusLabel.Text = "Idle"
        ' Brings back the checkbox column that was hidden when acquisition started.
        checkBoxColumnHeader.Width = 24

        API.CleanUp()

        ' Detect sensors again so they are selected in the correct sequence
        DetectSensors()
        EnableUserInterface()
    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate wrap the loop so all cell changes are repainted once per tick.
    ''' </summary>
    Private Sub OnReadSlowSensor(ByVal sender As Object, ByVal e As EventArgs)
        sensorsListView.BeginUpdate()

        For Each item As ListViewItem In sensorsListView.CheckedItems
            Dim sensorIndex As Integer = Integer.Parse(item.SubItems(1).Text) - 1

            ' Starting values; if ReadTemperature fails the row is skipped, so 20.0 never reaches
            ' Read.
            Dim temperature As Single = 20.0
            Dim pressure As Single = 0.0

            ' Read the temperature
            Dim result As Integer = API.ReadTemperature(sensorIndex, temperatureUnitsComboBox.SelectedIndex, temperature)
            If result = _ok Then
                item.SubItems(_temperatureColumn).Text = temperature.ToString("f4")
                sensorsListView.AutoResizeColumn(_temperatureColumn, ColumnHeaderAutoResizeStyle.HeaderSize)
            Else
                item.SubItems(_statusColumn).Text = $"Unable to read temperature ({result})"
                Continue For
            End If

            ' Read the pressure
            If readTypeComboBox.SelectedIndex = 1 Then
                result = API.SetGaugeDifferential(sensorIndex, Convert.ToSingle(gaugeDifferentialNumericUpDown.Value))
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to set the guage differential ({result})"
                    Continue For
                End If
            End If

            ' The temperature just read is passed in along with the unit and read-type codes taken
            ' from the combo box positions.
            result = API.Read(sensorIndex, pressureUnitsComboBox.SelectedIndex, readTypeComboBox.SelectedIndex, temperature, pressure)
            If result = _ok Then
                item.SubItems(_pressureColumn).Text = pressure.ToString("f4")
                sensorsListView.AutoResizeColumn(_pressureColumn, ColumnHeaderAutoResizeStyle.HeaderSize)
            Else
                item.SubItems(_statusColumn).Text = $"Unable to read pressure ({result})"
                Continue For
            End If

            ' Only reached when both reads succeeded; a failure leaves an error message in the
            ' status cell and skips to the next sensor.
            item.SubItems(_statusColumn).Text = "OK"
        Next item

        sensorsListView.EndUpdate()

        ' Counts ticks, not sensors, so three sensors read on one tick add 1.
        _readingCount += 1
        statusLabel.Text = $"Number of readings {_readingCount}"
    End Sub

    Private Sub OnReadFastSensor(ByVal sender As Object, ByVal e As EventArgs)
        ' Unit and read-type codes are captured once per tick, so every sensor in this pass uses
        ' the same settings.
        Dim pressureUnit As Integer = pressureUnitsComboBox.SelectedIndex
        Dim temperatureUnit As Integer = temperatureUnitsComboBox.SelectedIndex
        Dim readType As Integer = readTypeComboBox.SelectedIndex

        sensorsListView.BeginUpdate()

        For Each item As ListViewItem In sensorsListView.CheckedItems
            Dim sensorIndex As Integer = Integer.Parse(item.SubItems(1).Text) - 1

            ' In: capacity of the shared arrays. Out: number of samples actually written.
            Dim actualReadings As Integer = _maxFastReadings

            Dim result As Integer = API.GetMonitorData(
                sensorIndex,
                _fastTimes,
                _fastPressures,
                _fastTemperatures,
                actualReadings,
                pressureUnit,
                readType,
                temperatureUnit)

            If result <> _ok Then
                item.SubItems(_statusColumn).Text = $"Unable to read monitor data ({result})"
                Continue For
            End If

            ' Ignore sensors that have not provided data since the last update
            If actualReadings <= 0 Then
                Continue For
            End If

            ' Update latest reading...
            Dim pressure As Single = _fastPressures(actualReadings - 1)
            Dim temperature As Single = _fastTemperatures(actualReadings - 1)

            item.SubItems(_pressureColumn).Text = pressure.ToString("f4")
            sensorsListView.AutoResizeColumn(_pressureColumn, ColumnHeaderAutoResizeStyle.HeaderSize)

            item.SubItems(_temperatureColumn).Text = temperature.ToString("f4")
            sensorsListView.AutoResizeColumn(_temperatureColumn, ColumnHeaderAutoResizeStyle.HeaderSize)

            ' Adds per sensor, so two sensors returning 250 samples each raise the count by 500 on
            ' one tick.
            _readingCount += actualReadings
            statusLabel.Text = $"Number of readings {_readingCount}"

            ' Show call success
            item.SubItems(_statusColumn).Text = "OK"
        Next item

        sensorsListView.EndUpdate()
    End Sub

    ' Populate the sensors collection
    Private Function SelectSensors() As Boolean
        ' Returning False here calls no API functions, leaving callers to clean up.
        If sensorsListView.CheckedItems.Count = 0 Then
            MessageBox.Show("No sensors have been selected", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        DisableUserInterface()

        Dim result As Integer = _ok
        Dim inUse As Integer = 0

        ' Visits every row, not just checked ones, so any sensor still marked in use is released
        ' before the checked set is taken again.
        For Each item As ListViewItem In sensorsListView.Items
            Dim sensorIndex As Integer = Integer.Parse(item.SubItems(1).Text) - 1

            ' Release the sensor if it is already in use
            result = API.IsSensorUsed(sensorIndex, inUse)
            If inUse > 0 Then
                result = API.ReleaseSensor(sensorIndex)
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to release sensor ({result})"
                    ' Exit For stops at the first failure, leaving later rows untouched and the
                    ' non-zero result to be returned.
                    Exit For
                End If
            End If

            ' Use the sensor as checked
            If item.Checked Then
                result = API.UseSensor(sensorIndex)
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to select sensor ({result})"
                    Exit For
                End If

                item.ForeColor = Color.Black
            Else
                ' Do not use the sensor
                item.SubItems(_temperatureColumn).Text = "-"
                item.SubItems(_pressureColumn).Text = "-"
                item.ForeColor = Color.Gray
            End If

            ' Set the guage differential if necessary
            If readTypeComboBox.SelectedIndex = 1 Then
                result = API.SetGaugeDifferential(sensorIndex, Convert.ToSingle(gaugeDifferentialNumericUpDown.Value))
                If result <> _ok Then
                    item.SubItems(_statusColumn).Text = $"Unable to set the guage differential ({result})"
                    Exit For
                End If
            End If
        Next item

        ' True only if the last API call made in the loop succeeded.
        Return result = _ok
    End Function

    Private Sub OnFindSensorsButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles findSensorsButton.Click
        DetectSensors()
    End Sub

    Private Sub OnPressureUnitsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pressureUnitsComboBox.SelectedIndexChanged
        ' Keeps the column header in step with the unit the read handlers will request.
        pressureColumnHeader.Text = $"Pressure {pressureUnitsComboBox.Text}"
    End Sub

    Private Sub OnTemperatureUnitsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles temperatureUnitsComboBox.SelectedIndexChanged
        temperatureColumnHeader.Text = $"Temperature {temperatureUnitsComboBox.Text}"
    End Sub

    Private Sub EnableUserInterface()
        SetUserInterfaceState(True)
    End Sub

    Private Sub DisableUserInterface()
        SetUserInterfaceState(False)
    End Sub

    ''' <summary>
    ''' Start/Stop is left out so acquisition can still be stopped while everything else is locked.
    ''' </summary>
    Private Sub SetUserInterfaceState(ByVal enabled As Boolean)
        findSensorsButton.Enabled = enabled
        sensorTypeComboBox.Enabled = enabled
        readTypeComboBox.Enabled = enabled
        gaugeDifferentialNumericUpDown.Enabled = enabled
        pressureUnitsComboBox.Enabled = enabled
        temperatureUnitsComboBox.Enabled = enabled
        zeroSensorButton.Enabled = enabled
    End Sub
End Class
