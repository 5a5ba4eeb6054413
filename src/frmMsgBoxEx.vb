Public Class frmMsgBoxEx

    ' Die Form wird von MsgBoxEx (modMsgBoxExInpBoxEx) gefüllt und angeordnet.
    ' TAG der Form ist die Nummer des gedrückten Buttons, + 256 bei gesetzter Checkbox.

    Private Sub frmMsgBoxEx_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Die Höhe folgt der Buttonzeile, die MsgBoxEx unter Prompt bzw. Checkbox gesetzt hat.
        Me.ClientSize = New Size(Me.ClientSize.Width, btn1.Top + btn1.Height + 12)
        ' Nur ein von MsgBoxEx gesetztes Intervall (ganze Sekunden) schließt die Box von selbst.
        tmrAutoClose.Enabled = (tmrAutoClose.Interval >= 1000)
    End Sub

    Private Sub lblPrompt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPrompt.TextChanged
        ' Die Höhe folgt sofort dem auf MaximumSize.Width umbrochenen Text, denn MsgBoxEx ordnet
        ' Checkbox und Buttons danach an (Mono umbricht ein AutoSize-Label nicht selbst).
        Dim sz As Size = TextRenderer.MeasureText(lblPrompt.Text, lblPrompt.Font, New Size(lblPrompt.MaximumSize.Width, Integer.MaxValue), TextFormatFlags.WordBreak)
        lblPrompt.AutoSize = False
        lblPrompt.Size = New Size(sz.Width, Math.Max(sz.Height, lblPrompt.MinimumSize.Height))
    End Sub

    Private Sub btnX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn1.Click, btn2.Click, btn3.Click, btn4.Click
        Me.Tag = CInt(Mid(CType(sender, Button).Name, 4)) + IIf(cbDontShow.Checked, 256, 0)
        Me.Close()
    End Sub

    Private Sub picInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfo.Click
        MsgBoxInfo(picInfo.Tag, Me.Text, 0, Nothing, "")
    End Sub

    Private Sub tmrAutoClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAutoClose.Tick
        tmrAutoClose.Enabled = False
        Me.Close()
    End Sub

End Class
