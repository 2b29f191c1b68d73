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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.設定ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.手動送信ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.終了ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerRetry = New System.Windows.Forms.Timer(Me.components)
        Me.TimerTransmit = New System.Windows.Forms.Timer(Me.components)
        Me.PingIntevalTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PingRetryTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BtnFtp = New System.Windows.Forms.Button()
        Me.btnCompress = New System.Windows.Forms.Button()
        Me.btnGetMDB = New System.Windows.Forms.Button()
        Me.BtnFTP受信 = New System.Windows.Forms.Button()
        Me.btnMDB更新 = New System.Windows.Forms.Button()
        Me.btn解凍 = New System.Windows.Forms.Button()
        Me.btnBaloon = New System.Windows.Forms.Button()
        Me.ballonTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btn送信スレッド = New System.Windows.Forms.Button()
        Me.btn受信スレッド = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.設定ToolStripMenuItem, Me.手動送信ToolStripMenuItem, Me.終了ToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(125, 70)
        '
        '設定ToolStripMenuItem
        '
        Me.設定ToolStripMenuItem.Name = "設定ToolStripMenuItem"
        Me.設定ToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.設定ToolStripMenuItem.Text = "設定"
        '
        '手動送信ToolStripMenuItem
        '
        Me.手動送信ToolStripMenuItem.Name = "手動送信ToolStripMenuItem"
        Me.手動送信ToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.手動送信ToolStripMenuItem.Text = "手動送信"
        '
        '終了ToolStripMenuItem
        '
        Me.終了ToolStripMenuItem.Name = "終了ToolStripMenuItem"
        Me.終了ToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.終了ToolStripMenuItem.Text = "終了"
        '
        'TimerRetry
        '
        Me.TimerRetry.Interval = 10000
        '
        'BtnFtp
        '
        Me.BtnFtp.Enabled = False
        Me.BtnFtp.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnFtp.Location = New System.Drawing.Point(24, 288)
        Me.BtnFtp.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnFtp.Name = "BtnFtp"
        Me.BtnFtp.Size = New System.Drawing.Size(111, 40)
        Me.BtnFtp.TabIndex = 4
        Me.BtnFtp.Text = "FTP送信"
        Me.BtnFtp.UseVisualStyleBackColor = True
        Me.BtnFtp.Visible = False
        '
        'btnCompress
        '
        Me.btnCompress.Enabled = False
        Me.btnCompress.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCompress.Location = New System.Drawing.Point(24, 240)
        Me.btnCompress.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCompress.Name = "btnCompress"
        Me.btnCompress.Size = New System.Drawing.Size(111, 40)
        Me.btnCompress.TabIndex = 5
        Me.btnCompress.Text = "圧　縮"
        Me.btnCompress.UseVisualStyleBackColor = True
        Me.btnCompress.Visible = False
        '
        'btnGetMDB
        '
        Me.btnGetMDB.Enabled = False
        Me.btnGetMDB.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnGetMDB.Location = New System.Drawing.Point(24, 192)
        Me.btnGetMDB.Margin = New System.Windows.Forms.Padding(4)
        Me.btnGetMDB.Name = "btnGetMDB"
        Me.btnGetMDB.Size = New System.Drawing.Size(111, 40)
        Me.btnGetMDB.TabIndex = 6
        Me.btnGetMDB.Text = "送信データ取得"
        Me.btnGetMDB.UseVisualStyleBackColor = True
        Me.btnGetMDB.Visible = False
        '
        'BtnFTP受信
        '
        Me.BtnFTP受信.Enabled = False
        Me.BtnFTP受信.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnFTP受信.Location = New System.Drawing.Point(208, 192)
        Me.BtnFTP受信.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnFTP受信.Name = "BtnFTP受信"
        Me.BtnFTP受信.Size = New System.Drawing.Size(111, 40)
        Me.BtnFTP受信.TabIndex = 7
        Me.BtnFTP受信.Text = "FTP受信"
        Me.BtnFTP受信.UseVisualStyleBackColor = True
        Me.BtnFTP受信.Visible = False
        '
        'btnMDB更新
        '
        Me.btnMDB更新.Enabled = False
        Me.btnMDB更新.Location = New System.Drawing.Point(208, 288)
        Me.btnMDB更新.Margin = New System.Windows.Forms.Padding(4)
        Me.btnMDB更新.Name = "btnMDB更新"
        Me.btnMDB更新.Size = New System.Drawing.Size(111, 40)
        Me.btnMDB更新.TabIndex = 8
        Me.btnMDB更新.Text = "MDB更新"
        Me.btnMDB更新.UseVisualStyleBackColor = True
        Me.btnMDB更新.Visible = False
        '
        'btn解凍
        '
        Me.btn解凍.Enabled = False
        Me.btn解凍.Location = New System.Drawing.Point(208, 240)
        Me.btn解凍.Name = "btn解凍"
        Me.btn解凍.Size = New System.Drawing.Size(111, 40)
        Me.btn解凍.TabIndex = 9
        Me.btn解凍.Text = "解  凍"
        Me.btn解凍.UseVisualStyleBackColor = True
        Me.btn解凍.Visible = False
        '
        'btnBaloon
        '
        Me.btnBaloon.Enabled = False
        Me.btnBaloon.Location = New System.Drawing.Point(48, 16)
        Me.btnBaloon.Name = "btnBaloon"
        Me.btnBaloon.Size = New System.Drawing.Size(111, 40)
        Me.btnBaloon.TabIndex = 10
        Me.btnBaloon.Text = "バルーン"
        Me.btnBaloon.UseVisualStyleBackColor = True
        Me.btnBaloon.Visible = False
        '
        'btn送信スレッド
        '
        Me.btn送信スレッド.Enabled = False
        Me.btn送信スレッド.Location = New System.Drawing.Point(16, 104)
        Me.btn送信スレッド.Name = "btn送信スレッド"
        Me.btn送信スレッド.Size = New System.Drawing.Size(120, 40)
        Me.btn送信スレッド.TabIndex = 11
        Me.btn送信スレッド.Text = "送信スレッド"
        Me.btn送信スレッド.UseVisualStyleBackColor = True
        Me.btn送信スレッド.Visible = False
        '
        'btn受信スレッド
        '
        Me.btn受信スレッド.Enabled = False
        Me.btn受信スレッド.Location = New System.Drawing.Point(200, 104)
        Me.btn受信スレッド.Name = "btn受信スレッド"
        Me.btn受信スレッド.Size = New System.Drawing.Size(120, 40)
        Me.btn受信スレッド.TabIndex = 12
        Me.btn受信スレッド.Text = "受信スレッド"
        Me.btn受信スレッド.UseVisualStyleBackColor = True
        Me.btn受信スレッド.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(359, 346)
        Me.Controls.Add(Me.btn受信スレッド)
        Me.Controls.Add(Me.btn送信スレッド)
        Me.Controls.Add(Me.btnBaloon)
        Me.Controls.Add(Me.BtnFtp)
        Me.Controls.Add(Me.btn解凍)
        Me.Controls.Add(Me.btnMDB更新)
        Me.Controls.Add(Me.btnGetMDB)
        Me.Controls.Add(Me.BtnFTP受信)
        Me.Controls.Add(Me.btnCompress)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "シンクロ君クライアント"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 終了ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerRetry As System.Windows.Forms.Timer
    Friend WithEvents 設定ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerTransmit As System.Windows.Forms.Timer
    Friend WithEvents PingIntevalTimer As System.Windows.Forms.Timer
    Friend WithEvents PingRetryTimer As System.Windows.Forms.Timer
    Friend WithEvents BtnFtp As System.Windows.Forms.Button
    Friend WithEvents btnCompress As System.Windows.Forms.Button
    Friend WithEvents btnGetMDB As System.Windows.Forms.Button
    Friend WithEvents BtnFTP受信 As System.Windows.Forms.Button
    Friend WithEvents btnMDB更新 As System.Windows.Forms.Button
    Friend WithEvents btn解凍 As System.Windows.Forms.Button
    Friend WithEvents btnBaloon As System.Windows.Forms.Button
    Friend WithEvents ballonTimer As System.Windows.Forms.Timer
    Friend WithEvents btn送信スレッド As System.Windows.Forms.Button
    Friend WithEvents btn受信スレッド As System.Windows.Forms.Button
    Friend WithEvents 手動送信ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
