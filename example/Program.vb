' Puts a DateTxt on a window and shows its Value and Text each time XY_ChangeSelectedValue fires.
Module Program
    Sub Main()
        Dim window As New Form With {.Text = "DateTxt"}
        Dim dateBox As New DateText.DateTxt With {.Location = New Point(12, 12), .Width = 120}
        Dim shown As New Label With {.Location = New Point(12, 48), .AutoSize = True}
        dateBox.背景色 = Color.LightYellow
        AddHandler dateBox.XY_ChangeSelectedValue,
            Sub() shown.Text = "Value: " & dateBox.Value & "  Text: " & dateBox.Text
        window.Controls.Add(dateBox)
        window.Controls.Add(shown)
        Application.Run(window)
    End Sub
End Module
