Public Class AboutBox
    Inherits Form

    Public Sub New()
        Text = "Om " & My.Application.Info.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        Size = New Size(400, 220)
        Dim panel As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .Padding = New Padding(10)}
        ' The four lines come from the assembly's info; a MaximumSize of 360 wide and 0 high lets
        ' each AutoSize label wrap at 360 pixels while growing as tall as it needs.
        For Each line In {My.Application.Info.ProductName, "Version " & My.Application.Info.Version.ToString, My.Application.Info.Copyright, My.Application.Info.Description}
            panel.Controls.Add(New Label With {.Text = line, .AutoSize = True, .MaximumSize = New Size(360, 0)})
        Next
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Right}
        panel.Controls.Add(okButton)
        Controls.Add(panel)
        AcceptButton = okButton
        ' Esc also clicks the OK button, so the dialog always closes with DialogResult.OK.
        CancelButton = okButton
    End Sub
End Class
