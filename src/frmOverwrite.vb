' A yes/no overwrite dialog whose choice is left in a byte that the caller reads through
' OverwriteStatus after the dialog closes. Loading resets both that byte and the saved
' LastOverwriteStatusForComponents to None, so closing the window without a button leaves None.
' Each button records its choice and, if the don't-remind box is ticked, also turns off
' PromptComponentSave and saves that choice as the remembered answer. Callers set the message with
' SetCaption and can disable the "to all" buttons with SetForSingleFileOnly before showing it.
Imports cwLanguage.clsLanguage
Imports cwOPTDEF.clsOptions

Public Class frmOverwrite
    Private lOverwriteStatus As Byte

    ' 0 - dialog has not been displayed yet in import session.
    ' 1 - Yes: overwrite this file, prompt again.
    ' 2 - Yes to All: overwrite all files without further prompt.
    ' 3 - No: don't overwrite, prompt for new file name.
    ' 4 - No to All: don't overwrite, don't prompt again, assume this file name will be used.


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The language is set before TranslateForm runs, so the button texts are looked up in the
        ' configured language.
        cwLanguage.clsLanguage.CurrentLanguage = Instance.CurrentLanguage
        MyBase.Text = Instance.ShortAppName

        TranslateForm()
    End Sub

    Private Sub TranslateForm()
        chkDontRemind.Text = langStr(1228)

        btnYes.Text = langStr(732)
        btnYesAll.Text = langStr(733)
        btnNo.Text = langStr(734)
        btnNoAll.Text = langStr(735)
    End Sub


    Private Sub cmdYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        ' The four button handlers share one pattern, and only the iOVERWRITE_GEOMETRY value
        ' differs. Options are saved immediately, so the remembered answer survives even if the
        ' import is abandoned.
        If chkDontRemind.Checked Then
            Instance.PromptComponentSave = False
            Instance.LastOverwriteStatusForComponents = cwConstants.iOVERWRITE_GEOMETRY.Yes
            Instance.Save()
        End If
        lOverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.Yes
        Me.Close()
    End Sub

    Private Sub cmdYesAll_Click(sender As Object, e As EventArgs) Handles btnYesAll.Click
        If chkDontRemind.Checked Then
            Instance.PromptComponentSave = False
            Instance.LastOverwriteStatusForComponents = cwConstants.iOVERWRITE_GEOMETRY.YesToAll
            Instance.Save()
        End If
        lOverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.YesToAll
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        If chkDontRemind.Checked Then
            Instance.PromptComponentSave = False
            Instance.LastOverwriteStatusForComponents = cwConstants.iOVERWRITE_GEOMETRY.No
            Instance.Save()
        End If
        lOverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.No
        Me.Close()
    End Sub

    Private Sub cmdNoAll_Click(sender As Object, e As EventArgs) Handles btnNoAll.Click
        If chkDontRemind.Checked Then
            Instance.PromptComponentSave = False
            Instance.LastOverwriteStatusForComponents = cwConstants.iOVERWRITE_GEOMETRY.NoToAll
            Instance.Save()
        End If
        lOverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.NoToAll
        Me.Close()
    End Sub

    Private Sub frmOverwrite_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        chkDontRemind.Checked = False
        ' The saved answer is cleared each time the dialog opens. A stale value from an earlier
        ' session therefore cannot stand in for this prompt unless don't-remind is ticked again.
        Instance.LastOverwriteStatusForComponents = cwConstants.iOVERWRITE_GEOMETRY.None
        Instance.Save()

        ' Any value assigned through OverwriteStatus before showing is overwritten here.
        lOverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.None
    End Sub

    Public Function SetCaption(ByVal CaptionIn As String) As Boolean
        Try
            ' If the language lookup throws, the label keeps its old text and False is returned.
            lblOverwrite.Text = langStr(69, CaptionIn)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub SetForSingleFileOnly(ByVal SingleFile As Boolean)
        If SingleFile Then
            btnYesAll.Enabled = False
            btnNoAll.Enabled = False
        Else
            btnYesAll.Enabled = True
            btnNoAll.Enabled = True
        End If
    End Sub

    Public Property OverwriteStatus() As Byte
        Get
            OverwriteStatus = lOverwriteStatus
        End Get
        Set(value As Byte)
            lOverwriteStatus = value
        End Set
    End Property
End Class
