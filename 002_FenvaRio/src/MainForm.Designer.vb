<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim sensorColumnHeader As System.Windows.Forms.ColumnHeader
        Dim portColumnHeader As System.Windows.Forms.ColumnHeader
        Dim serialNoColumnHeader As System.Windows.Forms.ColumnHeader
        Dim rangeColumnHeader As System.Windows.Forms.ColumnHeader
        Dim manufactureDateColumnHeader As System.Windows.Forms.ColumnHeader
        Dim calibrationDateColumnHeader As System.Windows.Forms.ColumnHeader
        Dim statusColumnHeader As System.Windows.Forms.ColumnHeader
        Dim intervalLabel As System.Windows.Forms.Label
        Dim sensorTypeLabel As System.Windows.Forms.Label
        Dim temperatureUnitsLabel As System.Windows.Forms.Label
        Dim gaugeDifferentialLabel As System.Windows.Forms.Label
        Dim readTypeLabel As System.Windows.Forms.Label
        Dim pressureUnitsLabel As System.Windows.Forms.Label
        Dim buttonPanel As System.Windows.Forms.Panel
        Dim APIVersionLabel As System.Windows.Forms.Label
        Me.APIVersionValue = New System.Windows.Forms.Label()
        Me.intervalComboBox = New System.Windows.Forms.ComboBox()
        Me.sensorTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.findSensorsButton = New System.Windows.Forms.Button()
        Me.startStopButton = New System.Windows.Forms.Button()
        Me.temperatureUnitsComboBox = New System.Windows.Forms.ComboBox()
        Me.gaugeDifferentialNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.readTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.pressureUnitsComboBox = New System.Windows.Forms.ComboBox()
        Me.splitter2 = New System.Windows.Forms.Splitter()
        Me.statusLabel = New System.Windows.Forms.Label()
        Me.noSensorsLabel = New System.Windows.Forms.Label()
        Me.splitter1 = New System.Windows.Forms.Splitter()
        Me.pressureColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.temperatureColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.sensorsListView = New System.Windows.Forms.ListView()
        Me.checkBoxColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.zeroSensorButton = New System.Windows.Forms.Button()
        sensorColumnHeader = New System.Windows.Forms.ColumnHeader()
        portColumnHeader = New System.Windows.Forms.ColumnHeader()
        serialNoColumnHeader = New System.Windows.Forms.ColumnHeader()
        rangeColumnHeader = New System.Windows.Forms.ColumnHeader()
        manufactureDateColumnHeader = New System.Windows.Forms.ColumnHeader()
        calibrationDateColumnHeader = New System.Windows.Forms.ColumnHeader()
        statusColumnHeader = New System.Windows.Forms.ColumnHeader()
        intervalLabel = New System.Windows.Forms.Label()
        sensorTypeLabel = New System.Windows.Forms.Label()
        temperatureUnitsLabel = New System.Windows.Forms.Label()
        gaugeDifferentialLabel = New System.Windows.Forms.Label()
        readTypeLabel = New System.Windows.Forms.Label()
        pressureUnitsLabel = New System.Windows.Forms.Label()
        buttonPanel = New System.Windows.Forms.Panel()
        APIVersionLabel = New System.Windows.Forms.Label()
        buttonPanel.SuspendLayout()
        CType(Me.gaugeDifferentialNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'sensorColumnHeader
        '
        sensorColumnHeader.Text = "Sensor"
        sensorColumnHeader.Width = 48
        '
        'portColumnHeader
        '
        portColumnHeader.Text = "Port"
        portColumnHeader.Width = 41
        '
        'serialNoColumnHeader
        '
        serialNoColumnHeader.Text = "Serial No"
        '
        'rangeColumnHeader
        '
        rangeColumnHeader.Text = "Range"
        '
        'manufactureDateColumnHeader
        '
        manufactureDateColumnHeader.Text = "Manufacture"
        '
        'calibrationDateColumnHeader
        '
        calibrationDateColumnHeader.Text = "Calibration"
        '
        'statusColumnHeader
        '
        statusColumnHeader.Text = "Status"
        '
        'intervalLabel
        '
        intervalLabel.AutoSize = True
        intervalLabel.Location = New System.Drawing.Point(18, 221)
        intervalLabel.Name = "intervalLabel"
        intervalLabel.Size = New System.Drawing.Size(91, 13)
        intervalLabel.TabIndex = 10
        intervalLabel.Text = "Interval (seconds)"
        '
        'sensorTypeLabel
        '
        sensorTypeLabel.AutoSize = True
        sensorTypeLabel.Location = New System.Drawing.Point(18, 57)
        sensorTypeLabel.Name = "sensorTypeLabel"
        sensorTypeLabel.Size = New System.Drawing.Size(61, 13)
        sensorTypeLabel.TabIndex = 0
        sensorTypeLabel.Text = "Slow / Fast"
        '
        'temperatureUnitsLabel
        '
        temperatureUnitsLabel.AutoSize = True
        temperatureUnitsLabel.Location = New System.Drawing.Point(18, 188)
        temperatureUnitsLabel.Name = "temperatureUnitsLabel"
        temperatureUnitsLabel.Size = New System.Drawing.Size(94, 13)
        temperatureUnitsLabel.TabIndex = 8
        temperatureUnitsLabel.Text = "Temperature Units"
        '
        'gaugeDifferentialLabel
        '
        gaugeDifferentialLabel.AutoSize = True
        gaugeDifferentialLabel.Location = New System.Drawing.Point(18, 122)
        gaugeDifferentialLabel.Name = "gaugeDifferentialLabel"
        gaugeDifferentialLabel.Size = New System.Drawing.Size(94, 13)
        gaugeDifferentialLabel.TabIndex = 4
        gaugeDifferentialLabel.Text = "Gauge to Abs Diff:"
        '
        'readTypeLabel
        '
        readTypeLabel.AutoSize = True
        readTypeLabel.Location = New System.Drawing.Point(18, 90)
        readTypeLabel.Name = "readTypeLabel"
        readTypeLabel.Size = New System.Drawing.Size(91, 13)
        readTypeLabel.TabIndex = 2
        readTypeLabel.Text = "Gauge / Absolute"
        '
        'pressureUnitsLabel
        '
        pressureUnitsLabel.AutoSize = True
        pressureUnitsLabel.Location = New System.Drawing.Point(18, 155)
        pressureUnitsLabel.Name = "pressureUnitsLabel"
        pressureUnitsLabel.Size = New System.Drawing.Size(75, 13)
        pressureUnitsLabel.TabIndex = 6
        pressureUnitsLabel.Text = "Pressure Units"
        '
        'buttonPanel
        '
        buttonPanel.BackColor = System.Drawing.Color.White
        buttonPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        buttonPanel.Controls.Add(Me.zeroSensorButton)
        buttonPanel.Controls.Add(Me.APIVersionValue)
        buttonPanel.Controls.Add(APIVersionLabel)
        buttonPanel.Controls.Add(Me.intervalComboBox)
        buttonPanel.Controls.Add(intervalLabel)
        buttonPanel.Controls.Add(Me.sensorTypeComboBox)
        buttonPanel.Controls.Add(sensorTypeLabel)
        buttonPanel.Controls.Add(Me.findSensorsButton)
        buttonPanel.Controls.Add(Me.startStopButton)
        buttonPanel.Controls.Add(Me.temperatureUnitsComboBox)
        buttonPanel.Controls.Add(temperatureUnitsLabel)
        buttonPanel.Controls.Add(Me.gaugeDifferentialNumericUpDown)
        buttonPanel.Controls.Add(gaugeDifferentialLabel)
        buttonPanel.Controls.Add(Me.readTypeComboBox)
        buttonPanel.Controls.Add(readTypeLabel)
        buttonPanel.Controls.Add(pressureUnitsLabel)
        buttonPanel.Controls.Add(Me.pressureUnitsComboBox)
        buttonPanel.Dock = System.Windows.Forms.DockStyle.Left
        buttonPanel.Location = New System.Drawing.Point(8, 8)
        buttonPanel.Name = "buttonPanel"
        buttonPanel.Size = New System.Drawing.Size(233, 345)
        buttonPanel.TabIndex = 6
        '
        'APIVersionValue
        '
        Me.APIVersionValue.AutoSize = True
        Me.APIVersionValue.Location = New System.Drawing.Point(126, 25)
        Me.APIVersionValue.Name = "APIVersionValue"
        Me.APIVersionValue.Size = New System.Drawing.Size(0, 13)
        Me.APIVersionValue.TabIndex = 17
        '
        'APIVersionLabel
        '
        APIVersionLabel.AutoSize = True
        APIVersionLabel.Location = New System.Drawing.Point(18, 25)
        APIVersionLabel.Name = "APIVersionLabel"
        APIVersionLabel.Size = New System.Drawing.Size(62, 13)
        APIVersionLabel.TabIndex = 16
        APIVersionLabel.Text = "API Version"
        '
        'intervalComboBox
        '
        Me.intervalComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.intervalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.intervalComboBox.FormattingEnabled = True
        Me.intervalComboBox.Location = New System.Drawing.Point(123, 218)
        Me.intervalComboBox.Name = "intervalComboBox"
        Me.intervalComboBox.Size = New System.Drawing.Size(94, 21)
        Me.intervalComboBox.TabIndex = 11
        '
        'sensorTypeComboBox
        '
        Me.sensorTypeComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sensorTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.sensorTypeComboBox.FormattingEnabled = True
        Me.sensorTypeComboBox.Items.AddRange(New Object() {"Slow", "Fast"})
        Me.sensorTypeComboBox.Location = New System.Drawing.Point(123, 54)
        Me.sensorTypeComboBox.Name = "sensorTypeComboBox"
        Me.sensorTypeComboBox.Size = New System.Drawing.Size(94, 21)
        Me.sensorTypeComboBox.TabIndex = 1
        '
        'findSensorsButton
        '
        Me.findSensorsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.findSensorsButton.Location = New System.Drawing.Point(114, 293)
        Me.findSensorsButton.Name = "findSensorsButton"
        Me.findSensorsButton.Size = New System.Drawing.Size(88, 34)
        Me.findSensorsButton.TabIndex = 13
        Me.findSensorsButton.Text = "Find Sensors"
        Me.findSensorsButton.UseVisualStyleBackColor = True
        '
        'startStopButton
        '
        Me.startStopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.startStopButton.Location = New System.Drawing.Point(20, 293)
        Me.startStopButton.Name = "startStopButton"
        Me.startStopButton.Size = New System.Drawing.Size(88, 34)
        Me.startStopButton.TabIndex = 12
        Me.startStopButton.Text = "Start"
        Me.startStopButton.UseVisualStyleBackColor = True
        '
        'temperatureUnitsComboBox
        '
        Me.temperatureUnitsComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.temperatureUnitsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.temperatureUnitsComboBox.FormattingEnabled = True
        Me.temperatureUnitsComboBox.Location = New System.Drawing.Point(123, 185)
        Me.temperatureUnitsComboBox.Name = "temperatureUnitsComboBox"
        Me.temperatureUnitsComboBox.Size = New System.Drawing.Size(94, 21)
        Me.temperatureUnitsComboBox.TabIndex = 9
        '
        'gaugeDifferentialNumericUpDown
        '
        Me.gaugeDifferentialNumericUpDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gaugeDifferentialNumericUpDown.DecimalPlaces = 2
        Me.gaugeDifferentialNumericUpDown.Location = New System.Drawing.Point(123, 120)
        Me.gaugeDifferentialNumericUpDown.Name = "gaugeDifferentialNumericUpDown"
        Me.gaugeDifferentialNumericUpDown.Size = New System.Drawing.Size(65, 20)
        Me.gaugeDifferentialNumericUpDown.TabIndex = 5
        Me.gaugeDifferentialNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'readTypeComboBox
        '
        Me.readTypeComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.readTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.readTypeComboBox.FormattingEnabled = True
        Me.readTypeComboBox.Items.AddRange(New Object() {"Gauge", "Absolute"})
        Me.readTypeComboBox.Location = New System.Drawing.Point(123, 87)
        Me.readTypeComboBox.Name = "readTypeComboBox"
        Me.readTypeComboBox.Size = New System.Drawing.Size(94, 21)
        Me.readTypeComboBox.TabIndex = 3
        '
        'pressureUnitsComboBox
        '
        Me.pressureUnitsComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pressureUnitsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pressureUnitsComboBox.FormattingEnabled = True
        Me.pressureUnitsComboBox.Location = New System.Drawing.Point(123, 152)
        Me.pressureUnitsComboBox.Name = "pressureUnitsComboBox"
        Me.pressureUnitsComboBox.Size = New System.Drawing.Size(94, 21)
        Me.pressureUnitsComboBox.TabIndex = 7
        '
        'splitter2
        '
        Me.splitter2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitter2.Enabled = False
        Me.splitter2.Location = New System.Drawing.Point(0, 310)
        Me.splitter2.Name = "splitter2"
        Me.splitter2.Size = New System.Drawing.Size(566, 6)
        Me.splitter2.TabIndex = 5
        Me.splitter2.TabStop = False
        '
        'statusLabel
        '
        Me.statusLabel.BackColor = System.Drawing.Color.White
        Me.statusLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.statusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.statusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.statusLabel.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.statusLabel.Location = New System.Drawing.Point(0, 316)
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(566, 29)
        Me.statusLabel.TabIndex = 4
        Me.statusLabel.Text = "Idle"
        Me.statusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'noSensorsLabel
        '
        Me.noSensorsLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.noSensorsLabel.BackColor = System.Drawing.Color.White
        Me.noSensorsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.noSensorsLabel.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.noSensorsLabel.Location = New System.Drawing.Point(387, 91)
        Me.noSensorsLabel.Name = "noSensorsLabel"
        Me.noSensorsLabel.Size = New System.Drawing.Size(287, 20)
        Me.noSensorsLabel.TabIndex = 7
        Me.noSensorsLabel.Text = "No Sensors Were Detected"
        Me.noSensorsLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.noSensorsLabel.Visible = False
        '
        'splitter1
        '
        Me.splitter1.Enabled = False
        Me.splitter1.Location = New System.Drawing.Point(241, 8)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(6, 345)
        Me.splitter1.TabIndex = 8
        Me.splitter1.TabStop = False
        '
        'pressureColumnHeader
        '
        Me.pressureColumnHeader.Text = "Pressure"
        '
        'temperatureColumnHeader
        '
        Me.temperatureColumnHeader.Text = "Temperature"
        Me.temperatureColumnHeader.Width = 79
        '
        'sensorsListView
        '
        Me.sensorsListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.sensorsListView.CheckBoxes = True
        Me.sensorsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.checkBoxColumnHeader, sensorColumnHeader, portColumnHeader, serialNoColumnHeader, rangeColumnHeader, manufactureDateColumnHeader, calibrationDateColumnHeader, Me.temperatureColumnHeader, Me.pressureColumnHeader, statusColumnHeader})
        Me.sensorsListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sensorsListView.FullRowSelect = True
        Me.sensorsListView.HideSelection = False
        Me.sensorsListView.Location = New System.Drawing.Point(0, 0)
        Me.sensorsListView.MultiSelect = False
        Me.sensorsListView.Name = "sensorsListView"
        Me.sensorsListView.Size = New System.Drawing.Size(566, 310)
        Me.sensorsListView.TabIndex = 1
        Me.sensorsListView.UseCompatibleStateImageBehavior = False
        Me.sensorsListView.View = System.Windows.Forms.View.Details
        '
        'checkBoxColumnHeader
        '
        Me.checkBoxColumnHeader.Text = ""
        Me.checkBoxColumnHeader.Width = 22
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.sensorsListView)
        Me.panel1.Controls.Add(Me.splitter2)
        Me.panel1.Controls.Add(Me.statusLabel)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.Location = New System.Drawing.Point(247, 8)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(566, 345)
        Me.panel1.TabIndex = 9
        '
        'zeroSensorButton
        '
        Me.zeroSensorButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.zeroSensorButton.Location = New System.Drawing.Point(20, 253)
        Me.zeroSensorButton.Name = "zeroSensorButton"
        Me.zeroSensorButton.Size = New System.Drawing.Size(182, 34)
        Me.zeroSensorButton.TabIndex = 18
        Me.zeroSensorButton.Text = "Zero Selected Sensors"
        Me.zeroSensorButton.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(821, 361)
        Me.Controls.Add(Me.noSensorsLabel)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.splitter1)
        Me.Controls.Add(buttonPanel)
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "MainForm"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.Text = "LORRITOR API Visual Basic Example"
        buttonPanel.ResumeLayout(False)
        buttonPanel.PerformLayout()
        CType(Me.gaugeDifferentialNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents splitter2 As System.Windows.Forms.Splitter
    Private WithEvents statusLabel As System.Windows.Forms.Label
    Private WithEvents noSensorsLabel As System.Windows.Forms.Label
    Private WithEvents splitter1 As System.Windows.Forms.Splitter
    Private WithEvents pressureColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents temperatureColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents sensorsListView As System.Windows.Forms.ListView
    Private WithEvents checkBoxColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents panel1 As System.Windows.Forms.Panel
    Private WithEvents intervalComboBox As System.Windows.Forms.ComboBox
    Private WithEvents sensorTypeComboBox As System.Windows.Forms.ComboBox
    Private WithEvents findSensorsButton As System.Windows.Forms.Button
    Private WithEvents startStopButton As System.Windows.Forms.Button
    Private WithEvents temperatureUnitsComboBox As System.Windows.Forms.ComboBox
    Private WithEvents gaugeDifferentialNumericUpDown As System.Windows.Forms.NumericUpDown
    Private WithEvents readTypeComboBox As System.Windows.Forms.ComboBox
    Private WithEvents pressureUnitsComboBox As System.Windows.Forms.ComboBox
    Private WithEvents APIVersionValue As System.Windows.Forms.Label
    Private WithEvents zeroSensorButton As System.Windows.Forms.Button
End Class
