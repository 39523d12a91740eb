<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.Container

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BGDataCondition1 = New Global.Teldalor.BGDataCondition
        Me.SuspendLayout()
        '
        'BGDataCondition1
        '
        Me.BGDataCondition1.ConditionType = Global.Teldalor.BGDataCondition.DataConditionType.DataList
        Me.BGDataCondition1.Location = New System.Drawing.Point(12, 12)
        Me.BGDataCondition1.Name = "BGDataCondition1"
        Me.BGDataCondition1.Size = New System.Drawing.Size(603, 155)
        Me.BGDataCondition1.TabIndex = 0
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(70, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(627, 179)
        Me.Controls.Add(Me.BGDataCondition1)
        Me.Name = "MainForm"
        Me.Text = "Teldalor"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BGDataCondition1 As Global.Teldalor.BGDataCondition
End Class
