<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm04DataLab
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm04DataLab))
        Me.prgJVRead = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.AxJVLink1 = New AxJVDTLabLib.AxJVLink()
        Me.Button3 = New System.Windows.Forms.Button()
        CType(Me.AxJVLink1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'prgJVRead
        '
        Me.prgJVRead.Location = New System.Drawing.Point(22, 69)
        Me.prgJVRead.Name = "prgJVRead"
        Me.prgJVRead.Size = New System.Drawing.Size(376, 10)
        Me.prgJVRead.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 12)
        Me.Label1.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(22, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(376, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "DataLab.今週データの読込"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(22, 126)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(376, 23)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "JV-Linkの設定"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'AxJVLink1
        '
        Me.AxJVLink1.Enabled = True
        Me.AxJVLink1.Location = New System.Drawing.Point(164, 0)
        Me.AxJVLink1.Name = "AxJVLink1"
        Me.AxJVLink1.OcxState = CType(resources.GetObject("AxJVLink1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxJVLink1.Size = New System.Drawing.Size(28, 47)
        Me.AxJVLink1.TabIndex = 0
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(22, 155)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(376, 23)
        Me.Button3.TabIndex = 5
        Me.Button3.Text = "（管理用）読込タイムスタンプの初期化"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'frm04DataLab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 190)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.AxJVLink1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.prgJVRead)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm04DataLab"
        Me.Text = "JRA-VAN Data Lab."
        CType(Me.AxJVLink1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents prgJVRead As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents AxJVLink2 As JVDTLabLib.IJVLink
    Friend WithEvents AxJVLink1 As AxJVDTLabLib.AxJVLink
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class
