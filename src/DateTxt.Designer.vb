Partial Class DateTxt
    Inherits System.Windows.Forms.UserControl

    'UserControl1 重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    Friend WithEvents dt1 As System.Windows.Forms.DateTimePicker

    Friend WithEvents txtdate As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.dt1 = New System.Windows.Forms.DateTimePicker()
        Me.txtdate = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'dt1
        '
        Me.dt1.Dock = System.Windows.Forms.DockStyle.Right
        Me.dt1.Location = New System.Drawing.Point(68, 0)
        Me.dt1.Name = "dt1"
        Me.dt1.Size = New System.Drawing.Size(20, 21)
        Me.dt1.TabIndex = 1
        Me.dt1.TabStop = False
        '
        'txtdate
        '
        Me.txtdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtdate.Location = New System.Drawing.Point(0, 0)
        Me.txtdate.MaxLength = 10
        Me.txtdate.Name = "txtdate"
        Me.txtdate.Size = New System.Drawing.Size(68, 21)
        Me.txtdate.TabIndex = 0
        Me.txtdate.Text = ""
        Me.txtdate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txtdate, "例如：2007-09-22")
        Me.ToolTip1.AutomaticDelay = 200
        '
        'DateTxt
        '
        Me.Controls.Add(Me.txtdate)
        Me.Controls.Add(Me.dt1)
        Me.Name = "DateTxt"
        Me.Size = New System.Drawing.Size(88, 20)
        Me.ToolTip1.SetToolTip(Me, "例如：2007-09-22")
        Me.ResumeLayout(False)

    End Sub

End Class
