' Asks whether to overwrite a board file, keep the existing one or cancel, with localized captions
' set at construction. Each button stores its choice in formReturnVal (1, 2 or 0) and closes the
' form for the caller to read. A checked "don't remind" box saves the overwrite or keep choice to
' the shared options and turns off PromptBoardSave.
Imports System.Windows.Forms
Imports cwLanguage.clsLanguage

Public Class frmOverwriteBoard

    ''' <summary>
    ''' Starts at 0, so closing the form without a button reads the same as cancel.
    ''' </summary>
    Public formReturnVal As Byte = 0

    Public Sub New(ByVal fileName As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = langStr(1659)
        lblCaption.Text = langStr(1660, fileName)
        lblCaption2.Text = langStr(1661)
        chkDontRemind.Text = langStr(1228)
        btnOverwrite.Text = langStr(1663)
        btnUseExisting.Text = langStr(1664)
        btnCancel.Text = langStr(719)
    End Sub

    Private Sub btnOverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOverwrite.Click
        If chkDontRemind.Checked = True Then
            cwOPTDEF.clsOptions.Instance.PromptBoardSave = False
            cwOPTDEF.clsOptions.Instance.LastOverwriteStatusForBoard = 1
            cwOPTDEF.clsOptions.Instance.Save()
        End If
        formReturnVal = 1
        Me.Close()
    End Sub

    Private Sub btnUseExisting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUseExisting.Click
        If chkDontRemind.Checked = True Then
            cwOPTDEF.clsOptions.Instance.PromptBoardSave = False
            cwOPTDEF.clsOptions.Instance.LastOverwriteStatusForBoard = 2
            cwOPTDEF.clsOptions.Instance.Save()
        End If
        formReturnVal = 2
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel saves 0 as the last status but leaves PromptBoardSave unchanged, so the prompt is
        ' not switched off.
        chkDontRemind.Checked = False
        cwOPTDEF.clsOptions.Instance.LastOverwriteStatusForBoard = 0
        cwOPTDEF.clsOptions.Instance.Save()
        formReturnVal = 0
        Me.Close()
    End Sub
End Class
