<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmmain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmain))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnconnect = New System.Windows.Forms.Button()
        Me.btnbrowse = New System.Windows.Forms.Button()
        Me.txtfilepath = New System.Windows.Forms.TextBox()
        Me.cmbport = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnerase = New System.Windows.Forms.Button()
        Me.chkrun = New System.Windows.Forms.CheckBox()
        Me.btnrun = New System.Windows.Forms.Button()
        Me.btndownload = New System.Windows.Forms.Button()
        Me.btnwperase = New System.Windows.Forms.Button()
        Me.Progress = New System.Windows.Forms.ProgressBar()
        Me.btnexit = New System.Windows.Forms.Button()
        Me.SerialPort = New System.IO.Ports.SerialPort(Me.components)
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.btnconnect)
        Me.GroupBox1.Controls.Add(Me.btnbrowse)
        Me.GroupBox1.Controls.Add(Me.txtfilepath)
        Me.GroupBox1.Controls.Add(Me.cmbport)
        Me.GroupBox1.Location = New System.Drawing.Point(23, 33)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(468, 153)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select COM Port and bin File"
        '
        'btnconnect
        '
        Me.btnconnect.Location = New System.Drawing.Point(130, 75)
        Me.btnconnect.Name = "btnconnect"
        Me.btnconnect.Size = New System.Drawing.Size(75, 23)
        Me.btnconnect.TabIndex = 3
        Me.btnconnect.Text = "Connect"
        Me.btnconnect.UseVisualStyleBackColor = True
        '
        'btnbrowse
        '
        Me.btnbrowse.Location = New System.Drawing.Point(384, 30)
        Me.btnbrowse.Name = "btnbrowse"
        Me.btnbrowse.Size = New System.Drawing.Size(54, 23)
        Me.btnbrowse.TabIndex = 2
        Me.btnbrowse.Text = "Browse"
        Me.btnbrowse.UseVisualStyleBackColor = True
        '
        'txtfilepath
        '
        Me.txtfilepath.Location = New System.Drawing.Point(15, 30)
        Me.txtfilepath.Name = "txtfilepath"
        Me.txtfilepath.Size = New System.Drawing.Size(363, 20)
        Me.txtfilepath.TabIndex = 1
        '
        'cmbport
        '
        Me.cmbport.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbport.FormattingEnabled = True
        Me.cmbport.Location = New System.Drawing.Point(15, 77)
        Me.cmbport.Name = "cmbport"
        Me.cmbport.Size = New System.Drawing.Size(94, 21)
        Me.cmbport.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.btnerase)
        Me.GroupBox2.Controls.Add(Me.chkrun)
        Me.GroupBox2.Controls.Add(Me.btnrun)
        Me.GroupBox2.Controls.Add(Me.btndownload)
        Me.GroupBox2.Controls.Add(Me.btnwperase)
        Me.GroupBox2.Controls.Add(Me.Progress)
        Me.GroupBox2.Location = New System.Drawing.Point(23, 206)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(468, 125)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Loader Controls"
        '
        'btnerase
        '
        Me.btnerase.Location = New System.Drawing.Point(201, 86)
        Me.btnerase.Name = "btnerase"
        Me.btnerase.Size = New System.Drawing.Size(75, 23)
        Me.btnerase.TabIndex = 5
        Me.btnerase.Text = "Erase"
        Me.btnerase.UseVisualStyleBackColor = True
        Me.btnerase.Visible = False
        '
        'chkrun
        '
        Me.chkrun.AutoSize = True
        Me.chkrun.Location = New System.Drawing.Point(15, 61)
        Me.chkrun.Name = "chkrun"
        Me.chkrun.Size = New System.Drawing.Size(190, 17)
        Me.chkrun.TabIndex = 4
        Me.chkrun.Text = "Run Application after Downloading"
        Me.chkrun.UseVisualStyleBackColor = True
        Me.chkrun.Visible = False
        '
        'btnrun
        '
        Me.btnrun.Location = New System.Drawing.Point(282, 86)
        Me.btnrun.Name = "btnrun"
        Me.btnrun.Size = New System.Drawing.Size(75, 23)
        Me.btnrun.TabIndex = 3
        Me.btnrun.Text = "Run"
        Me.btnrun.UseVisualStyleBackColor = True
        Me.btnrun.Visible = False
        '
        'btndownload
        '
        Me.btndownload.Location = New System.Drawing.Point(363, 86)
        Me.btndownload.Name = "btndownload"
        Me.btndownload.Size = New System.Drawing.Size(75, 23)
        Me.btndownload.TabIndex = 2
        Me.btndownload.Text = "Download"
        Me.btndownload.UseVisualStyleBackColor = True
        '
        'btnwperase
        '
        Me.btnwperase.Location = New System.Drawing.Point(120, 86)
        Me.btnwperase.Name = "btnwperase"
        Me.btnwperase.Size = New System.Drawing.Size(75, 23)
        Me.btnwperase.TabIndex = 1
        Me.btnwperase.Text = "WP Erase"
        Me.btnwperase.UseVisualStyleBackColor = True
        Me.btnwperase.Visible = False
        '
        'Progress
        '
        Me.Progress.Location = New System.Drawing.Point(15, 31)
        Me.Progress.Name = "Progress"
        Me.Progress.Size = New System.Drawing.Size(439, 23)
        Me.Progress.TabIndex = 0
        '
        'btnexit
        '
        Me.btnexit.Location = New System.Drawing.Point(386, 298)
        Me.btnexit.Name = "btnexit"
        Me.btnexit.Size = New System.Drawing.Size(75, 23)
        Me.btnexit.TabIndex = 3
        Me.btnexit.Text = "Exit"
        Me.btnexit.UseVisualStyleBackColor = True
        Me.btnexit.Visible = False
        '
        'SerialPort
        '
        Me.SerialPort.ReadTimeout = 300
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(242, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(242, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 5
        '
        'frmmain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(556, 366)
        Me.Controls.Add(Me.btnexit)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmmain"
        Me.Text = "SYTAVEL-Line Bootloader"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnconnect As System.Windows.Forms.Button
    Friend WithEvents btnbrowse As System.Windows.Forms.Button
    Friend WithEvents txtfilepath As System.Windows.Forms.TextBox
    Friend WithEvents cmbport As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Progress As System.Windows.Forms.ProgressBar
    Friend WithEvents btndownload As System.Windows.Forms.Button
    Friend WithEvents btnwperase As System.Windows.Forms.Button
    Friend WithEvents btnrun As System.Windows.Forms.Button
    Friend WithEvents btnexit As System.Windows.Forms.Button
    Friend WithEvents SerialPort As System.IO.Ports.SerialPort
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkrun As System.Windows.Forms.CheckBox
    Friend WithEvents btnerase As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
