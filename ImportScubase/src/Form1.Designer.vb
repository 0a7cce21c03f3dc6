<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnRead = New System.Windows.Forms.Button
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optMetric = New System.Windows.Forms.RadioButton
        Me.optImperial = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnNext = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.lblInfo = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.optSQL2008 = New System.Windows.Forms.RadioButton
        Me.optSQL2012 = New System.Windows.Forms.RadioButton
        Me.cmbDatabase = New System.Windows.Forms.ComboBox
        Me.cmbServer = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnBrowse2 = New System.Windows.Forms.Button
        Me.txtAlreVo = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnSelNone = New System.Windows.Forms.Button
        Me.btnSelAll = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.chkImpBuddy = New System.Windows.Forms.CheckBox
        Me.chkImpTrip = New System.Windows.Forms.CheckBox
        Me.chkImpEquipment = New System.Windows.Forms.CheckBox
        Me.chkImpPlace = New System.Windows.Forms.CheckBox
        Me.chkKeepNumber = New System.Windows.Forms.CheckBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtProt = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(88, 104)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(112, 24)
        Me.btnRead.TabIndex = 0
        Me.btnRead.Text = "Connect"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(32, 16)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox1.Size = New System.Drawing.Size(160, 199)
        Me.ListBox1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Server:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Database:"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(408, 24)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 24)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Cancel"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Enabled = False
        Me.btnBack.Location = New System.Drawing.Point(208, 24)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(88, 24)
        Me.btnBack.TabIndex = 7
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optMetric)
        Me.GroupBox1.Controls.Add(Me.optImperial)
        Me.GroupBox1.Location = New System.Drawing.Point(40, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(216, 104)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Units of your Scubase Logbook"
        '
        'optMetric
        '
        Me.optMetric.AutoSize = True
        Me.optMetric.Location = New System.Drawing.Point(32, 56)
        Me.optMetric.Name = "optMetric"
        Me.optMetric.Size = New System.Drawing.Size(54, 17)
        Me.optMetric.TabIndex = 1
        Me.optMetric.TabStop = True
        Me.optMetric.Text = "Metric"
        Me.optMetric.UseVisualStyleBackColor = True
        '
        'optImperial
        '
        Me.optImperial.AutoSize = True
        Me.optImperial.Checked = True
        Me.optImperial.Location = New System.Drawing.Point(32, 32)
        Me.optImperial.Name = "optImperial"
        Me.optImperial.Size = New System.Drawing.Size(61, 17)
        Me.optImperial.TabIndex = 0
        Me.optImperial.TabStop = True
        Me.optImperial.Text = "Imperial"
        Me.optImperial.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnNext)
        Me.GroupBox2.Controls.Add(Me.btnClose)
        Me.GroupBox2.Controls.Add(Me.btnBack)
        Me.GroupBox2.Location = New System.Drawing.Point(-8, 304)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(512, 64)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        '
        'btnNext
        '
        Me.btnNext.Enabled = False
        Me.btnNext.Location = New System.Drawing.Point(304, 24)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(88, 24)
        Me.btnNext.TabIndex = 0
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.White
        Me.GroupBox3.Controls.Add(Me.lblInfo)
        Me.GroupBox3.Controls.Add(Me.PictureBox1)
        Me.GroupBox3.Location = New System.Drawing.Point(-8, -16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(512, 80)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GroupBox3"
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(40, 32)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(273, 13)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Enter the connection informations and click on 'Connect'"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(424, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(69, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optSQL2008)
        Me.Panel1.Controls.Add(Me.optSQL2012)
        Me.Panel1.Controls.Add(Me.cmbDatabase)
        Me.Panel1.Controls.Add(Me.cmbServer)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.btnBrowse2)
        Me.Panel1.Controls.Add(Me.txtAlreVo)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.btnBrowse)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnRead)
        Me.Panel1.Location = New System.Drawing.Point(0, 72)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(496, 224)
        Me.Panel1.TabIndex = 11
        '
        'optSQL2008
        '
        Me.optSQL2008.AutoSize = True
        Me.optSQL2008.Location = New System.Drawing.Point(224, 8)
        Me.optSQL2008.Name = "optSQL2008"
        Me.optSQL2008.Size = New System.Drawing.Size(142, 17)
        Me.optSQL2008.TabIndex = 19
        Me.optSQL2008.TabStop = True
        Me.optSQL2008.Text = "SQL Server 2008 / 2005"
        Me.optSQL2008.UseVisualStyleBackColor = True
        '
        'optSQL2012
        '
        Me.optSQL2012.AutoSize = True
        Me.optSQL2012.Checked = True
        Me.optSQL2012.Location = New System.Drawing.Point(88, 8)
        Me.optSQL2012.Name = "optSQL2012"
        Me.optSQL2012.Size = New System.Drawing.Size(107, 17)
        Me.optSQL2012.TabIndex = 18
        Me.optSQL2012.TabStop = True
        Me.optSQL2012.Text = "SQL Server 2012"
        Me.optSQL2012.UseVisualStyleBackColor = True
        '
        'cmbDatabase
        '
        Me.cmbDatabase.FormattingEnabled = True
        Me.cmbDatabase.Location = New System.Drawing.Point(88, 72)
        Me.cmbDatabase.Name = "cmbDatabase"
        Me.cmbDatabase.Size = New System.Drawing.Size(360, 21)
        Me.cmbDatabase.TabIndex = 17
        '
        'cmbServer
        '
        Me.cmbServer.FormattingEnabled = True
        Me.cmbServer.Location = New System.Drawing.Point(88, 40)
        Me.cmbServer.Name = "cmbServer"
        Me.cmbServer.Size = New System.Drawing.Size(384, 21)
        Me.cmbServer.TabIndex = 14
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(88, 160)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(367, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Select the Diving Log 5.0 logbook file in which the dives should be imported."
        '
        'btnBrowse2
        '
        Me.btnBrowse2.Location = New System.Drawing.Point(448, 184)
        Me.btnBrowse2.Name = "btnBrowse2"
        Me.btnBrowse2.Size = New System.Drawing.Size(24, 20)
        Me.btnBrowse2.TabIndex = 10
        Me.btnBrowse2.Text = "..."
        Me.btnBrowse2.UseVisualStyleBackColor = True
        '
        'txtAlreVo
        '
        Me.txtAlreVo.Location = New System.Drawing.Point(88, 184)
        Me.txtAlreVo.Name = "txtAlreVo"
        Me.txtAlreVo.Size = New System.Drawing.Size(360, 20)
        Me.txtAlreVo.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 184)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Logbook:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(216, 112)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Dives in logbook:"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(448, 72)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(24, 20)
        Me.btnBrowse.TabIndex = 6
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnSelNone)
        Me.Panel2.Controls.Add(Me.btnSelAll)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.ListBox1)
        Me.Panel2.Location = New System.Drawing.Point(0, 72)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(496, 224)
        Me.Panel2.TabIndex = 12
        '
        'btnSelNone
        '
        Me.btnSelNone.Location = New System.Drawing.Point(336, 160)
        Me.btnSelNone.Name = "btnSelNone"
        Me.btnSelNone.Size = New System.Drawing.Size(104, 24)
        Me.btnSelNone.TabIndex = 6
        Me.btnSelNone.Text = "Select None"
        Me.btnSelNone.UseVisualStyleBackColor = True
        '
        'btnSelAll
        '
        Me.btnSelAll.Location = New System.Drawing.Point(224, 160)
        Me.btnSelAll.Name = "btnSelAll"
        Me.btnSelAll.Size = New System.Drawing.Size(104, 24)
        Me.btnSelAll.TabIndex = 5
        Me.btnSelAll.Text = "Select All"
        Me.btnSelAll.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(224, 128)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(134, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "%1 of %2 Dive(s) Selected."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(224, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(139, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "(Select with Ctrl or Shift key)"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(224, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(248, 56)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Please choose the dives you would like to import into Diving Log. The dives will " & _
            "be numbered sequentially in Diving Log independently of this list."
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkImpBuddy)
        Me.Panel3.Controls.Add(Me.chkImpTrip)
        Me.Panel3.Controls.Add(Me.chkImpEquipment)
        Me.Panel3.Controls.Add(Me.chkImpPlace)
        Me.Panel3.Controls.Add(Me.chkKeepNumber)
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Location = New System.Drawing.Point(0, 72)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(496, 224)
        Me.Panel3.TabIndex = 13
        '
        'chkImpBuddy
        '
        Me.chkImpBuddy.AutoSize = True
        Me.chkImpBuddy.Location = New System.Drawing.Point(280, 96)
        Me.chkImpBuddy.Name = "chkImpBuddy"
        Me.chkImpBuddy.Size = New System.Drawing.Size(113, 17)
        Me.chkImpBuddy.TabIndex = 13
        Me.chkImpBuddy.Text = "Import buddy table"
        Me.chkImpBuddy.UseVisualStyleBackColor = True
        '
        'chkImpTrip
        '
        Me.chkImpTrip.AutoSize = True
        Me.chkImpTrip.Location = New System.Drawing.Point(280, 144)
        Me.chkImpTrip.Name = "chkImpTrip"
        Me.chkImpTrip.Size = New System.Drawing.Size(98, 17)
        Me.chkImpTrip.TabIndex = 12
        Me.chkImpTrip.Text = "Import trip table"
        Me.chkImpTrip.UseVisualStyleBackColor = True
        '
        'chkImpEquipment
        '
        Me.chkImpEquipment.AutoSize = True
        Me.chkImpEquipment.Location = New System.Drawing.Point(280, 120)
        Me.chkImpEquipment.Name = "chkImpEquipment"
        Me.chkImpEquipment.Size = New System.Drawing.Size(133, 17)
        Me.chkImpEquipment.TabIndex = 11
        Me.chkImpEquipment.Text = "Import equipment table"
        Me.chkImpEquipment.UseVisualStyleBackColor = True
        '
        'chkImpPlace
        '
        Me.chkImpPlace.AutoSize = True
        Me.chkImpPlace.Location = New System.Drawing.Point(280, 72)
        Me.chkImpPlace.Name = "chkImpPlace"
        Me.chkImpPlace.Size = New System.Drawing.Size(123, 17)
        Me.chkImpPlace.TabIndex = 10
        Me.chkImpPlace.Text = "Import dive site table"
        Me.chkImpPlace.UseVisualStyleBackColor = True
        '
        'chkKeepNumber
        '
        Me.chkKeepNumber.AutoSize = True
        Me.chkKeepNumber.Location = New System.Drawing.Point(280, 40)
        Me.chkKeepNumber.Name = "chkKeepNumber"
        Me.chkKeepNumber.Size = New System.Drawing.Size(185, 17)
        Me.chkKeepNumber.TabIndex = 9
        Me.chkKeepNumber.Text = "Keep dive numbers from Scubase"
        Me.chkKeepNumber.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label11)
        Me.Panel4.Controls.Add(Me.Label10)
        Me.Panel4.Controls.Add(Me.Label9)
        Me.Panel4.Controls.Add(Me.txtProt)
        Me.Panel4.Location = New System.Drawing.Point(0, 72)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(496, 224)
        Me.Panel4.TabIndex = 8
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(288, 96)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(86, 13)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Import Complete!"
        Me.Label11.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(288, 64)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(133, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "%1 of %2 Dive(s) Imported."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(32, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(49, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Protocol:"
        '
        'txtProt
        '
        Me.txtProt.BackColor = System.Drawing.SystemColors.Window
        Me.txtProt.Location = New System.Drawing.Point(32, 48)
        Me.txtProt.Multiline = True
        Me.txtProt.Name = "txtProt"
        Me.txtProt.ReadOnly = True
        Me.txtProt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtProt.Size = New System.Drawing.Size(224, 160)
        Me.txtProt.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 359)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import Scubase"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optImperial As System.Windows.Forms.RadioButton
    Friend WithEvents optMetric As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSelAll As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSelNone As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnBrowse2 As System.Windows.Forms.Button
    Friend WithEvents txtAlreVo As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtProt As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkKeepNumber As System.Windows.Forms.CheckBox
    Friend WithEvents cmbServer As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents optSQL2008 As System.Windows.Forms.RadioButton
    Friend WithEvents optSQL2012 As System.Windows.Forms.RadioButton
    Friend WithEvents chkImpBuddy As System.Windows.Forms.CheckBox
    Friend WithEvents chkImpTrip As System.Windows.Forms.CheckBox
    Friend WithEvents chkImpEquipment As System.Windows.Forms.CheckBox
    Friend WithEvents chkImpPlace As System.Windows.Forms.CheckBox

End Class
