<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstall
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstall))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.btnPathChange = New System.Windows.Forms.Button()
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.dlgPath = New System.Windows.Forms.FolderBrowserDialog()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.lblDownloadStatus = New System.Windows.Forms.Label()
        Me.pgbDownLoadFile = New System.Windows.Forms.ProgressBar()
        Me.pgbFilesCount = New System.Windows.Forms.ProgressBar()
        Me.tmrDownload = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(342, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Installer dans:"
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(343, 149)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(119, 13)
        Me.lblPath.TabIndex = 2
        Me.lblPath.Text = "C:\Champollion\2017\2"
        '
        'btnPathChange
        '
        Me.btnPathChange.Location = New System.Drawing.Point(342, 179)
        Me.btnPathChange.Name = "btnPathChange"
        Me.btnPathChange.Size = New System.Drawing.Size(128, 34)
        Me.btnPathChange.TabIndex = 3
        Me.btnPathChange.Text = "Changer de répertoire"
        Me.btnPathChange.UseVisualStyleBackColor = True
        '
        'btnInstall
        '
        Me.btnInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstall.Location = New System.Drawing.Point(644, 377)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(128, 34)
        Me.btnInstall.TabIndex = 5
        Me.btnInstall.Text = "Installer >>"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'dlgPath
        '
        Me.dlgPath.Description = "Choisissez l'endroit où installer Champollion 2.0"
        Me.dlgPath.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(325, 400)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(342, 12)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(430, 85)
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'lblDownloadStatus
        '
        Me.lblDownloadStatus.Location = New System.Drawing.Point(343, 230)
        Me.lblDownloadStatus.Name = "lblDownloadStatus"
        Me.lblDownloadStatus.Size = New System.Drawing.Size(429, 86)
        Me.lblDownloadStatus.TabIndex = 8
        Me.lblDownloadStatus.Text = "Téléchargement en cours"
        Me.lblDownloadStatus.Visible = False
        '
        'pgbDownLoadFile
        '
        Me.pgbDownLoadFile.Location = New System.Drawing.Point(342, 319)
        Me.pgbDownLoadFile.Name = "pgbDownLoadFile"
        Me.pgbDownLoadFile.Size = New System.Drawing.Size(429, 23)
        Me.pgbDownLoadFile.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbDownLoadFile.TabIndex = 9
        Me.pgbDownLoadFile.Visible = False
        '
        'pgbFilesCount
        '
        Me.pgbFilesCount.Location = New System.Drawing.Point(342, 348)
        Me.pgbFilesCount.Name = "pgbFilesCount"
        Me.pgbFilesCount.Size = New System.Drawing.Size(429, 23)
        Me.pgbFilesCount.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbFilesCount.TabIndex = 10
        Me.pgbFilesCount.Visible = False
        '
        'tmrDownload
        '
        '
        'frmInstall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Wheat
        Me.ClientSize = New System.Drawing.Size(784, 424)
        Me.Controls.Add(Me.pgbFilesCount)
        Me.Controls.Add(Me.pgbDownLoadFile)
        Me.Controls.Add(Me.lblDownloadStatus)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.btnPathChange)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInstall"
        Me.Text = "Champollion 2.0 - Installation"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents btnPathChange As System.Windows.Forms.Button
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents dlgPath As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDownloadStatus As System.Windows.Forms.Label
    Friend WithEvents pgbDownLoadFile As System.Windows.Forms.ProgressBar
    Friend WithEvents pgbFilesCount As System.Windows.Forms.ProgressBar
    Friend WithEvents tmrDownload As System.Windows.Forms.Timer
End Class
