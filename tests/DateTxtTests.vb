' Each test puts a DateTxt on a shown Form, as a host program does, and drives it through its text
' box and picker.
Public Class DateTxtTests
    Implements IDisposable

    ''' <summary>
    ''' Because box is added to host's Controls, disposing host in Dispose also disposes box and its
    ''' child controls.
    ''' </summary>
    Private ReadOnly host As New Form
    Private ReadOnly box As New DateText.DateTxt
    Private ReadOnly txt As TextBox
    Private ReadOnly picker As DateTimePicker
    Private raised As Integer
    Private dialogs As Integer

    Public Sub New()
        ' Single throws unless DateTxt holds exactly one TextBox and one DateTimePicker, so a
        ' change in its children fails every test here in the constructor.
        txt = box.Controls.OfType(Of TextBox)().Single()
        picker = box.Controls.OfType(Of DateTimePicker)().Single()
        ' raised counts XY_ChangeSelectedValue events since construction; tests compare against it
        ' or reset it to zero.
        AddHandler box.XY_ChangeSelectedValue, Sub() raised += 1
        host.Controls.Add(box)
        host.Show()
        ' Showing the form and then pumping pending messages gives the controls their handles and
        ' lets focus work before a test starts.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Dispose()
    End Sub

    ' Calls a protected On... method of the text box, for the events that no public member raises.
    Private Sub Raise(name As String, e As EventArgs)
        ' The name must match a protected instance method with one parameter; e is passed by
        ' reference, so a handler that sets e.Handled is seen by the caller.
        GetType(TextBox).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(txt, {e})
    End Sub

    ' Runs action while a Timer closes each message box that it opens, counting them.
    Private Sub ClosingDialogs(action As Action)
        ' A Forms Timer ticks only while messages are pumped, which a modal message box does, so
        ' it can close the box that action opened.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick,
                Sub()
                    ' ToList copies the list first, because closing a form changes OpenForms
                    ' during the loop.
                    For Each open In Application.OpenForms.Cast(Of Form)().ToList()
                        If open IsNot host Then dialogs += 1 : open.Close()
                    Next
                End Sub
            closer.Start()
            ' If action opens no dialog, nothing pumps messages, the timer never ticks and dialogs
            ' stays unchanged.
            action()
        End Using
    End Sub

    Private Sub Type(keys As String)
        For Each key In keys
            ' Appending one character at a time lets the control react after each key, as typing
            ' would.
            txt.AppendText(key)
        Next
    End Sub

    <Fact>
    Public Sub PickingADayShowsItAndRaisesTheEvent()
        picker.Value = New Date(2024, 3, 5)
        Assert.Equal("2024-03-05", txt.Text)
        Assert.Equal("2024-03-05", box.Text)
        Assert.Equal(1, raised)
    End Sub

    <Fact>
    Public Sub KeyPressLetsOnlyDigitsBackspaceAndEnterThrough()
        ' Chr(8) is Backspace and Chr(13) is Enter; only the last four characters should come back
        ' with Handled set.
        For Each key In "09" & Chr(8) & Chr(13) & "/:a-"
            Dim e As New KeyPressEventArgs(key)
            Raise("OnKeyPress", e)
            Assert.Equal("/:a-".Contains(key), e.Handled)
        Next
    End Sub

    <Fact>
    Public Sub TypingAddsDashesAndPadsALoneMonthDigit()
        txt.Text = ""
        Type("2024")
        Assert.Equal("2024-", txt.Text)
        Type("3")
        Assert.Equal("2024-03-", txt.Text)
        Type("05")
        Assert.Equal("2024-03-05", txt.Text)
        txt.Text = ""
        ' After the month reaches 12 no pad is added, so the final 5 stays a single day digit.
        Type("2024125")
        Assert.Equal("2024-12-5", txt.Text)
        txt.Text = ""
        Type("2024")
        ' With Backspace pressed first, deleting the dash at index 4 must not bring it back.
        Raise("OnKeyDown", New KeyEventArgs(Keys.Back))
        txt.Select(4, 1)
        txt.SelectedText = ""
        Assert.Equal("2024", txt.Text)
    End Sub

    <Fact>
    Public Sub EnterRewritesAValidDateAndWarnsOfAnInvalidOne()
        txt.Text = "2024-01-5"
        Raise("OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal("2024-01-05", txt.Text)
        Assert.Equal(New Date(2024, 1, 5), picker.Value)
        Assert.Equal("2024-01-05", box.Text)
        Assert.Equal(1, raised)
        Assert.Equal(0, dialogs)

        txt.Text = "2024-02-30"
        ' February has no 30th, so one warning appears, the text stays as typed and all 10
        ' characters are selected.
        ClosingDialogs(Sub() Raise("OnKeyDown", New KeyEventArgs(Keys.Enter)))
        Assert.Equal(1, dialogs)
        Assert.Equal("2024-02-30", txt.Text)
        Assert.Equal(10, txt.SelectionLength)
    End Sub

    <Fact>
    Public Sub FocusSelectsAllAndAClickSelectsThePartUnderTheCaret()
        txt.Text = "2024-03-05"
        txt.Select(0, 0)
        ' Focusing the picker first makes the next Focus a real change of focus into the text box.
        picker.Focus()
        txt.Focus()
        Assert.Equal(0, txt.SelectionStart)
        Assert.Equal(10, txt.SelectionLength)
        ' Each triple is caret, expected start and length: caret 2 selects the year (0, 4), caret
        ' 6 the month (5, 2), caret 9 the day (8, 2).
        For Each caseOf In {({2, 0, 4}), ({6, 5, 2}), ({9, 8, 2})}
            txt.Select(caseOf(0), 0)
            Raise("OnClick", EventArgs.Empty)
            Assert.Equal(caseOf(1), txt.SelectionStart)
            Assert.Equal(caseOf(2), txt.SelectionLength)
        Next
    End Sub

    <Fact>
    Public Sub ValueMovesThePickerClearsIgnoresAndRefusesOutOfRange()
        box.Value = "2024-3-5"
        Assert.Equal(New Date(2024, 3, 5), picker.Value)
        Assert.Equal("2024-03-05", box.Value)
        Assert.Equal("2024-03-05", box.Text)
        raised = 0
        ' Setting the same date again still raises the event once.
        box.Value = "2024-03-05"
        Assert.Equal(1, raised)

        box.Value = "not a date"
        Assert.Equal("2024-03-05", box.Value)
        box.Value = ""
        Assert.Equal("", box.Value)

        ' 1700 is before DateTimePicker's minimum date, so a warning appears and the picker keeps
        ' its date.
        ClosingDialogs(Sub() box.Value = "1700-01-01")
        Assert.Equal(1, dialogs)
        Assert.Equal(New Date(2024, 3, 5), picker.Value)
    End Sub

    <Fact>
    Public Sub BackgroundColourReachesTheTextBoxBeforeAndAfterShowing()
        Using window As New Form
            ' The colour is set before the control has a handle, to check that it is still applied
            ' once the form is shown.
            Dim unshown As New DateText.DateTxt With {.背景色 = Color.LightYellow}
            window.Controls.Add(unshown)
            window.Show()
            Application.DoEvents()
            Assert.Equal(Color.LightYellow, unshown.Controls.OfType(Of TextBox)().Single().BackColor)
        End Using
        box.背景色 = Color.LightBlue
        Application.DoEvents()
        Assert.Equal(Color.LightBlue, txt.BackColor)
    End Sub

    <Fact>
    Public Sub HeightStaysThatOfTheTextBox()
        box.Size = New Size(150, 60)
        Assert.Equal(150, box.Width)
        Assert.Equal(txt.Height, box.Height)
    End Sub
End Class
