''' <summary>
''' Emulates a VB6-style date box: a text box showing yyyy-MM-dd, backed by the date picker dt1.
''' Typing is limited to digits, dashes are inserted automatically, and Enter validates the text and
''' writes it through the Value property into dt1. Each date dt1 accepts comes back through its
''' ValueChanged handler, or through ShowText when the date is unchanged. That path reformats the
''' text, copies it to Me.Text and raises XY_ChangeSelectedValue. KeyDown sets _deleting before
''' TextChanged runs, which stops dash insertion while deleting.
''' </summary>
Public Class DateTxt
#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        dt1.Value = Today ' 无以下语句会出错

        ' The control's height is pinned to the text box here and again on every resize.
        Me.Height = txtdate.Height
    End Sub

#End Region

    ' 模拟VB6【日期型DateTimePicker控件】
    Private Sub dt1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dt1.ValueChanged
        txtdate.Text = Format(dt1.Value, "yyyy-MM-dd")
        ' Me.Text mirrors the shown date so callers can read it without reaching into txtdate.
        Me.Text = txtdate.Text ' 本行用于控件使用者获取数据
        RaiseEvent XY_ChangeSelectedValue()
    End Sub
    Private Sub txtdate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdate.TextChanged
        ' Dashes are added only while typing at the end, not after Backspace or Delete. Setting Text
        ' re-enters this handler, but the new lengths of 5 and 8 match no branch.
        If _deleting Then Exit Sub
        If txtdate.TextLength = 4 And txtdate.SelectionStart = txtdate.TextLength Then
            txtdate.Text = txtdate.Text & "-"
            txtdate.SelectionStart = txtdate.TextLength
        ElseIf txtdate.TextLength = 6 And txtdate.SelectionStart = txtdate.TextLength Then
            ' A single month digit above 1 cannot start a two-digit month, so it is padded:
            ' "2024-3" becomes "2024-03-", with the caret moved to the end.
            Dim MonthDigit As Int16 = Val(txtdate.Text.Substring(5, 1))
            If MonthDigit > 1 Then
                txtdate.Text = txtdate.Text.Substring(0, 5) & Format(MonthDigit, "00") & "-"
                txtdate.SelectionStart = txtdate.TextLength
            End If
        ElseIf txtdate.TextLength = 7 And txtdate.SelectionStart = txtdate.TextLength Then
            txtdate.Text = txtdate.Text & "-"
            txtdate.SelectionStart = txtdate.TextLength
        End If
    End Sub

    Private Sub txtdate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdate.GotFocus
        ' Selecting everything on focus lets the first keystroke replace the whole date.
        txtdate.SelectionStart() = 0
        txtdate.SelectionLength() = txtdate.TextLength
    End Sub

    Private Sub txtdate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtdate.KeyPress
        Dim KeyAsc As Integer = Asc(e.KeyChar)
        ' Only digits, Backspace (8) and Enter (13) get through, so dashes come only from
        ' TextChanged.
        If (KeyAsc < 48 Or KeyAsc > 57) And KeyAsc <> 8 And KeyAsc <> 13 Then e.Handled = True

    End Sub

    Private Sub txtdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdate.Click
        ' A click selects the year (caret 0–4), the month (5–7) or the day (8 onward). For
        ' example, a click at position 6 selects characters 5–6.
        If txtdate.SelectionStart() < 5 Then
            txtdate.SelectionStart() = 0
            txtdate.SelectionLength() = 4
        ElseIf txtdate.SelectionStart() > 4 And txtdate.SelectionStart() < 8 Then
            txtdate.SelectionStart() = 5
            txtdate.SelectionLength() = 2
        ElseIf txtdate.SelectionStart() > 7 Then
            txtdate.SelectionStart() = 8
            txtdate.SelectionLength() = 2
        End If
    End Sub


    Private _deleting As Boolean
    Private Sub txtdate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtdate.KeyDown
        ' This is recomputed on every key, so the flag clears as soon as a non-deleting key is
        ' pressed.
        _deleting = e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete
        If e.KeyCode = Keys.Enter Then
            If Not IsDate(txtdate.Text) Then
                MsgBox("无效日期，请重新输入！", MsgBoxStyle.Exclamation, "PELDAREL Studio")
                txtdate.SelectAll()
                Exit Sub
            Else
                ' Any text IsDate accepts is normalised to yyyy-MM-dd, then pushed through Value
                ' into dt1.
                txtdate.Text = Format(CDate(txtdate.Text), "yyyy-MM-dd")
                Value = txtdate.Text
            End If
        End If
    End Sub
    Friend Sub ShowText()
        txtdate.Text = Format(dt1.Value, "yyyy-MM-dd")
        Me.Text = txtdate.Text ' 本行用于控件使用者获取数据
        RaiseEvent XY_ChangeSelectedValue()
    End Sub

    Private _backcolor As System.Drawing.Color
    Public Property 背景色() As Color
        Get
            背景色 = _backcolor
        End Get
        Set(ByVal Value As Color)
            _backcolor = Value
            txtdate.BackColor = Value
        End Set
    End Property


    ''' <summary>
    ''' Get returns the text as displayed, which may be partial or invalid while the user is typing.
    ''' </summary>
    Property Value() As String
        Get
            Value = txtdate.Text
        End Get
        Set(ByVal Value As String)
            Try
                If Value <> "" Then
                    If IsDate(Value) Then
                        ' ShowText runs only when the date is unchanged, because ValueChanged does
                        ' not fire then.
                        If dt1.Value() = CDate(Value) Then ShowText()
                        dt1.Value() = CDate(Value)
                    End If
                Else
                    ' Clearing empties only the text box. dt1 and Me.Text keep the previous date,
                    ' and no event is raised.
                    txtdate.Text = ""
                End If
            Catch Ex As Exception
                ' Non-empty text that is not a date is ignored silently. Only exceptions, such as
                ' a date outside dt1's allowed range, reach this message.
                MsgBox("要求是日期值！", MsgBoxStyle.Information)
            End Try
        End Set
    End Property
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' Instead of painting a background, this only reapplies the stored colour to the text box.
        txtdate.BackColor = _backcolor
    End Sub

#Region "自定事件"

    Private Sub DateTxt_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Me.Height = txtdate.Height
    End Sub

    ''' <summary>
    ''' The event is raised only from dt1_ValueChanged and ShowText, not on every keystroke.
    ''' </summary>
    Public Event XY_ChangeSelectedValue()
#End Region
End Class
