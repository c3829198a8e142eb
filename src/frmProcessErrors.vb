' Shows a translated message with an OK button. If its don't-remind box is ticked when OK is
' clicked, ShowErrorPrompt is turned off and the options are saved before closing.
Imports cwLanguage.clsLanguage
Imports cwOPTDEF.clsOptions

Public Class frmProcessErrors

    Public Sub New()
        ' This call is required by the Windows Form Designer.

        InitializeComponent()

        lblCaption.Text = langStr(1227)
        chkDontRemind.Text = langStr(1228)
        btnOK.Text = langStr(724)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If chkDontRemind.Checked Then
            Instance.ShowErrorPrompt = False
            Instance.Save()
        End If

        Me.Close()
    End Sub
End Class
