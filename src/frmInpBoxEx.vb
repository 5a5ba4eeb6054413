Public Class frmInpBoxEx

    ' Die Form wird von InpBoxEx (modMsgBoxExInpBoxEx) gefüllt und angeordnet.
    ' TAG der Form ist der eingegebene Text bei OK, "" bei Abbrechen.

    Private Sub frmInpBoxEx_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Die Höhe folgt der Buttonzeile, die InpBoxEx gesetzt hat.
        Me.ClientSize = New Size(Me.ClientSize.Width, btnOK.Top + btnOK.Height + 12)
        btnCancel.Text = IIf(CurrLang = eLangID.de, "Abbrechen", "Cancel")
        txtInput.SelectAll()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Tag = txtInput.Text
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Tag = ""
        Me.Close()
    End Sub

    Private Sub picInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfo.Click
        MsgBoxInfo(picInfo.Tag, Me.Text, 0, Nothing, "")
    End Sub

End Class
