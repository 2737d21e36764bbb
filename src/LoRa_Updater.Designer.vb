<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoRa_Updater
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Button_Start = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label_Status = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TextBox_binary_name = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button_dialog_bin_name = New System.Windows.Forms.Button()
        Me.TextBox_header_name = New System.Windows.Forms.TextBox()
        Me.Button_dialog_header_name = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox_Log = New System.Windows.Forms.TextBox()
        Me.ProgressBar_Update = New System.Windows.Forms.ProgressBar()
        Me.ComboBox_Port = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Button_Start
        '
        Me.Button_Start.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button_Start.Location = New System.Drawing.Point(679, 244)
        Me.Button_Start.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_Start.Name = "Button_Start"
        Me.Button_Start.Size = New System.Drawing.Size(145, 46)
        Me.Button_Start.TabIndex = 1
        Me.Button_Start.Text = "Update"
        Me.Button_Start.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(675, 138)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 19)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "COM Port"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(36, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(259, 34)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "LR1110 Updater"
        '
        'Label_Status
        '
        Me.Label_Status.AutoSize = True
        Me.Label_Status.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label_Status.Location = New System.Drawing.Point(61, 271)
        Me.Label_Status.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Status.Name = "Label_Status"
        Me.Label_Status.Size = New System.Drawing.Size(60, 30)
        Me.Label_Status.TabIndex = 8
        Me.Label_Status.Text = "Idle"
        '
        'TextBox_binary_name
        '
        Me.TextBox_binary_name.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_binary_name.Location = New System.Drawing.Point(43, 128)
        Me.TextBox_binary_name.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_binary_name.Name = "TextBox_binary_name"
        Me.TextBox_binary_name.Size = New System.Drawing.Size(383, 24)
        Me.TextBox_binary_name.TabIndex = 11
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = """Bunary File|*.bin"""
        '
        'Button_dialog_bin_name
        '
        Me.Button_dialog_bin_name.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button_dialog_bin_name.Location = New System.Drawing.Point(448, 128)
        Me.Button_dialog_bin_name.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_dialog_bin_name.Name = "Button_dialog_bin_name"
        Me.Button_dialog_bin_name.Size = New System.Drawing.Size(88, 29)
        Me.Button_dialog_bin_name.TabIndex = 12
        Me.Button_dialog_bin_name.Text = "Browse"
        Me.Button_dialog_bin_name.UseVisualStyleBackColor = True
        '
        'TextBox_header_name
        '
        Me.TextBox_header_name.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_header_name.Location = New System.Drawing.Point(43, 215)
        Me.TextBox_header_name.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_header_name.Name = "TextBox_header_name"
        Me.TextBox_header_name.Size = New System.Drawing.Size(383, 24)
        Me.TextBox_header_name.TabIndex = 13
        '
        'Button_dialog_header_name
        '
        Me.Button_dialog_header_name.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button_dialog_header_name.Location = New System.Drawing.Point(448, 216)
        Me.Button_dialog_header_name.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_dialog_header_name.Name = "Button_dialog_header_name"
        Me.Button_dialog_header_name.Size = New System.Drawing.Size(88, 29)
        Me.Button_dialog_header_name.TabIndex = 14
        Me.Button_dialog_header_name.Text = "Browse"
        Me.Button_dialog_header_name.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(37, 100)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 24)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Binary file"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(37, 188)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(127, 24)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Header file"
        '
        'TextBox_Log
        '
        Me.TextBox_Log.Location = New System.Drawing.Point(16, 376)
        Me.TextBox_Log.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_Log.Multiline = True
        Me.TextBox_Log.Name = "TextBox_Log"
        Me.TextBox_Log.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Log.Size = New System.Drawing.Size(663, 246)
        Me.TextBox_Log.TabIndex = 17
        '
        'ProgressBar_Update
        '
        Me.ProgressBar_Update.Location = New System.Drawing.Point(43, 305)
        Me.ProgressBar_Update.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ProgressBar_Update.Name = "ProgressBar_Update"
        Me.ProgressBar_Update.Size = New System.Drawing.Size(605, 31)
        Me.ProgressBar_Update.TabIndex = 18
        '
        'ComboBox_Port
        '
        Me.ComboBox_Port.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboBox_Port.FormattingEnabled = True
        Me.ComboBox_Port.Location = New System.Drawing.Point(679, 160)
        Me.ComboBox_Port.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ComboBox_Port.Name = "ComboBox_Port"
        Me.ComboBox_Port.Size = New System.Drawing.Size(176, 27)
        Me.ComboBox_Port.TabIndex = 20
        '
        'LoRa_Updater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(888, 639)
        Me.Controls.Add(Me.ComboBox_Port)
        Me.Controls.Add(Me.ProgressBar_Update)
        Me.Controls.Add(Me.TextBox_Log)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button_dialog_header_name)
        Me.Controls.Add(Me.TextBox_header_name)
        Me.Controls.Add(Me.Button_dialog_bin_name)
        Me.Controls.Add(Me.TextBox_binary_name)
        Me.Controls.Add(Me.Label_Status)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button_Start)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "LoRa_Updater"
        Me.Text = "LR1110 Updater"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Button_Start As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label_Status As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextBox_binary_name As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button_dialog_bin_name As System.Windows.Forms.Button
    Friend WithEvents TextBox_header_name As System.Windows.Forms.TextBox
    Friend WithEvents Button_dialog_header_name As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Log As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar_Update As System.Windows.Forms.ProgressBar
    Friend WithEvents ComboBox_Port As System.Windows.Forms.ComboBox

End Class
