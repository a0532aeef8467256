<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmHaupt
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHaupt))
        Me.lblSourceFolder = New System.Windows.Forms.Label()
        Me.lblDestinationFolder = New System.Windows.Forms.Label()
        Me.butConvert = New System.Windows.Forms.Button()
        Me.butDestinationFolder = New System.Windows.Forms.Button()
        Me.butSourceFolder = New System.Windows.Forms.Button()
        Me.chkWithSubFolders = New System.Windows.Forms.CheckBox()
        Me.lblCurConvertionInfo = New System.Windows.Forms.Label()
        Me.butStopConvertation = New System.Windows.Forms.Button()
        Me.txtDestinationFolder = New System.Windows.Forms.Label()
        Me.tbxSourceFolder = New System.Windows.Forms.Label()
        Me.chkConvertWithCADs = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblSourceFolder
        '
        Me.lblSourceFolder.Location = New System.Drawing.Point(14, 12)
        Me.lblSourceFolder.Name = "lblSourceFolder"
        Me.lblSourceFolder.Size = New System.Drawing.Size(117, 32)
        Me.lblSourceFolder.TabIndex = 0
        Me.lblSourceFolder.Text = "Source folder"
        '
        'lblDestinationFolder
        '
        Me.lblDestinationFolder.AutoSize = True
        Me.lblDestinationFolder.Location = New System.Drawing.Point(14, 46)
        Me.lblDestinationFolder.Name = "lblDestinationFolder"
        Me.lblDestinationFolder.Size = New System.Drawing.Size(115, 18)
        Me.lblDestinationFolder.TabIndex = 1
        Me.lblDestinationFolder.Text = "Destination folder"
        '
        'butConvert
        '
        Me.butConvert.Enabled = False
        Me.butConvert.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(98, Byte), Integer), CType(CType(156, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.butConvert.FlatAppearance.BorderSize = 3
        Me.butConvert.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butConvert.Location = New System.Drawing.Point(931, 79)
        Me.butConvert.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.butConvert.Name = "butConvert"
        Me.butConvert.Size = New System.Drawing.Size(159, 51)
        Me.butConvert.TabIndex = 5
        Me.butConvert.Text = "Convert"
        Me.butConvert.UseVisualStyleBackColor = True
        '
        'butDestinationFolder
        '
        Me.butDestinationFolder.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(98, Byte), Integer), CType(CType(156, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.butDestinationFolder.FlatAppearance.BorderSize = 2
        Me.butDestinationFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butDestinationFolder.Location = New System.Drawing.Point(931, 39)
        Me.butDestinationFolder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.butDestinationFolder.Name = "butDestinationFolder"
        Me.butDestinationFolder.Size = New System.Drawing.Size(159, 32)
        Me.butDestinationFolder.TabIndex = 6
        Me.butDestinationFolder.Text = "Browse"
        Me.butDestinationFolder.UseVisualStyleBackColor = True
        '
        'butSourceFolder
        '
        Me.butSourceFolder.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(98, Byte), Integer), CType(CType(156, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.butSourceFolder.FlatAppearance.BorderSize = 2
        Me.butSourceFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSourceFolder.Location = New System.Drawing.Point(931, 6)
        Me.butSourceFolder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.butSourceFolder.Name = "butSourceFolder"
        Me.butSourceFolder.Size = New System.Drawing.Size(159, 32)
        Me.butSourceFolder.TabIndex = 7
        Me.butSourceFolder.Text = "Browse"
        Me.butSourceFolder.UseVisualStyleBackColor = True
        '
        'chkWithSubFolders
        '
        Me.chkWithSubFolders.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkWithSubFolders.Location = New System.Drawing.Point(1096, 5)
        Me.chkWithSubFolders.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkWithSubFolders.Name = "chkWithSubFolders"
        Me.chkWithSubFolders.Size = New System.Drawing.Size(159, 33)
        Me.chkWithSubFolders.TabIndex = 8
        Me.chkWithSubFolders.Text = "With sub folders"
        Me.chkWithSubFolders.UseVisualStyleBackColor = True
        '
        'lblCurConvertionInfo
        '
        Me.lblCurConvertionInfo.Font = New System.Drawing.Font("Open Sans", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurConvertionInfo.Location = New System.Drawing.Point(138, 79)
        Me.lblCurConvertionInfo.Name = "lblCurConvertionInfo"
        Me.lblCurConvertionInfo.Size = New System.Drawing.Size(787, 51)
        Me.lblCurConvertionInfo.TabIndex = 9
        Me.lblCurConvertionInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'butStopConvertation
        '
        Me.butStopConvertation.Enabled = False
        Me.butStopConvertation.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.butStopConvertation.FlatAppearance.BorderSize = 3
        Me.butStopConvertation.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butStopConvertation.Location = New System.Drawing.Point(1096, 79)
        Me.butStopConvertation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.butStopConvertation.Name = "butStopConvertation"
        Me.butStopConvertation.Size = New System.Drawing.Size(159, 51)
        Me.butStopConvertation.TabIndex = 10
        Me.butStopConvertation.Text = "Stop"
        Me.butStopConvertation.UseVisualStyleBackColor = True
        '
        'txtDestinationFolder
        '
        Me.txtDestinationFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(63, Byte), Integer), CType(CType(83, Byte), Integer), CType(CType(90, Byte), Integer))
        Me.txtDestinationFolder.Location = New System.Drawing.Point(138, 39)
        Me.txtDestinationFolder.Name = "txtDestinationFolder"
        Me.txtDestinationFolder.Size = New System.Drawing.Size(787, 32)
        Me.txtDestinationFolder.TabIndex = 11
        Me.txtDestinationFolder.Text = "..."
        Me.txtDestinationFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxSourceFolder
        '
        Me.tbxSourceFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(63, Byte), Integer), CType(CType(83, Byte), Integer), CType(CType(90, Byte), Integer))
        Me.tbxSourceFolder.Location = New System.Drawing.Point(138, 6)
        Me.tbxSourceFolder.Name = "tbxSourceFolder"
        Me.tbxSourceFolder.Size = New System.Drawing.Size(787, 32)
        Me.tbxSourceFolder.TabIndex = 12
        Me.tbxSourceFolder.Text = "..."
        Me.tbxSourceFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkConvertWithCADs
        '
        Me.chkConvertWithCADs.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkConvertWithCADs.Location = New System.Drawing.Point(1096, 37)
        Me.chkConvertWithCADs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkConvertWithCADs.Name = "chkConvertWithCADs"
        Me.chkConvertWithCADs.Size = New System.Drawing.Size(159, 33)
        Me.chkConvertWithCADs.TabIndex = 13
        Me.chkConvertWithCADs.Text = "Convert with CAD's"
        Me.chkConvertWithCADs.UseVisualStyleBackColor = True
        '
        'frmHaupt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(31, Byte), Integer), CType(CType(56, Byte), Integer), CType(CType(63, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1262, 138)
        Me.Controls.Add(Me.chkConvertWithCADs)
        Me.Controls.Add(Me.tbxSourceFolder)
        Me.Controls.Add(Me.txtDestinationFolder)
        Me.Controls.Add(Me.butStopConvertation)
        Me.Controls.Add(Me.lblCurConvertionInfo)
        Me.Controls.Add(Me.chkWithSubFolders)
        Me.Controls.Add(Me.butSourceFolder)
        Me.Controls.Add(Me.butDestinationFolder)
        Me.Controls.Add(Me.butConvert)
        Me.Controls.Add(Me.lblDestinationFolder)
        Me.Controls.Add(Me.lblSourceFolder)
        Me.Font = New System.Drawing.Font("Open Sans", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHaupt"
        Me.Text = "Measurement routines converter"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblSourceFolder As Windows.Forms.Label
    Friend WithEvents lblDestinationFolder As Windows.Forms.Label
    Friend WithEvents butConvert As Windows.Forms.Button
    Friend WithEvents butDestinationFolder As Windows.Forms.Button
    Friend WithEvents butSourceFolder As Windows.Forms.Button
    Friend WithEvents chkWithSubFolders As Windows.Forms.CheckBox
    Friend WithEvents lblCurConvertionInfo As Windows.Forms.Label
    Friend WithEvents butStopConvertation As Windows.Forms.Button
    Friend WithEvents txtDestinationFolder As Windows.Forms.Label
    Friend WithEvents tbxSourceFolder As Windows.Forms.Label
    Friend WithEvents chkConvertWithCADs As Windows.Forms.CheckBox

End Class
