/*
 * Drives MainForm through its named controls: each test writes a sensor list to a temporary file,
 * points SENSORS_FILE at it, then builds and shows the form. Tests then set combo boxes, check
 * list rows and click buttons, and read back cells, headers, labels and message box text. No test
 * runs Application.Run, so Wait pumps messages with DoEvents to let the form's timers run, and
 * Message closes modal boxes from a timer that the box's own loop fires. Expected readings are
 * worked from the file's pressure and temperature columns, converted to the chosen units. Dispose
 * closes any form still open and deletes the file.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

// the forms share one UI thread and the one sensor API
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZenlaVan.Tests
{
    /// <summary>
    /// Drives the program's own MainForm, as a user would, against the sensors of a file of its own.
    /// </summary>
    public class MainFormTests : IDisposable
    {
        /// <summary>
        /// Each line gives port, serial, type, range, manufacture and calibration dates, then the
        /// pressure in bar and the temperature in °C that the sensor reads. The assertions below
        /// bear this out: A1 and A2 are type 0 and show in the slow list, while A3 is type 1 and
        /// shows only among the fast ones.
        /// </summary>
        private const string _sensors =
            "3, A1, 0, 2, 2019-04-12, 2024-01-15, 1.5, 20\n" +
            "4, A2, 0, 10, 2020-08-03, 2024-06-20, 2.0, 25\n" +
            "5, A3, 1, 5, 2021-02-25, 2025-03-11, 1.25, 30\n";
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own empty temporary
        /// file.
        /// </summary>
        private readonly string _file = Path.GetTempFileName();
        private MainForm _form;

        public void Dispose()
        {
            // ClosingTheWindowReleasesEverySensor closes the form itself, hence the IsDisposed
            // check.
            if (_form != null && !_form.IsDisposed) _form.Close();
            File.Delete(_file);
        }

        private void Open(string sensors)
        {
            File.WriteAllText(_file, sensors);
            // The variable must be set before the form is constructed, because the first test
            // finds the list already filled right after Open.
            Environment.SetEnvironmentVariable("SENSORS_FILE", _file);
            _form = new MainForm();
            _form.Show();
            // Lets the events queued by Show run before the test inspects the controls.
            Application.DoEvents();
        }

        private T Get<T>(string name) where T : Control
        {
            // Searches nested containers too, and Single throws when no control or more than one
            // has the name, so a renamed control fails the test here.
            return (T)_form.Controls.Find(name, true).Single();
        }

        private ListView List { get { return Get<ListView>("sensorsListView"); } }
        private string Status { get { return Get<Label>("statusLabel").Text; } }
        private string Cell(int row, int column) { return List.Items[row].SubItems[column].Text; }
        private void Choose(string comboBox, int index) { Get<ComboBox>(comboBox).SelectedIndex = index; }
        private void Click(string button) { Get<Button>(button).PerformClick(); }

        // the API fills the rest of its 32-byte buffers with zeros, which the form keeps
        private static string Text(object item) { return item.ToString().TrimEnd('\0'); }

        private int ReadingCount()
        {
            Assert.StartsWith("Number of readings ", Status);
            // A status of "Number of readings 12" gives 12; the StartsWith check makes any other
            // status fail with a clear message instead of a parse error.
            return int.Parse(Status.Substring("Number of readings ".Length));
        }

        private static void Wait(int milliseconds)
        {
            var end = DateTime.Now.AddMilliseconds(milliseconds);
            // Thread.Sleep alone would block the UI thread, so the loop pumps messages every 10 ms
            // to let the form's timers and updates run during the wait.
            while (DateTime.Now < end)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        // Runs the action, closes the message box that it shows and returns its text (null if none).
        private static string Message(Action action)
        {
            string text = null;
            using (var timer = new System.Windows.Forms.Timer { Interval = 50 })
            {
                timer.Tick += (sender, e) =>
                {
                    // Mono's message box is a form that keeps its text in a private field
                    var box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
                    // Tick fires every 50 ms until a box appears; if the action shows none, text
                    // stays null and the timer is disposed when the action returns.
                    if (box == null) return;
                    text = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
                    box.Close();
                };
                // The timer starts before the action because a message box blocks inside the
                // action until it is closed; the box's modal loop still dispatches this Tick,
                // which closes it and lets the action return.
                timer.Start();
                action();
            }
            return text;
        }

        [Fact]
        public void StartShowsTheVersionUnitsSlowSensorsAndIntervals()
        {
            Open(_sensors);

            // The version label must match the assembly version of the API class the form is built
            // against.
            Assert.Equal(typeof(API).Assembly.GetName().Version.ToString(), Text(Get<Label>("APIVersionValue").Text));
            var pressureUnits = Get<ComboBox>("pressureUnitsComboBox").Items.Cast<object>().Select(Text).ToArray();
            Assert.Equal(10, pressureUnits.Length);
            Assert.Equal(new[] { "bar", "mbar", "psi" }, pressureUnits.Take(3));
            Assert.Equal(new[] { "°C", "°F", "K" }, Get<ComboBox>("temperatureUnitsComboBox").Items.Cast<object>().Select(Text));
            Assert.Equal(2, List.Items.Count);
            // Column 2 shows the port as COMn and column 4 the range in bar, while the three
            // reading columns stay "-" until acquisition runs.
            Assert.Equal(new[] { "", "1", "COM3", "A1", "2 bar", "12 Apr 19 00:00", "15 Jan 24 00:00", "-", "-", "-" },
                List.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => Text(s.Text)));
            // Column 1 is the sensor's index among all found sensors plus one: A3, the third line,
            // shows "3" in the fast list.
            Assert.Equal("2", Cell(1, 1));
            // Slow sensors offer six intervals from 0.5 to 3.0 in steps of 0.5, while fast ones
            // offer 0.001 and 0.01 (see FastListsTheFastSensorsAndIntervals).
            Assert.Equal(new object[] { 0.5, 1.0, 1.5, 2.0, 2.5, 3.0 }, Get<ComboBox>("intervalComboBox").Items.Cast<object>());
            Assert.False(Get<Label>("noSensorsLabel").Visible);
        }

        [Fact]
        public void FindSensorsFollowsTheSensorsFile()
        {
            Open(_sensors);

            // Each click rereads the file, so a single slow sensor on port 7 replaces the three
            // earlier ones.
            File.WriteAllText(_file, "7, B1, 0, 1, 2019-04-12, 2024-01-15, 0, 20\n");
            Click("findSensorsButton");
            Assert.Single(List.Items);
            Assert.Equal("COM7", Cell(0, 2));

            // With only a fast sensor in the file, the slow list is empty and the label says why.
            File.WriteAllText(_file, "5, A3, 1, 5, 2021-02-25, 2025-03-11, 1.25, 30\n");
            Click("findSensorsButton");
            Assert.Empty(List.Items);
            Assert.True(Get<Label>("noSensorsLabel").Visible);
            Assert.Equal("No slow sensors were detected", Get<Label>("noSensorsLabel").Text);

            // A port that overflows int and a missing file both make the search fail with code -1,
            // which the form reports in a message box.
            File.WriteAllText(_file, "99999999999, B1, 0, 1, 2019-04-12, 2024-01-15, 0, 20\n");
            Assert.Equal("Unable to detect sensors (-1)", Message(() => Click("findSensorsButton")));

            File.Delete(_file);
            Assert.Equal("Unable to detect sensors (-1)", Message(() => Click("findSensorsButton")));
        }

        [Fact]
        public void FastListsTheFastSensorsAndIntervals()
        {
            Open(_sensors);

            // Index 1 switches the list to type-1 sensors and swaps the interval choices.
            Choose("sensorTypeComboBox", 1);

            Assert.Single(List.Items);
            Assert.Equal("3", Cell(0, 1));
            Assert.Equal("COM5", Cell(0, 2));
            Assert.Equal(new object[] { 0.001, 0.01 }, Get<ComboBox>("intervalComboBox").Items.Cast<object>());
        }

        [Fact]
        public void ColumnHeadersFollowTheUnits()
        {
            Open(_sensors);
            Assert.Equal("Temperature °C", Text(List.Columns[7].Text));
            Assert.Equal("Pressure bar", Text(List.Columns[8].Text));

            // Index 2 is K among the temperature units and psi among the pressure units, in the
            // order the first test lists them.
            Choose("temperatureUnitsComboBox", 2);
            Choose("pressureUnitsComboBox", 2);

            Assert.Equal("Temperature K", Text(List.Columns[7].Text));
            Assert.Equal("Pressure psi", Text(List.Columns[8].Text));
        }

        [Fact]
        public void ZeroSelectedSensorsZeroesOnlyTheCheckedOnes()
        {
            // serials of their own: a zero stays with its sensor while the program runs
            Open("1, Z1, 0, 2, 2019-04-12, 2024-01-15, 1.5, 20\n2, Z2, 0, 2, 2019-04-12, 2024-01-15, 2.0, 20\n");
            List.Items[0].Checked = true;

            Click("zeroButton");
            List.Items[0].Checked = true;
            List.Items[1].Checked = true;
            Click("startStopButton");
            // Waits long enough for at least one reading to reach the list.
            Wait(1000);

            // Only Z1 was checked when zeroing, so after starting with both rows checked Z1 reads
            // 1.5 − 1.5 = 0.0000 bar while Z2 keeps its 2.0000.
            Assert.Equal("0.0000", Cell(0, 8));
            Assert.Equal("2.0000", Cell(1, 8));
        }

        [Fact]
        public void SlowAcquisitionShowsConvertedReadingsUntilStopped()
        {
            Open(_sensors);
            Choose("pressureUnitsComboBox", 2);  // psi
            Choose("temperatureUnitsComboBox", 1);  // °F
            List.Items[0].Checked = true;

            Click("startStopButton");
            Wait(1000);

            Assert.Equal("Stop", Get<Button>("startStopButton").Text);
            // Worked values: 20 °C × 9/5 + 32 = 68 °F, and 1.5 bar × 14.5037738 psi per bar ≈
            // 21.7557 psi, each shown to four decimals.
            Assert.Equal("68.0000", Cell(0, 7));
            Assert.Equal("21.7557", Cell(0, 8));
            Assert.Equal("OK", Cell(0, 9));
            // The unchecked A2 row takes no readings and is greyed.
            Assert.Equal(new[] { "-", "-" }, new[] { Cell(1, 7), Cell(1, 8) });
            Assert.Equal(Color.Gray, List.Items[1].ForeColor);
            var count = ReadingCount();
            Wait(600);
            // A larger count after another 600 ms shows that readings keep arriving while
            // acquisition runs.
            Assert.True(ReadingCount() > count);

            Click("startStopButton");
            Assert.Equal("Idle", Status);
            Assert.Equal("Start", Get<Button>("startStopButton").Text);
            // Stopping clears the readings back to "-".
            Assert.Equal("-", Cell(0, 8));

            // Absolute adds the gauge differential (1.00 bar) to the gauge reading
            Choose("readTypeComboBox", 1);
            // Switching back to bar makes the sum show without conversion.
            Choose("pressureUnitsComboBox", 0);
            List.Items[0].Checked = true;
            Click("startStopButton");
            Wait(1000);
            Assert.Equal("2.5000", Cell(0, 8));
            Click("startStopButton");
        }

        [Fact]
        public void FastAcquisitionShowsTheLatestSampleUntilStopped()
        {
            Open(_sensors);
            Choose("sensorTypeComboBox", 1);
            List.Items[0].Checked = true;

            Click("startStopButton");
            Wait(600);

            // These are A3's values unconverted, since the unit combos still hold their defaults
            // of °C and bar.
            Assert.Equal("30.0000", Cell(0, 7));
            Assert.Equal("1.2500", Cell(0, 8));
            var count = ReadingCount();
            // Fast acquisition has counted several readings within 600 ms, while the cells hold a
            // single sample's values.
            Assert.True(count > 1);
            Wait(600);
            Assert.True(ReadingCount() > count);

            Click("startStopButton");
            Assert.Equal("Idle", Status);
            Assert.Equal("Start", Get<Button>("startStopButton").Text);
        }

        [Fact]
        public void NothingCheckedWarnsAndStartsNothing()
        {
            Open(_sensors);

            // Starting with no row checked shows the warning and leaves the button at Start, and
            // the Idle status after the wait confirms that nothing started in the background.
            Assert.Equal("No sensors have been selected", Message(() => Click("startStopButton")));
            Assert.Equal("Start", Get<Button>("startStopButton").Text);
            Wait(600);
            Assert.Equal("Idle", Status);

            Assert.Equal("No sensors have been selected", Message(() => Click("zeroButton")));
            // Zeroing with no row checked warns the same way and leaves the zero button usable.
            Assert.True(Get<Button>("zeroButton").Enabled);
        }

        [Fact]
        public void ClosingTheWindowReleasesEverySensor()
        {
            Open(_sensors);
            List.Items[0].Checked = true;
            List.Items[1].Checked = true;
            Click("startStopButton");
            var used = 0;
            API.IsSensorUsed(0, ref used);
            // Sensor 0 is A1, the first line of the file, and starting acquisition marks it used.
            Assert.Equal(1, used);

            _form.Close();

            // The loop checks all three found sensors, including A3, which the slow list never
            // showed, so closing releases every sensor and not only the checked ones.
            for (var sensor = 0; sensor < 3; sensor++)
            {
                API.IsSensorUsed(sensor, ref used);
                Assert.Equal(0, used);
            }
        }
    }
}
