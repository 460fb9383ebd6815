<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.btnSendData = New System.Windows.Forms.Button()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lstCOMPorts = New System.Windows.Forms.ComboBox()
        Me.txtDataReceived = New System.Windows.Forms.TextBox()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtData2 = New System.Windows.Forms.TextBox()
        Me.txtDataReceived2 = New System.Windows.Forms.TextBox()
        Me.lstCOMPorts2 = New System.Windows.Forms.ComboBox()
        Me.btnClose2 = New System.Windows.Forms.Button()
        Me.btnConnect2 = New System.Windows.Forms.Button()
        Me.btnSendData2 = New System.Windows.Forms.Button()
        Me.SerialPort2 = New System.IO.Ports.SerialPort(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSendData_CL = New System.Windows.Forms.Button()
        Me.btnSendData_CL2 = New System.Windows.Forms.Button()
        Me.ButtonF1_1 = New System.Windows.Forms.Button()
        Me.ButtonF1_2 = New System.Windows.Forms.Button()
        Me.ButtonF2_1 = New System.Windows.Forms.Button()
        Me.ButtonF2_2 = New System.Windows.Forms.Button()
        Me.ButtonF3_1 = New System.Windows.Forms.Button()
        Me.ButtonF4_1 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox_T2 = New System.Windows.Forms.TextBox()
        Me.TextBox_T1 = New System.Windows.Forms.TextBox()
        Me.ButtonF5_1 = New System.Windows.Forms.Button()
        Me.ButtonF6_1 = New System.Windows.Forms.Button()
        Me.ButtonF7_1 = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnSendData
        '
        Me.btnSendData.Location = New System.Drawing.Point(16, 54)
        Me.btnSendData.Name = "btnSendData"
        Me.btnSendData.Size = New System.Drawing.Size(68, 33)
        Me.btnSendData.TabIndex = 0
        Me.btnSendData.Text = "Send Data vbCrLf無し"
        Me.btnSendData.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(16, 25)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(68, 21)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Enabled = False
        Me.btnClose.Location = New System.Drawing.Point(217, 24)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 21)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lstCOMPorts
        '
        Me.lstCOMPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstCOMPorts.FormattingEnabled = True
        Me.lstCOMPorts.Location = New System.Drawing.Point(90, 25)
        Me.lstCOMPorts.Name = "lstCOMPorts"
        Me.lstCOMPorts.Size = New System.Drawing.Size(121, 20)
        Me.lstCOMPorts.TabIndex = 3
        '
        'txtDataReceived
        '
        Me.txtDataReceived.Location = New System.Drawing.Point(16, 120)
        Me.txtDataReceived.Multiline = True
        Me.txtDataReceived.Name = "txtDataReceived"
        Me.txtDataReceived.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDataReceived.Size = New System.Drawing.Size(426, 277)
        Me.txtDataReceived.TabIndex = 4
        '
        'txtData
        '
        Me.txtData.Location = New System.Drawing.Point(78, 95)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(364, 19)
        Me.txtData.TabIndex = 5
        '
        'SerialPort1
        '
        Me.SerialPort1.BaudRate = 115200
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 10
        '
        'txtData2
        '
        Me.txtData2.Location = New System.Drawing.Point(556, 95)
        Me.txtData2.Name = "txtData2"
        Me.txtData2.Size = New System.Drawing.Size(207, 19)
        Me.txtData2.TabIndex = 11
        '
        'txtDataReceived2
        '
        Me.txtDataReceived2.Location = New System.Drawing.Point(465, 120)
        Me.txtDataReceived2.Multiline = True
        Me.txtDataReceived2.Name = "txtDataReceived2"
        Me.txtDataReceived2.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDataReceived2.Size = New System.Drawing.Size(298, 277)
        Me.txtDataReceived2.TabIndex = 10
        '
        'lstCOMPorts2
        '
        Me.lstCOMPorts2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstCOMPorts2.FormattingEnabled = True
        Me.lstCOMPorts2.Location = New System.Drawing.Point(561, 25)
        Me.lstCOMPorts2.Name = "lstCOMPorts2"
        Me.lstCOMPorts2.Size = New System.Drawing.Size(121, 20)
        Me.lstCOMPorts2.TabIndex = 9
        '
        'btnClose2
        '
        Me.btnClose2.Enabled = False
        Me.btnClose2.Location = New System.Drawing.Point(688, 25)
        Me.btnClose2.Name = "btnClose2"
        Me.btnClose2.Size = New System.Drawing.Size(75, 21)
        Me.btnClose2.TabIndex = 8
        Me.btnClose2.Text = "Close"
        Me.btnClose2.UseVisualStyleBackColor = True
        '
        'btnConnect2
        '
        Me.btnConnect2.Location = New System.Drawing.Point(475, 25)
        Me.btnConnect2.Name = "btnConnect2"
        Me.btnConnect2.Size = New System.Drawing.Size(75, 21)
        Me.btnConnect2.TabIndex = 7
        Me.btnConnect2.Text = "Connect"
        Me.btnConnect2.UseVisualStyleBackColor = True
        '
        'btnSendData2
        '
        Me.btnSendData2.Location = New System.Drawing.Point(475, 56)
        Me.btnSendData2.Name = "btnSendData2"
        Me.btnSendData2.Size = New System.Drawing.Size(75, 33)
        Me.btnSendData2.TabIndex = 6
        Me.btnSendData2.Text = "Send Data vbCrLf無し"
        Me.btnSendData2.UseVisualStyleBackColor = True
        '
        'SerialPort2
        '
        Me.SerialPort2.BaudRate = 115200
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 12)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Send Data"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(492, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 12)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Send Data"
        '
        'btnSendData_CL
        '
        Me.btnSendData_CL.Location = New System.Drawing.Point(90, 54)
        Me.btnSendData_CL.Name = "btnSendData_CL"
        Me.btnSendData_CL.Size = New System.Drawing.Size(68, 33)
        Me.btnSendData_CL.TabIndex = 14
        Me.btnSendData_CL.Text = "Send Data vbCrLf有り"
        Me.btnSendData_CL.UseVisualStyleBackColor = True
        '
        'btnSendData_CL2
        '
        Me.btnSendData_CL2.Location = New System.Drawing.Point(556, 56)
        Me.btnSendData_CL2.Name = "btnSendData_CL2"
        Me.btnSendData_CL2.Size = New System.Drawing.Size(75, 33)
        Me.btnSendData_CL2.TabIndex = 15
        Me.btnSendData_CL2.Text = "Send Data vbCrLf有り"
        Me.btnSendData_CL2.UseVisualStyleBackColor = True
        '
        'ButtonF1_1
        '
        Me.ButtonF1_1.Location = New System.Drawing.Point(164, 56)
        Me.ButtonF1_1.Name = "ButtonF1_1"
        Me.ButtonF1_1.Size = New System.Drawing.Size(40, 33)
        Me.ButtonF1_1.TabIndex = 16
        Me.ButtonF1_1.Text = "F1 機能"
        Me.ButtonF1_1.UseVisualStyleBackColor = True
        '
        'ButtonF1_2
        '
        Me.ButtonF1_2.Location = New System.Drawing.Point(637, 56)
        Me.ButtonF1_2.Name = "ButtonF1_2"
        Me.ButtonF1_2.Size = New System.Drawing.Size(40, 33)
        Me.ButtonF1_2.TabIndex = 17
        Me.ButtonF1_2.Text = "F1 機能"
        Me.ButtonF1_2.UseVisualStyleBackColor = True
        '
        'ButtonF2_1
        '
        Me.ButtonF2_1.Location = New System.Drawing.Point(210, 56)
        Me.ButtonF2_1.Name = "ButtonF2_1"
        Me.ButtonF2_1.Size = New System.Drawing.Size(39, 33)
        Me.ButtonF2_1.TabIndex = 18
        Me.ButtonF2_1.Text = "F2 機能"
        Me.ButtonF2_1.UseVisualStyleBackColor = True
        '
        'ButtonF2_2
        '
        Me.ButtonF2_2.Location = New System.Drawing.Point(683, 56)
        Me.ButtonF2_2.Name = "ButtonF2_2"
        Me.ButtonF2_2.Size = New System.Drawing.Size(39, 33)
        Me.ButtonF2_2.TabIndex = 19
        Me.ButtonF2_2.Text = "F2 機能"
        Me.ButtonF2_2.UseVisualStyleBackColor = True
        '
        'ButtonF3_1
        '
        Me.ButtonF3_1.Location = New System.Drawing.Point(255, 56)
        Me.ButtonF3_1.Name = "ButtonF3_1"
        Me.ButtonF3_1.Size = New System.Drawing.Size(37, 33)
        Me.ButtonF3_1.TabIndex = 20
        Me.ButtonF3_1.Text = "F3 機能"
        Me.ButtonF3_1.UseVisualStyleBackColor = True
        '
        'ButtonF4_1
        '
        Me.ButtonF4_1.Location = New System.Drawing.Point(298, 56)
        Me.ButtonF4_1.Name = "ButtonF4_1"
        Me.ButtonF4_1.Size = New System.Drawing.Size(37, 33)
        Me.ButtonF4_1.TabIndex = 21
        Me.ButtonF4_1.Text = "F4 機能"
        Me.ButtonF4_1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(305, 26)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(52, 19)
        Me.TextBox1.TabIndex = 22
        Me.TextBox1.Text = "3"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(294, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 12)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "F4,5,6ディレイ(S)"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "(*.txt)|*.txt"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(463, 418)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 12)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "時刻"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 415)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 12)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "時刻"
        '
        'TextBox_T2
        '
        Me.TextBox_T2.Location = New System.Drawing.Point(520, 415)
        Me.TextBox_T2.Name = "TextBox_T2"
        Me.TextBox_T2.Size = New System.Drawing.Size(243, 19)
        Me.TextBox_T2.TabIndex = 25
        '
        'TextBox_T1
        '
        Me.TextBox_T1.Location = New System.Drawing.Point(78, 415)
        Me.TextBox_T1.Name = "TextBox_T1"
        Me.TextBox_T1.Size = New System.Drawing.Size(364, 19)
        Me.TextBox_T1.TabIndex = 24
        '
        'ButtonF5_1
        '
        Me.ButtonF5_1.Location = New System.Drawing.Point(341, 56)
        Me.ButtonF5_1.Name = "ButtonF5_1"
        Me.ButtonF5_1.Size = New System.Drawing.Size(37, 33)
        Me.ButtonF5_1.TabIndex = 28
        Me.ButtonF5_1.Text = "F5 機能"
        Me.ButtonF5_1.UseVisualStyleBackColor = True
        '
        'ButtonF6_1
        '
        Me.ButtonF6_1.Location = New System.Drawing.Point(384, 56)
        Me.ButtonF6_1.Name = "ButtonF6_1"
        Me.ButtonF6_1.Size = New System.Drawing.Size(37, 33)
        Me.ButtonF6_1.TabIndex = 29
        Me.ButtonF6_1.Text = "F6 機能"
        Me.ButtonF6_1.UseVisualStyleBackColor = True
        '
        'ButtonF7_1
        '
        Me.ButtonF7_1.Location = New System.Drawing.Point(427, 56)
        Me.ButtonF7_1.Name = "ButtonF7_1"
        Me.ButtonF7_1.Size = New System.Drawing.Size(37, 33)
        Me.ButtonF7_1.TabIndex = 30
        Me.ButtonF7_1.Text = "F7 機能"
        Me.ButtonF7_1.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(384, 27)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(52, 19)
        Me.TextBox2.TabIndex = 31
        Me.TextBox2.Text = "01"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(384, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(69, 12)
        Me.Label6.TabIndex = 32
        Me.Label6.Text = "F7識別コード"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(775, 446)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.ButtonF7_1)
        Me.Controls.Add(Me.ButtonF6_1)
        Me.Controls.Add(Me.ButtonF5_1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBox_T2)
        Me.Controls.Add(Me.TextBox_T1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.ButtonF4_1)
        Me.Controls.Add(Me.ButtonF3_1)
        Me.Controls.Add(Me.ButtonF2_2)
        Me.Controls.Add(Me.ButtonF2_1)
        Me.Controls.Add(Me.ButtonF1_2)
        Me.Controls.Add(Me.ButtonF1_1)
        Me.Controls.Add(Me.btnSendData_CL2)
        Me.Controls.Add(Me.btnSendData_CL)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtData2)
        Me.Controls.Add(Me.txtDataReceived2)
        Me.Controls.Add(Me.lstCOMPorts2)
        Me.Controls.Add(Me.btnClose2)
        Me.Controls.Add(Me.btnConnect2)
        Me.Controls.Add(Me.btnSendData2)
        Me.Controls.Add(Me.txtData)
        Me.Controls.Add(Me.txtDataReceived)
        Me.Controls.Add(Me.lstCOMPorts)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.btnSendData)
        Me.Name = "Form1"
        Me.Text = "Win-PingPong"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSendData As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lstCOMPorts As System.Windows.Forms.ComboBox
    Friend WithEvents txtDataReceived As System.Windows.Forms.TextBox
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtData2 As System.Windows.Forms.TextBox
    Friend WithEvents txtDataReceived2 As System.Windows.Forms.TextBox
    Friend WithEvents lstCOMPorts2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnClose2 As System.Windows.Forms.Button
    Friend WithEvents btnConnect2 As System.Windows.Forms.Button
    Friend WithEvents btnSendData2 As System.Windows.Forms.Button
    Friend WithEvents SerialPort2 As System.IO.Ports.SerialPort
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSendData_CL As System.Windows.Forms.Button
    Friend WithEvents btnSendData_CL2 As System.Windows.Forms.Button
    Friend WithEvents ButtonF1_1 As System.Windows.Forms.Button
    Friend WithEvents ButtonF1_2 As System.Windows.Forms.Button
    Friend WithEvents ButtonF2_1 As System.Windows.Forms.Button
    Friend WithEvents ButtonF2_2 As System.Windows.Forms.Button
    Friend WithEvents ButtonF3_1 As System.Windows.Forms.Button
    Friend WithEvents ButtonF4_1 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox_T2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_T1 As System.Windows.Forms.TextBox
    Friend WithEvents ButtonF5_1 As System.Windows.Forms.Button
    Friend WithEvents ButtonF6_1 As System.Windows.Forms.Button
    Friend WithEvents ButtonF7_1 As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
