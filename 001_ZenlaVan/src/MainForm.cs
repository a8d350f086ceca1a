/*
 * Finds pressure sensors through the static API class, lists them in a list view, and polls the
 * checked ones for temperature and pressure on a Windows Forms timer. The Slow/Fast choice drives
 * which sensors are detected, which interval choices are offered and which acquisition path runs.
 * The slow path calls the read functions once per tick, while the fast path starts monitoring
 * inside the API and drains its buffered samples every 250 ms into shared arrays. Each row carries
 * its 1-based sensor number in subitem 1, which every handler parses back into the 0-based index
 * the API calls take. Zeroing and stopping both end by releasing sensors, calling API.CleanUp and
 * detecting again, so the list is rebuilt after each session.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace ZenlaVan
{
    /// <summary>
    /// Single window of the program; all sensor state lives in the API and in the rows of
    /// sensorsListView, with only the timer, reading count and fast buffers held here.
    /// </summary>
    public class MainForm : Form
    {
        /// <summary>
        /// Every API call is checked against this value; any other return code is treated as
        /// failure and shown with its number in brackets.
        /// </summary>
        private const int _ok = 0;  // return code meaning ok
        /// <summary>
        /// Subitem indexes, not header indexes: subitem 0 is the item text under the empty checkbox
        /// column, so 7, 8 and 9 line up with the Temperature, Pressure and Status headers in the
        /// column order set in InitializeComponent.
        /// </summary>
        private const int _temperatureColumn = 7;  // temperature column
        private const int _pressureColumn = 8;  // pressure column
        private const int _statusColumn = 9;  // status column
        /// <summary>
        /// Two-digit day, abbreviated month name, two-digit year and 24-hour time, used for the
        /// manufacture and calibration cells.
        /// </summary>
        private const string _dateFormat = "dd MMM yy HH:mm";  // date format
        /// <summary>
        /// A Windows Forms timer raises Tick on the UI thread, so the read handlers can update
        /// controls directly; its Enabled flag is also what the start/stop button uses to tell
        /// running from idle.
        /// </summary>
        private readonly Timer _timer = new Timer();  // timer for read updates

        // current sample count
        private int _readingCount = 0;

        // fast monitor data arrays
        private readonly float[] _fastTimes = new float[_maxFastReadings];
        /// <summary>
        /// The three arrays are shared by every sensor and every tick; each GetMonitorData call
        /// overwrites them, and only the element at the returned count minus one is used.
        /// </summary>
        private readonly float[] _fastPressures = new float[_maxFastReadings];
        private readonly float[] _fastTemperatures = new float[_maxFastReadings];
        /// <summary>
        /// Declared after the arrays but legal because it is a const; it is also the capacity
        /// passed in to GetMonitorData.
        /// </summary>
        private const int _maxFastReadings = 1000;  // max readings in fast array

        public MainForm()
        {
            // Must run first, because the rest of the constructor fills and selects controls that
            // it creates.
            InitializeComponent();

            // get API version
            var buffer = new byte[32];  // buffer for string value
            // The same 32-byte buffer is reused below for every unit name, so each API call writes
            // over the bytes left by the previous one.
            API.GetAPIVersion(buffer, 32);
            APIVersionValue.Text = Encoding.UTF7.GetString(buffer); // is unicode returned by the API

            // populate pressure units
            for (var i = 0; i < 10; i++)
            {
                // Ten pressure units at indexes 0 to 9; a unit's position in the combo is the
                // index later passed to Read and GetMonitorData, so the order of items must match
                // the API numbering.
                API.GetPressureUnits(i, buffer, 32);
                pressureUnitsComboBox.Items.Add(Encoding.UTF7.GetString(buffer));  // is unicode returned by the API
            }

            // populate temperature units
            for (var i = 0; i < 3; i++)
            {
                // Three temperature units; the selected position is passed to ReadTemperature and
                // GetMonitorData as the unit index.
                API.GetTemperatureUnits(i, buffer, 32);
                temperatureUnitsComboBox.Items.Add(Encoding.UTF7.GetString(buffer));  // is unicode returned by the API
            }

            // add event handlers
            sensorTypeComboBox.SelectedIndexChanged += OnSensorTypeChanged;

            // initialise controls
            sensorTypeComboBox.SelectedIndex = 0;  // slow
            // The handler is attached before the sensor type index is set to 0, so that assignment
            // raises OnSensorTypeChanged, which detects sensors and fills the interval list before
            // the form is shown.
            readTypeComboBox.SelectedIndex = 0;  // gauge
            // Setting the unit indexes raises OnPressureUnitsChanged and
            // OnTemperatureUnitsChanged, which put the unit names into the column headers.
            pressureUnitsComboBox.SelectedIndex = 0;
            temperatureUnitsComboBox.SelectedIndex = 0;
        }

        /// <summary>
        /// Read live from the combo each time; the combo is disabled during acquisition, so
        /// StopAcquire sees the same mode that was used to start.
        /// </summary>
        public bool IsFast { get { return sensorTypeComboBox.SelectedIndex == 1; } }

        // form closing event
        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            // Releases API resources when the window closes, whether or not acquisition is
            // running.
            API.CleanUp();  // LORRITOR API clean up
        }

        // sensor type combo event
        private void OnSensorTypeChanged(object sender, EventArgs e)
        {
            // find the sensors
            DetectSensors();

            // populate interval combo
            intervalComboBox.Items.Clear();
            // The choices are boxed doubles, which StartSlowAcquire and StartFastAcquire unbox
            // with a (double) cast; an int added here would make that cast throw.
            if (sensorTypeComboBox.SelectedIndex == 0)  // slow
            {
                intervalComboBox.Items.Add(0.5);
                intervalComboBox.Items.Add(1.0);
                intervalComboBox.Items.Add(1.5);
                intervalComboBox.Items.Add(2.0);
                intervalComboBox.Items.Add(2.5);
                intervalComboBox.Items.Add(3.0);
            }
            else
            {
                // For fast sensors these values are passed as the first argument of
                // StartMonitoring, not used as the timer interval.
                intervalComboBox.Items.Add(0.001);
                intervalComboBox.Items.Add(0.010);
            }
            // Keeps SelectedItem non-null so the (double) casts in the start methods have a value.
            intervalComboBox.SelectedIndex = 0;
        }

        // find the sensors
        private void DetectSensors()
        {
            // Start/stop is kept off while the list is being rebuilt and turned back on in the
            // finally block.
            startStopButton.Enabled = false;
            DisableUserInterface();  // disable user interface

            // detect the sensors
            Cursor = Cursors.WaitCursor;
            // The finally block restores the cursor and controls even if an API call or a message
            // box path exits early or throws.
            try
            {
                // clear the list view
                sensorsListView.Items.Clear();

                // find the sensors
                var numberOfItems = 0;
                // The API sets numberOfItems to the count found; sensors are then addressed by
                // index 0 up to that count minus one.
                var returnCode = API.FindSensors(ref numberOfItems);
                if (returnCode == _ok)
                {
                    // loop to get sensor data
                    for (var sensorNumber = 0; sensorNumber < numberOfItems; sensorNumber++)
                    {
                        var portNumber = 0;
                        var sensorType = 0;
                        // Compared with the type code returned by GetSensorInfoEx: index 0 (Slow)
                        // keeps type 0 sensors and index 1 (Fast) keeps type 1.
                        var selectedType = sensorTypeComboBox.SelectedIndex;
                        var buffer = new byte[32];  // buffer for string value
                        // Fills the port number, up to 32 bytes of device ID text and the type
                        // code for this sensor index.
                        returnCode = API.GetSensorInfoEx(sensorNumber, ref portNumber, buffer, 32, ref sensorType);
                        if (returnCode == _ok)
                        {
                            var pressureRange = 0.0F;
                            long manufactureDateInTicks = 0;
                            long calibrationDateInTicks = 0;
                            // Each later query runs only if the earlier one succeeded, so when the
                            // check below fails, returnCode holds the first failing code.
                            returnCode = API.GetPressureRange(sensorNumber, ref pressureRange); // get pressure range
                            if (returnCode == _ok)
                            {
                                returnCode = API.GetManufactureDate(sensorNumber, ref manufactureDateInTicks); // get manufacture date
                            }
                            if (returnCode == _ok)
                            {
                                returnCode = API.GetCalibrationDate(sensorNumber, ref calibrationDateInTicks); // get calibration date
                            }

                            if (returnCode == _ok)
                            {
                                // if correct type then add the sensors to the list
                                if (sensorType == selectedType)
                                {
                                    // if ok then add the sensors to the list
                                    var sensorNumberText = (sensorNumber + 1).ToString();
                                    var comPort = string.Format("COM{0}", portNumber);
                                    var deviceID = Encoding.ASCII.GetString(buffer);
                                    var rangeString = string.Format("{0} bar", pressureRange);
                                    // The API's date values are taken as DateTime ticks,
                                    // 100-nanosecond units counted from the start of year 1.
                                    var manufactureDate = new DateTime(manufactureDateInTicks);
                                    var calibrationDate = new DateTime(calibrationDateInTicks);
                                    // The empty text is the checkbox column's cell; each Add after
                                    // it takes the next subitem index, so the order of adds must
                                    // follow the column order.
                                    var item = new ListViewItem(string.Empty);
                                    item.SubItems.Add(sensorNumberText);
                                    item.SubItems.Add(comPort);
                                    item.SubItems.Add(deviceID);
                                    item.SubItems.Add(rangeString);
                                    item.SubItems.Add(manufactureDate.ToString(_dateFormat));
                                    item.SubItems.Add(calibrationDate.ToString(_dateFormat));
                                    // Placeholders that the read handlers replace at subitems 7 to
                                    // 9.
                                    item.SubItems.Add("-");  // temperature column
                                    item.SubItems.Add("-");  // pressure column
                                    item.SubItems.Add("-");  // status column
                                    sensorsListView.Items.Add(item);
                                }
                            }
                            else
                            {
                                // Reached when the range, manufacture date or calibration date
                                // query fails; the code shown is whichever one failed first.
                                MessageBox.Show(string.Format("Unable to get pressure range for sensor {0} ({1})", sensorNumber + 1, returnCode), "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        else
                        {
                            MessageBox.Show(string.Format("Unable to get sensor information for sensor {0} ({1})", sensorNumber + 1, returnCode), "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    // Counts only sensors whose type matched the selection, so sensors of the
                    // other type still yield the no-sensors message.
                    if (sensorsListView.Items.Count > 0)
                    {
                        // re-size the list
                        sensorsListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
                        noSensorsLabel.Visible = false;
                    }
                    else
                    {
                        // The message names the selected type, for example "No fast sensors were
                        // detected".
                        noSensorsLabel.Text = string.Format("No {0} sensors were detected", sensorTypeComboBox.SelectedIndex == 0 ? "slow" : "fast");
                        noSensorsLabel.Visible = true;
                    }
                }
                else
                {
                    // FindSensors itself failed; the list was already cleared and the no-sensors
                    // label keeps its previous visibility.
                    MessageBox.Show("Unable to detect sensors (" + returnCode + ")", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            finally // error or success
            {
                Cursor = Cursors.Default;
                EnableUserInterface();  // enable user interface
                startStopButton.Enabled = true;
            }
        }

        // zero button click event (zero and release the sensors)
        private void OnZeroButtonClick(object sender, EventArgs e)
        {
            // SelectSensors claims the checked sensors and releases the rest; on false nothing is
            // zeroed and the method goes straight to cleanup.
            if (SelectSensors())
            {
                DisableUserInterface();  // disable user interface

                // zero the sensors
                foreach (ListViewItem item in sensorsListView.Items)
                {
                    // Parsed for every row even though only checked rows use it.
                    var sensorNumber = int.Parse(item.SubItems[1].Text) - 1;  // get the sensor number
                    if (item.Checked)  // only for sensors that are checked
                    {
                        // zero the sensor (10 retries, 0.2 seconds apart)
                        var returnCode = API.ZeroSensor(sensorNumber, 10, 0.2);
                        if (returnCode != _ok)
                        {
                            item.SubItems[_statusColumn].Text = string.Format("Unable to zero sensor ({0})", returnCode);
                        }
                    }
                    else
                    {
                        // Undoes the gray set by SelectSensors for unchecked rows, although
                        // DetectSensors below rebuilds every row anyway.
                        item.ForeColor = Color.Black;  // change text color
                    }
                }

                // release the sensors
                foreach (ListViewItem item in sensorsListView.Items)
                {
                    // A separate loop, so every checked sensor is zeroed before any of them is
                    // released.
                    var sensorNumber = int.Parse(item.SubItems[1].Text) - 1;  // get the sensor number
                    if (item.Checked)  // only for sensors that are checked
                    {
                        // release the sensor
                        var returnCode = API.ReleaseSensor(sensorNumber);
                        if (returnCode != _ok)
                        {
                            item.SubItems[_statusColumn].Text = string.Format("Unable to release sensor ({0})", returnCode);
                        }
                    }
                    else
                    {
                        item.ForeColor = Color.Black;  // change text color
                    }
                }
            }

            // reset the API
            API.CleanUp();

            // refresh the list
            DetectSensors();
            // DetectSensors already re-enables the controls in its finally block; this call sets
            // the same state again.
            EnableUserInterface();
        }

        // start/stop button click event
        private void OnStartStopButtonClick(object sender, EventArgs e)
        {
            // The timer being off is the only sign that no acquisition is running.
            if (!_timer.Enabled)
            {
                // start polling sensors
                if (IsFast)
                {
                    StartFastAcquire();
                }
                else
                {
                    StartSlowAcquire();
                }
            }
            else
            {
                // stop polling sensors
                StopAcquire();
            }
        }

        // start slow acquisition
        private void StartSlowAcquire()
        {
            // Both handlers are detached before one is attached, so repeated starts never leave
            // two subscriptions firing on one tick; removing a handler that is not attached does
            // nothing.
            _timer.Tick -= OnReadSlowSensor;
            _timer.Tick -= OnReadFastSensor;

            // select the sensors
            if (SelectSensors())
            {
                DisableUserInterface();  // disable user interface
                startStopButton.Text = "Stop";

                // Collapses the checkbox column while polling; StopAcquire sets the width back to
                // 24.
                checkBoxColumnHeader.Width = 0;  // remove checkbox column               

                // start polling sensors
                _timer.Interval = (int)((double)intervalComboBox.SelectedItem * 1000);  // slow can do 0.5 to 65 seconds  (0.5 * 1000)
                _timer.Tick += OnReadSlowSensor;
                _timer.Enabled = true;
                // Resetting after enabling is fine because Tick runs on this UI thread and cannot
                // fire until this method returns.
                _readingCount = 0;
            }
            else // failed
            {
                // SelectSensors may have claimed some sensors before it failed, so the API is
                // reset and the list rebuilt from scratch.
                API.CleanUp();  // release sensors if any were selected
                DetectSensors();
                EnableUserInterface(); // enable user interface
            }
        }

        // start fast acquisition
        private void StartFastAcquire()
        {
            _timer.Tick -= OnReadSlowSensor;
            _timer.Tick -= OnReadFastSensor;

            // select the sensors
            if (SelectSensors())
            {
                DisableUserInterface();  // disable user interface

                // start monitoring the sensors
                if (API.StartMonitoring((double)intervalComboBox.SelectedItem, 1.0) == _ok)  // fast only needs every second
                {
                    startStopButton.Text = "Stop";

                    checkBoxColumnHeader.Width = 0;  // remove checkbox column

                    // start polling sensors
                    _timer.Interval = 250;  // fast returns 1000 readings in a quarter of a second
                    _timer.Tick += OnReadFastSensor;
                    _timer.Enabled = true;
                    _readingCount = 0;
                }
                else
                {
                    MessageBox.Show("Unable to start monitoring", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    API.CleanUp();  // release sensors if any were selected
                    DetectSensors();
                    EnableUserInterface(); // enable user interface
                }
            }
            else // failed
            {
                API.CleanUp();  // release sensors if any were selected
                DetectSensors();
                EnableUserInterface(); // enable user interface
            }
        }

        // stop poll
        private void StopAcquire()
        {
            // for fast stop monitoring
            if (IsFast)
            {
                // If monitoring cannot be stopped the method returns here, leaving the timer
                // running, the sensors claimed and the button reading "Stop".
                if (API.StopMonitoring() != _ok)
                {
                    MessageBox.Show("Unable to stop monitoring", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
            }

            // stop polling sensors
            _timer.Enabled = false;

            // release the sensors
            foreach (ListViewItem item in sensorsListView.Items)
            {
                // Sensor number is parsed for every row, but only checked rows are released.
                var sensorNumber = int.Parse(item.SubItems[1].Text) - 1;  // get the sensor number
                if (item.Checked)  // only for sensors that are checked
                {
                    var returnCode = API.ReleaseSensor(sensorNumber);
                    if (returnCode != _ok)
                    {
                        item.SubItems[_statusColumn].Text = string.Format("Unable to release sensor ({0})", returnCode);
                    }
                }
                else
                {
                    item.ForeColor = Color.Black;  // change text color
                }
            }

            // reset status bar
            startStopButton.Text = "Start";
            statusLabel.Text = "Idle";
            // Brings back the checkbox column that the start methods collapsed to width 0.
            checkBoxColumnHeader.Width = 24;  // restore checkbox column

            // reset the API
            API.CleanUp();

            // refresh the list
            DetectSensors();
            // As in the zero handler, DetectSensors has already re-enabled these controls.
            EnableUserInterface();  // enable user interface
        }

        // - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        // read a slow sensor
        private void OnReadSlowSensor(object sender, EventArgs e)
        {
            // BeginUpdate and EndUpdate suspend redrawing while several cells per row change.
            sensorsListView.BeginUpdate();
            // Only checked rows are read; their check state is kept while the checkbox column is
            // collapsed.
            foreach (ListViewItem item in sensorsListView.CheckedItems)
            {
                // read the sensor
                var sensorNumber = int.Parse(item.SubItems[1].Text) - 1;  // get the sensor number
                // Passed by reference; after ReadTemperature its value is handed to Read as the
                // temperature used for the pressure reading.
                var temperatureReading = 20.0F;  // read/write
                var pressureReading = 0.0F;  // read only

                // read the temperature
                var returnCode = API.ReadTemperature(sensorNumber, temperatureUnitsComboBox.SelectedIndex, ref temperatureReading);
                if (returnCode == _ok)
                {
                    item.SubItems[_temperatureColumn].Text = temperatureReading.ToString("f4");
                    sensorsListView.AutoResizeColumn(_temperatureColumn, ColumnHeaderAutoResizeStyle.HeaderSize);
                }
                else
                {
                    item.SubItems[_statusColumn].Text = string.Format("Unable to read temperature ({0})", returnCode);
                    // Skipping to the next sensor leaves the previous pressure value in its cell.
                    continue; // next sensor
                }

                // for absolute set the gauge differential
                if (readTypeComboBox.SelectedIndex == 1)
                {
                    // Index 1 is Absolute; the differential from the numeric box is converted from
                    // decimal to float and sent on every tick, as well as once in SelectSensors.
                    returnCode = API.SetGaugeDifferential(sensorNumber, (float)gaugeDifferentialNumericUpDown.Value);
                    if (returnCode != _ok)
                    {
                        item.SubItems[_statusColumn].Text = string.Format("Unable to set the guage differential ({0})", returnCode);
                        continue; // next sensor
                    }
                }

                // read the pressure
                returnCode = API.Read(
                    sensorNumber, pressureUnitsComboBox.SelectedIndex, readTypeComboBox.SelectedIndex,
                    temperatureReading, ref pressureReading);
                // Status becomes "OK" only after temperature, differential and pressure all
                // succeed; any failure leaves its message in the status cell instead.
                if (returnCode == _ok)
                {
                    item.SubItems[_pressureColumn].Text = pressureReading.ToString("f4");
                    sensorsListView.AutoResizeColumn(_pressureColumn, ColumnHeaderAutoResizeStyle.HeaderSize);
                }
                else
                {
                    item.SubItems[_statusColumn].Text = string.Format("Unable to read pressure ({0})", returnCode);
                    continue; // next sensor
                }

                // temperature and pressure read successfully
                item.SubItems[_statusColumn].Text = "OK";
            }
            sensorsListView.EndUpdate();

            // status label
            _readingCount += 1;
            // Counts ticks, not sensors: one tick adds one however many sensors were read.
            statusLabel.Text = string.Format("Number of readings {0}", _readingCount);
        }

        // read a fast sensor
        private void OnReadFastSensor(object sender, EventArgs e)
        {
            // Captured once per tick so every sensor in this pass uses the same unit and read-type
            // indexes.
            var pressureUnits = pressureUnitsComboBox.SelectedIndex;
            var temperatureUnits = temperatureUnitsComboBox.SelectedIndex;
            var readType = readTypeComboBox.SelectedIndex;

            // read the sensors    
            sensorsListView.BeginUpdate();
            foreach (ListViewItem item in sensorsListView.CheckedItems)
            {
                // read sensor data from monitor
                var sensorNumber = int.Parse(item.SubItems[1].Text) - 1;  // get the sensor number
                // Passed in as the array capacity; the API replaces it with the number of samples
                // actually written, for example 250 means the latest sample is at index 249.
                var numberOfReadings = _maxFastReadings;  // array size
                var returnCode = API.GetMonitorData(
                    sensorNumber, _fastTimes, _fastPressures, _fastTemperatures, ref numberOfReadings,
                    pressureUnits, readType, temperatureUnits);
                if (returnCode == _ok)
                {
                    // With zero samples the row's cells, status and the reading count are left
                    // unchanged.
                    if (numberOfReadings > 0)  // if data returned
                    {
                        // display latest reading
                        var pressure = _fastPressures[numberOfReadings - 1];
                        var temperature = _fastTemperatures[numberOfReadings - 1];

                        item.SubItems[_pressureColumn].Text = pressure.ToString("f4");
                        sensorsListView.AutoResizeColumn(_pressureColumn, ColumnHeaderAutoResizeStyle.HeaderSize);
                        item.SubItems[_temperatureColumn].Text = temperature.ToString("f4");
                        sensorsListView.AutoResizeColumn(_temperatureColumn, ColumnHeaderAutoResizeStyle.HeaderSize);

                        // status label
                        _readingCount += numberOfReadings;
                        // Counts samples summed over all sensors, so two sensors returning 250
                        // samples each add 500 in one tick.
                        statusLabel.Text = string.Format("Number of readings {0}", _readingCount);
                        item.SubItems[_statusColumn].Text = "OK";
                    }
                }
                else
                {
                    // Failure leaves the last shown pressure and temperature in place.
                    item.SubItems[_statusColumn].Text = string.Format("Unable to read monitor data ({0})", returnCode);
                }
            }
            // Matches BeginUpdate above so the list redraws once per tick.
            sensorsListView.EndUpdate();
        }

        // - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        // select the sensors in the list and release the others
        private bool SelectSensors()
        {
            // any sensors selected
            if (sensorsListView.CheckedItems.Count == 0)
            {
                // Returns before any API call or control change; callers then reset the API and
                // rebuild the list themselves.
                MessageBox.Show("No sensors have been selected", "Could not continue", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }

            // select the sensors
            DisableUserInterface();  // disable user interface
            // The value returned at the end is whichever API call ran last, or the failing one
            // when a break ends the loop.
            var returnCode = _ok;
            var sensorUsed = 0;  // 1 for used, 0 for not used
            // Every row is visited, not just checked ones, so sensors in use but unchecked are
            // released too.
            foreach (ListViewItem item in sensorsListView.Items)
            {
                var sensorNumber = int.Parse(item.SubItems[1].Text) - 1;  // get the sensor number

                // check if sensor is in use
                returnCode = API.IsSensorUsed(sensorNumber, ref sensorUsed);

                // Any sensor in use is released first; checked ones are claimed again by UseSensor
                // below.
                if (sensorUsed > 0)  // if in use
                {
                    // release the sensor
                    returnCode = API.ReleaseSensor(sensorNumber);
                    if (returnCode != _ok)
                    {
                        item.SubItems[_statusColumn].Text = string.Format("Unable to release sensor ({0})", returnCode);
                        // Breaking leaves later rows unprocessed, and the failing code makes the
                        // method return false.
                        break;  // stop 
                    }
                }

                // check if sensor was selected and select it
                if (item.Checked)
                {
                    returnCode = API.UseSensor(sensorNumber);
                    if (returnCode != _ok)
                    {
                        item.SubItems[_statusColumn].Text = string.Format("Unable to select sensor ({0})", returnCode);
                        break;  // stop 
                    }
                    item.ForeColor = Color.Black;  // change text color
                }
                else
                {
                    item.SubItems[_temperatureColumn].Text = "-";  // temperature
                    item.SubItems[_pressureColumn].Text = "-";  // pressure
                    // Unchecked rows have their readings reset to dashes and are grayed out.
                    item.ForeColor = Color.Gray;  // change text color
                }

                // for absolute set the gauge differential
                if (readTypeComboBox.SelectedIndex == 1)
                {
                    // Sent for each row reached when Absolute is selected, including unchecked
                    // rows.
                    returnCode = API.SetGaugeDifferential(sensorNumber, (float)gaugeDifferentialNumericUpDown.Value);
                    if (returnCode != _ok)
                    {
                        item.SubItems[_statusColumn].Text = string.Format("Unable to set the guage differential ({0})", returnCode);
                        break;  // stop
                    }
                }
            }

            // sensor were selected
            return returnCode == _ok;
        }

        // find sensors button click event
        private void OnFindSensorsButtonClick(object sender, EventArgs e)
        {
            // Rebuilds the list for the selected sensor type without changing any other settings.
            DetectSensors();
        }

        // pressure units changed event
        private void OnPressureUnitsChanged(object sender, EventArgs e)
        {
            // Puts the selected unit name into the header, for example "Pressure" followed by the
            // unit text.
            pressureColumnHeader.Text = string.Format("Pressure {0}", pressureUnitsComboBox.Text);
        }

        // temperature units changed event
        private void OnTemperatureUnitsChanged(object sender, EventArgs e)
        {
            // Same pattern for temperature; both unit handlers are also raised by the
            // constructor's initial selections.
            temperatureColumnHeader.Text = string.Format("Temperature {0}", temperatureUnitsComboBox.Text);
        }

        // - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        // enable/disable user interface
        private void EnableUserInterface() { SetUserInterfaceState(true); }
        private void DisableUserInterface() { SetUserInterfaceState(false); }
        /// <summary>
        /// One place lists the controls locked during detection and acquisition; startStopButton
        /// and intervalComboBox are not in this set, and the button is switched separately by its
        /// callers.
        /// </summary>
        private void SetUserInterfaceState(bool enabled)
        {
            // enable/disable the controls
            findSensorsButton.Enabled = enabled;
            sensorTypeComboBox.Enabled = enabled;
            readTypeComboBox.Enabled = enabled;
            gaugeDifferentialNumericUpDown.Enabled = enabled;
            pressureUnitsComboBox.Enabled = enabled;
            temperatureUnitsComboBox.Enabled = enabled;
            zeroButton.Enabled = enabled;
        }

        // - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        // form layout

        private IContainer components = null;
        private ListView sensorsListView;
        private ColumnHeader temperatureColumnHeader;
        private ColumnHeader pressureColumnHeader;
        private NumericUpDown gaugeDifferentialNumericUpDown;
        private ComboBox readTypeComboBox;
        private ComboBox pressureUnitsComboBox;
        private Button startStopButton;
        private ComboBox temperatureUnitsComboBox;
        private Splitter splitter1;
        private Button findSensorsButton;
        private Label noSensorsLabel;
        private ColumnHeader checkBoxColumnHeader;
        private ComboBox sensorTypeComboBox;
        private ComboBox intervalComboBox;
        private Label statusLabel;
        private Panel panel1;
        private Splitter splitter2;
        private Label APIVersionValue;
        private Button zeroButton;

        // clean up any resources being used
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's component container only on an explicit Dispose, then lets
            // the base Form dispose the controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and lays out all controls; the order of headers added to sensorsListView fixes
        /// the subitem indexes used throughout the class.
        /// </summary>
        private void InitializeComponent()
        {
            this.APIVersionValue = new Label();
            this.intervalComboBox = new ComboBox();
            this.sensorTypeComboBox = new ComboBox();
            this.findSensorsButton = new Button();
            this.startStopButton = new Button();
            this.temperatureUnitsComboBox = new ComboBox();
            this.gaugeDifferentialNumericUpDown = new NumericUpDown();
            this.readTypeComboBox = new ComboBox();
            this.pressureUnitsComboBox = new ComboBox();
            this.checkBoxColumnHeader = new ColumnHeader();
            this.sensorsListView = new ListView();
            this.temperatureColumnHeader = new ColumnHeader();
            this.pressureColumnHeader = new ColumnHeader();
            this.splitter1 = new Splitter();
            this.noSensorsLabel = new Label();
            this.statusLabel = new Label();
            this.panel1 = new Panel();
            this.splitter2 = new Splitter();
            this.zeroButton = new Button();
            Panel buttonPanel = new Panel();
            Label APIVersionLabel = new Label();
            Label intervalLabel = new Label();
            Label sensorTypeLabel = new Label();
            Label temperatureUnitsLabel = new Label();
            Label gaugeDifferentialLabel = new Label();
            Label readTypeLabel = new Label();
            Label pressureUnitsLabel = new Label();
            ColumnHeader sensorColumnHeader = new ColumnHeader();
            ColumnHeader portColumnHeader = new ColumnHeader();
            ColumnHeader serialNoColumnHeader = new ColumnHeader();
            ColumnHeader rangeColumnHeader = new ColumnHeader();
            ColumnHeader manufactureColumnHeader = new ColumnHeader();
            ColumnHeader calibrationColumnHeader = new ColumnHeader();
            ColumnHeader statusColumnHeader = new ColumnHeader();
            buttonPanel.SuspendLayout();
            ((ISupportInitialize)(this.gaugeDifferentialNumericUpDown)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonPanel
            // 
            buttonPanel.BackColor = Color.White;
            buttonPanel.BorderStyle = BorderStyle.FixedSingle;
            buttonPanel.Controls.Add(this.zeroButton);
            buttonPanel.Controls.Add(this.APIVersionValue);
            buttonPanel.Controls.Add(APIVersionLabel);
            buttonPanel.Controls.Add(this.intervalComboBox);
            buttonPanel.Controls.Add(intervalLabel);
            buttonPanel.Controls.Add(this.sensorTypeComboBox);
            buttonPanel.Controls.Add(sensorTypeLabel);
            buttonPanel.Controls.Add(this.findSensorsButton);
            buttonPanel.Controls.Add(this.startStopButton);
            buttonPanel.Controls.Add(this.temperatureUnitsComboBox);
            buttonPanel.Controls.Add(temperatureUnitsLabel);
            buttonPanel.Controls.Add(this.gaugeDifferentialNumericUpDown);
            buttonPanel.Controls.Add(gaugeDifferentialLabel);
            buttonPanel.Controls.Add(this.readTypeComboBox);
            buttonPanel.Controls.Add(readTypeLabel);
            buttonPanel.Controls.Add(pressureUnitsLabel);
            buttonPanel.Controls.Add(this.pressureUnitsComboBox);
            buttonPanel.Dock = DockStyle.Left;
            buttonPanel.Location = new Point(8, 8);
            buttonPanel.Name = "buttonPanel";
            buttonPanel.Size = new Size(233, 345);
            buttonPanel.TabIndex = 0;
            // 
            // APIVersionValue
            // 
            this.APIVersionValue.AutoSize = true;
            this.APIVersionValue.Location = new Point(119, 24);
            this.APIVersionValue.Name = "APIVersionValue";
            this.APIVersionValue.Size = new Size(0, 13);
            this.APIVersionValue.TabIndex = 15;
            // 
            // APIVersionLabel
            // 
            APIVersionLabel.AutoSize = true;
            APIVersionLabel.Location = new Point(17, 24);
            APIVersionLabel.Name = "APIVersionLabel";
            APIVersionLabel.Size = new Size(62, 13);
            APIVersionLabel.TabIndex = 14;
            APIVersionLabel.Text = "API Version";
            // 
            // intervalComboBox
            // 
            this.intervalComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.intervalComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.intervalComboBox.FormattingEnabled = true;
            this.intervalComboBox.Location = new Point(122, 214);
            this.intervalComboBox.Name = "intervalComboBox";
            this.intervalComboBox.Size = new Size(94, 21);
            this.intervalComboBox.TabIndex = 11;
            // 
            // intervalLabel
            // 
            intervalLabel.AutoSize = true;
            intervalLabel.Location = new Point(17, 217);
            intervalLabel.Name = "intervalLabel";
            intervalLabel.Size = new Size(91, 13);
            intervalLabel.TabIndex = 10;
            intervalLabel.Text = "Interval (seconds)";
            // 
            // sensorTypeComboBox
            // 
            this.sensorTypeComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.sensorTypeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.sensorTypeComboBox.FormattingEnabled = true;
            this.sensorTypeComboBox.Items.AddRange(new object[] {
            "Slow",
            "Fast"});
            this.sensorTypeComboBox.Location = new Point(122, 50);
            this.sensorTypeComboBox.Name = "sensorTypeComboBox";
            this.sensorTypeComboBox.Size = new Size(94, 21);
            this.sensorTypeComboBox.TabIndex = 1;
            // 
            // sensorTypeLabel
            // 
            sensorTypeLabel.AutoSize = true;
            sensorTypeLabel.Location = new Point(17, 53);
            sensorTypeLabel.Name = "sensorTypeLabel";
            sensorTypeLabel.Size = new Size(61, 13);
            sensorTypeLabel.TabIndex = 0;
            sensorTypeLabel.Text = "Slow / Fast";
            // 
            // findSensorsButton
            // 
            this.findSensorsButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.findSensorsButton.Location = new Point(114, 293);
            this.findSensorsButton.Name = "findSensorsButton";
            this.findSensorsButton.Size = new Size(88, 34);
            this.findSensorsButton.TabIndex = 13;
            this.findSensorsButton.Text = "Find Sensors";
            this.findSensorsButton.UseVisualStyleBackColor = true;
            this.findSensorsButton.Click += new EventHandler(this.OnFindSensorsButtonClick);
            // 
            // startStopButton
            // 
            this.startStopButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.startStopButton.Location = new Point(20, 293);
            this.startStopButton.Name = "startStopButton";
            this.startStopButton.Size = new Size(88, 34);
            this.startStopButton.TabIndex = 12;
            this.startStopButton.Text = "Start";
            this.startStopButton.UseVisualStyleBackColor = true;
            this.startStopButton.Click += new EventHandler(this.OnStartStopButtonClick);
            // 
            // temperatureUnitsComboBox
            // 
            this.temperatureUnitsComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.temperatureUnitsComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.temperatureUnitsComboBox.FormattingEnabled = true;
            this.temperatureUnitsComboBox.Location = new Point(122, 181);
            this.temperatureUnitsComboBox.Name = "temperatureUnitsComboBox";
            this.temperatureUnitsComboBox.Size = new Size(94, 21);
            this.temperatureUnitsComboBox.TabIndex = 9;
            this.temperatureUnitsComboBox.SelectedIndexChanged += new EventHandler(this.OnTemperatureUnitsChanged);
            // 
            // temperatureUnitsLabel
            // 
            temperatureUnitsLabel.AutoSize = true;
            temperatureUnitsLabel.Location = new Point(17, 184);
            temperatureUnitsLabel.Name = "temperatureUnitsLabel";
            temperatureUnitsLabel.Size = new Size(94, 13);
            temperatureUnitsLabel.TabIndex = 8;
            temperatureUnitsLabel.Text = "Temperature Units";
            // 
            // gaugeDifferentialNumericUpDown
            // 
            this.gaugeDifferentialNumericUpDown.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.gaugeDifferentialNumericUpDown.DecimalPlaces = 2;
            this.gaugeDifferentialNumericUpDown.Location = new Point(122, 116);
            this.gaugeDifferentialNumericUpDown.Name = "gaugeDifferentialNumericUpDown";
            this.gaugeDifferentialNumericUpDown.Size = new Size(65, 20);
            this.gaugeDifferentialNumericUpDown.TabIndex = 5;
            this.gaugeDifferentialNumericUpDown.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // gaugeDifferentialLabel
            // 
            gaugeDifferentialLabel.AutoSize = true;
            gaugeDifferentialLabel.Location = new Point(17, 118);
            gaugeDifferentialLabel.Name = "gaugeDifferentialLabel";
            gaugeDifferentialLabel.Size = new Size(94, 13);
            gaugeDifferentialLabel.TabIndex = 4;
            gaugeDifferentialLabel.Text = "Gauge to Abs Diff:";
            // 
            // readTypeComboBox
            // 
            this.readTypeComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.readTypeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.readTypeComboBox.FormattingEnabled = true;
            this.readTypeComboBox.Items.AddRange(new object[] {
            "Gauge",
            "Absolute"});
            this.readTypeComboBox.Location = new Point(122, 83);
            this.readTypeComboBox.Name = "readTypeComboBox";
            this.readTypeComboBox.Size = new Size(94, 21);
            this.readTypeComboBox.TabIndex = 3;
            // 
            // readTypeLabel
            // 
            readTypeLabel.AutoSize = true;
            readTypeLabel.Location = new Point(17, 86);
            readTypeLabel.Name = "readTypeLabel";
            readTypeLabel.Size = new Size(91, 13);
            readTypeLabel.TabIndex = 2;
            readTypeLabel.Text = "Gauge / Absolute";
            // 
            // pressureUnitsLabel
            // 
            pressureUnitsLabel.AutoSize = true;
            pressureUnitsLabel.Location = new Point(17, 151);
            pressureUnitsLabel.Name = "pressureUnitsLabel";
            pressureUnitsLabel.Size = new Size(75, 13);
            pressureUnitsLabel.TabIndex = 6;
            pressureUnitsLabel.Text = "Pressure Units";
            // 
            // pressureUnitsComboBox
            // 
            this.pressureUnitsComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.pressureUnitsComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.pressureUnitsComboBox.FormattingEnabled = true;
            this.pressureUnitsComboBox.Location = new Point(122, 148);
            this.pressureUnitsComboBox.Name = "pressureUnitsComboBox";
            this.pressureUnitsComboBox.Size = new Size(94, 21);
            this.pressureUnitsComboBox.TabIndex = 7;
            this.pressureUnitsComboBox.SelectedIndexChanged += new EventHandler(this.OnPressureUnitsChanged);
            // 
            // column headers
            // 
            sensorColumnHeader.Text = "Sensor";
            sensorColumnHeader.Width = 48;
            portColumnHeader.Text = "Port";
            portColumnHeader.Width = 41;
            serialNoColumnHeader.Text = "Serial No";
            rangeColumnHeader.Text = "Range";
            manufactureColumnHeader.Text = "Manufacture";
            calibrationColumnHeader.Text = "Calibration";
            statusColumnHeader.Text = "Status";
            this.checkBoxColumnHeader.Text = "";
            this.checkBoxColumnHeader.Width = 22;
            // 
            // sensorsListView
            // 
            this.sensorsListView.BorderStyle = BorderStyle.FixedSingle;
            this.sensorsListView.CheckBoxes = true;
            this.sensorsListView.Columns.AddRange(new ColumnHeader[] {
            this.checkBoxColumnHeader,
            sensorColumnHeader,
            portColumnHeader,
            serialNoColumnHeader,
            rangeColumnHeader,
            manufactureColumnHeader,
            calibrationColumnHeader,
            this.temperatureColumnHeader,
            this.pressureColumnHeader,
            statusColumnHeader});
            this.sensorsListView.Dock = DockStyle.Fill;
            this.sensorsListView.FullRowSelect = true;
            this.sensorsListView.HideSelection = false;
            this.sensorsListView.Location = new Point(0, 0);
            this.sensorsListView.MultiSelect = false;
            this.sensorsListView.Name = "sensorsListView";
            this.sensorsListView.Size = new Size(566, 310);
            this.sensorsListView.TabIndex = 1;
            this.sensorsListView.UseCompatibleStateImageBehavior = false;
            this.sensorsListView.View = View.Details;
            // 
            // temperatureColumnHeader
            // 
            this.temperatureColumnHeader.Text = "Temperature";
            this.temperatureColumnHeader.Width = 79;
            // 
            // pressureColumnHeader
            // 
            this.pressureColumnHeader.Text = "Pressure";
            // 
            // splitter1
            // 
            this.splitter1.Enabled = false;
            this.splitter1.Location = new Point(241, 8);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new Size(6, 345);
            this.splitter1.TabIndex = 3;
            this.splitter1.TabStop = false;
            // 
            // noSensorsLabel
            // 
            this.noSensorsLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.noSensorsLabel.BackColor = Color.White;
            this.noSensorsLabel.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.noSensorsLabel.ForeColor = SystemColors.ControlDarkDark;
            this.noSensorsLabel.Location = new Point(379, 83);
            this.noSensorsLabel.Name = "noSensorsLabel";
            this.noSensorsLabel.Size = new Size(303, 20);
            this.noSensorsLabel.TabIndex = 2;
            this.noSensorsLabel.Text = "No Sensors Were Detected";
            this.noSensorsLabel.TextAlign = ContentAlignment.TopCenter;
            this.noSensorsLabel.Visible = false;
            // 
            // statusLabel
            // 
            this.statusLabel.BackColor = Color.White;
            this.statusLabel.BorderStyle = BorderStyle.FixedSingle;
            this.statusLabel.Dock = DockStyle.Bottom;
            this.statusLabel.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.statusLabel.ForeColor = SystemColors.ControlDarkDark;
            this.statusLabel.Location = new Point(0, 316);
            this.statusLabel.Name = "statusLabel";
            this.statusLabel.Size = new Size(566, 29);
            this.statusLabel.TabIndex = 4;
            this.statusLabel.Text = "Idle";
            this.statusLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.sensorsListView);
            this.panel1.Controls.Add(this.splitter2);
            this.panel1.Controls.Add(this.statusLabel);
            this.panel1.Dock = DockStyle.Fill;
            this.panel1.Location = new Point(247, 8);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(566, 345);
            this.panel1.TabIndex = 5;
            // 
            // splitter2
            // 
            this.splitter2.Dock = DockStyle.Bottom;
            this.splitter2.Enabled = false;
            this.splitter2.Location = new Point(0, 310);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new Size(566, 6);
            this.splitter2.TabIndex = 5;
            this.splitter2.TabStop = false;
            // 
            // zeroButton
            // 
            this.zeroButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.zeroButton.Location = new Point(20, 253);
            this.zeroButton.Name = "zeroButton";
            this.zeroButton.Size = new Size(182, 34);
            this.zeroButton.TabIndex = 16;
            this.zeroButton.Text = "Zero Selected  Sensors";
            this.zeroButton.UseVisualStyleBackColor = true;
            this.zeroButton.Click += new EventHandler(this.OnZeroButtonClick);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(821, 361);
            this.Controls.Add(this.noSensorsLabel);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(buttonPanel);
            this.MinimumSize = new Size(800, 400);
            this.Name = "MainForm";
            this.Padding = new Padding(8);
            this.Text = "LORRITOR API C# Example";
            this.FormClosing += new FormClosingEventHandler(this.OnFormClosing);
            buttonPanel.ResumeLayout(false);
            buttonPanel.PerformLayout();
            ((ISupportInitialize)(this.gaugeDifferentialNumericUpDown)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
