// Stand-in for the sensor interface library and the sensors on the COM ports, which are hardware
// that can't be had here. The attached sensors are the lines of a text file (SENSORS_FILE, else
// sensors.txt beside this assembly); each measures the fixed gauge pressure and temperature that
// its line gives. Every call returns 0 when it succeeds and a negative code when it fails.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;

public static class API
{
    private const int _ok = 0;
    private const int _unreadableSensorsFile = -1;
    private const int _unknownSensor = -2;
    private const int _sensorNotInUse = -3;
    private const int _unknownUnit = -4;
    private const int _notMonitoring = -5;

    // units per bar, in the API's unit order
    private static readonly string[] _pressureUnits = { "bar", "mbar", "psi", "Pa", "kPa", "MPa", "mmHg", "inHg", "inH2O", "atm" };
    private static readonly double[] _unitsPerBar = { 1, 1000, 14.5037738, 100000, 100, 0.1, 750.061683, 29.5299831, 401.463078, 0.986923267 };
    private static readonly string[] _temperatureUnits = { "°C", "°F", "K" };

    private static readonly List<Sensor> _sensors = new List<Sensor>();
    // kept by serial number while the program runs
    private static readonly Dictionary<string, double> _zeroOffsets = new Dictionary<string, double>();
    private static readonly Dictionary<string, double> _gaugeDifferentials = new Dictionary<string, double>();

    private static Stopwatch _monitor;  // null while not monitoring
    private static double _sampleInterval;
    private static int _bufferSamples;

    private class Sensor
    {
        public int Port;
        public string Serial;
        public int Type;
        public float Range;
        public long Manufactured;
        public long Calibrated;
        public double Pressure;
        public double Temperature;
        public bool InUse;
        public long NextSample;
    }

    public static int GetAPIVersion(byte[] buffer, int size)
    {
        return Put(Encoding.UTF7, typeof(API).Assembly.GetName().Version.ToString(), buffer, size);
    }

    public static int GetPressureUnits(int unit, byte[] buffer, int size)
    {
        if (unit < 0 || unit >= _pressureUnits.Length) return _unknownUnit;
        return Put(Encoding.UTF7, _pressureUnits[unit], buffer, size);
    }

    public static int GetTemperatureUnits(int unit, byte[] buffer, int size)
    {
        if (unit < 0 || unit >= _temperatureUnits.Length) return _unknownUnit;
        return Put(Encoding.UTF7, _temperatureUnits[unit], buffer, size);
    }

    public static int FindSensors(ref int count)
    {
        var path = Environment.GetEnvironmentVariable("SENSORS_FILE");
        if (string.IsNullOrEmpty(path))
        {
            path = Path.Combine(Path.GetDirectoryName(typeof(API).Assembly.Location), "sensors.txt");
        }
        var found = new List<Sensor>();
        try
        {
            foreach (var line in File.ReadAllLines(path))
            {
                if (line.Trim().Length == 0 || line.TrimStart().StartsWith("#")) continue;
                var fields = line.Split(',');
                found.Add(new Sensor
                {
                    Port = int.Parse(fields[0]),
                    Serial = fields[1].Trim(),
                    Type = int.Parse(fields[2]),
                    Range = float.Parse(fields[3], CultureInfo.InvariantCulture),
                    Manufactured = DateTime.ParseExact(fields[4].Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture).Ticks,
                    Calibrated = DateTime.ParseExact(fields[5].Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture).Ticks,
                    Pressure = double.Parse(fields[6], CultureInfo.InvariantCulture),
                    Temperature = double.Parse(fields[7], CultureInfo.InvariantCulture),
                });
            }
        }
        catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is FormatException || e is OverflowException || e is IndexOutOfRangeException)
        {
            return _unreadableSensorsFile;
        }
        _sensors.Clear();
        _sensors.AddRange(found);
        count = found.Count;
        return _ok;
    }

    public static int GetSensorInfoEx(int sensor, ref int port, byte[] serial, int size, ref int type)
    {
        if (!Exists(sensor)) return _unknownSensor;
        port = _sensors[sensor].Port;
        type = _sensors[sensor].Type;
        return Put(Encoding.ASCII, _sensors[sensor].Serial, serial, size);
    }

    public static int GetPressureRange(int sensor, ref float range)
    {
        if (!Exists(sensor)) return _unknownSensor;
        range = _sensors[sensor].Range;
        return _ok;
    }

    public static int GetManufactureDate(int sensor, ref long ticks)
    {
        if (!Exists(sensor)) return _unknownSensor;
        ticks = _sensors[sensor].Manufactured;
        return _ok;
    }

    public static int GetCalibrationDate(int sensor, ref long ticks)
    {
        if (!Exists(sensor)) return _unknownSensor;
        ticks = _sensors[sensor].Calibrated;
        return _ok;
    }

    public static int IsSensorUsed(int sensor, ref int used)
    {
        if (!Exists(sensor)) return _unknownSensor;
        used = _sensors[sensor].InUse ? 1 : 0;
        return _ok;
    }

    public static int UseSensor(int sensor)
    {
        if (!Exists(sensor)) return _unknownSensor;
        _sensors[sensor].InUse = true;
        return _ok;
    }

    public static int ReleaseSensor(int sensor)
    {
        if (!Exists(sensor)) return _unknownSensor;
        _sensors[sensor].InUse = false;
        return _ok;
    }

    public static int ZeroSensor(int sensor, int retries, double retryInterval)
    {
        if (!Exists(sensor)) return _unknownSensor;
        if (!_sensors[sensor].InUse) return _sensorNotInUse;
        _zeroOffsets[_sensors[sensor].Serial] = _sensors[sensor].Pressure;
        return _ok;
    }

    public static int SetGaugeDifferential(int sensor, float differential)
    {
        if (!Exists(sensor)) return _unknownSensor;
        _gaugeDifferentials[_sensors[sensor].Serial] = differential;
        return _ok;
    }

    public static int ReadTemperature(int sensor, int unit, ref float temperature)
    {
        if (!Exists(sensor)) return _unknownSensor;
        if (!_sensors[sensor].InUse) return _sensorNotInUse;
        if (unit < 0 || unit >= _temperatureUnits.Length) return _unknownUnit;
        temperature = (float)Temperature(_sensors[sensor], unit);
        return _ok;
    }

    public static int Read(int sensor, int pressureUnit, int readType, float temperature, ref float pressure)
    {
        if (!Exists(sensor)) return _unknownSensor;
        if (!_sensors[sensor].InUse) return _sensorNotInUse;
        if (pressureUnit < 0 || pressureUnit >= _pressureUnits.Length) return _unknownUnit;
        pressure = (float)Pressure(_sensors[sensor], pressureUnit, readType);
        return _ok;
    }

    public static int StartMonitoring(double sampleInterval, double bufferSeconds)
    {
        _sampleInterval = sampleInterval;
        _bufferSamples = (int)Math.Round(bufferSeconds / sampleInterval);
        foreach (var sensor in _sensors) sensor.NextSample = 0;
        _monitor = Stopwatch.StartNew();
        return _ok;
    }

    public static int StopMonitoring()
    {
        if (_monitor == null) return _notMonitoring;
        _monitor = null;
        return _ok;
    }

    public static int GetMonitorData(int sensor, float[] times, float[] pressures, float[] temperatures, ref int count,
        int pressureUnit, int readType, int temperatureUnit)
    {
        if (_monitor == null) return _notMonitoring;
        if (!Exists(sensor)) return _unknownSensor;
        var s = _sensors[sensor];
        if (!s.InUse) return _sensorNotInUse;
        if (pressureUnit < 0 || pressureUnit >= _pressureUnits.Length) return _unknownUnit;
        if (temperatureUnit < 0 || temperatureUnit >= _temperatureUnits.Length) return _unknownUnit;

        // samples are taken at the end of each interval; those older than one buffer are lost
        var taken = (long)(_monitor.Elapsed.TotalSeconds / _sampleInterval);
        var first = Math.Max(s.NextSample, taken - _bufferSamples);
        var written = (int)Math.Min(taken - first, count);
        for (var i = 0; i < written; i++)
        {
            times[i] = (float)((first + i + 1) * _sampleInterval);
            pressures[i] = (float)Pressure(s, pressureUnit, readType);
            temperatures[i] = (float)Temperature(s, temperatureUnit);
        }
        s.NextSample = first + written;
        count = written;
        return _ok;
    }

    public static int CleanUp()
    {
        foreach (var sensor in _sensors) sensor.InUse = false;
        _monitor = null;
        return _ok;
    }

    private static bool Exists(int sensor)
    {
        return sensor >= 0 && sensor < _sensors.Count;
    }

    private static double Pressure(Sensor sensor, int unit, int readType)
    {
        double offset, differential;
        _zeroOffsets.TryGetValue(sensor.Serial, out offset);
        _gaugeDifferentials.TryGetValue(sensor.Serial, out differential);
        var bar = sensor.Pressure - offset + (readType == 1 ? differential : 0);
        return bar * _unitsPerBar[unit];
    }

    private static double Temperature(Sensor sensor, int unit)
    {
        switch (unit)
        {
            case 1: return sensor.Temperature * 9 / 5 + 32;
            case 2: return sensor.Temperature + 273.15;
            default: return sensor.Temperature;
        }
    }

    // writes the text into the caller's buffer and zeroes the rest of it
    private static int Put(Encoding encoding, string text, byte[] buffer, int size)
    {
        var bytes = encoding.GetBytes(text);
        size = Math.Min(size, buffer.Length);
        Array.Clear(buffer, 0, size);
        Array.Copy(bytes, buffer, Math.Min(bytes.Length, size));
        return _ok;
    }
}
