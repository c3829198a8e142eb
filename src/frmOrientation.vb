' Shows a dialog where the user picks or confirms a board orientation: front, top or right, each
' with Z plus or Z minus. The caller sets Orientation before the form loads. Load then either
' offers all six choices with a warning, or locks the dialog to the one known orientation.
' Continue and Cancel both write the checked radio button back into the stored orientation and set
' UserCancelled, which the caller reads after the form closes.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports cwOPTDEF
Imports cwLanguage
Public Class frmOrientation
''' <summary>
''' Starts True and only the Continue button sets it False, so closing the form any other way reads
''' as a cancel.
''' </summary>
Public UserCancelled As Boolean = True

''' <summary>
''' Holds the value the caller gives before Load and the value written back by SetCurrentOrientation
''' when a button closes the form.
''' </summary>
Dim lOrientation As Byte = 0

Dim ShortAppName As String

Dim CadName As String
Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call.
    'language
    ShortAppName = clsOptions.Instance.ShortAppName
    CadName = clsOptions.Instance.CADSystemName
    ' The language is set before TranslateForm runs so that every langStr lookup resolves in the
    ' configured language.
    clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage
    TranslateForm()
End Sub
''' <summary>
''' THIS METHOD IS USED TO CONVERT TEXT DISPLAYED ON FORMS TO THE SELECTED LANGUAGE
''' </summary>
''' <remarks></remarks>
Private Sub TranslateForm()
    gbOrientation.Text = clsLanguage.langStr(792) & " "
    rbFrontZpos.Text = clsLanguage.langStr(725)
    rbTopZpos.Text = clsLanguage.langStr(726)
    rbRightZpos.Text = clsLanguage.langStr(727)
    rbFrontZneg.Text = clsLanguage.langStr(728)
    rbTopZneg.Text = clsLanguage.langStr(729)
    rbRightZneg.Text = clsLanguage.langStr(730)
    btnOK.Text = clsLanguage.langStr(731)                            '"Continue"
    btnCancel.Text = clsLanguage.langStr(719)                        '"Cancel"
End Sub

Private Sub frmOrientation_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

    ' Load reads the orientation only once, so Orientation must be assigned before the form is
    ' shown for this branch to reflect it.
    If lOrientation = clsBaseComponent.ePCBOrientation.COMP_ORIENT_NOT_DETERMINED Then

        Me.Text = clsLanguage.langStr(237)

        lblCaption.Text = clsLanguage.langStr(238, ShortAppName)
        ' Continue stays disabled until one of the radio buttons' CheckedChanged handlers enables
        ' it, which forces an explicit choice.
        btnOK.Enabled = False
        picWarning.Visible = True
    Else
        Me.Text = clsOptions.Instance.AppName

        btnOK.Enabled = True
        picInfo.Visible = True
        lblCaption.Text = clsLanguage.langStr(239, ShortAppName)

        ' All six buttons are disabled first and only the matching one is re-enabled and checked,
        ' so the known orientation is visible but cannot be changed.
        rbFrontZneg.Enabled = False
        rbTopZpos.Enabled = False
        rbTopZneg.Enabled = False
        rbRightZpos.Enabled = False
        rbRightZneg.Enabled = False
        rbFrontZpos.Enabled = False

        Select Case lOrientation
            Case clsBaseComponent.ePCBOrientation.FrontZMinus
                rbFrontZneg.Enabled = True
                rbFrontZneg.Checked = True
            Case clsBaseComponent.ePCBOrientation.TopZPlus
                rbTopZpos.Enabled = True
                rbTopZpos.Checked = True
            Case clsBaseComponent.ePCBOrientation.TopZMinus
                rbTopZneg.Enabled = True
                rbTopZneg.Checked = True
            Case clsBaseComponent.ePCBOrientation.RightZPlus
                rbRightZpos.Enabled = True
                rbRightZpos.Checked = True
            Case clsBaseComponent.ePCBOrientation.RightZMinus
                rbRightZneg.Enabled = True
                rbRightZneg.Checked = True
            ' Catches FrontZPlus and any value not listed above, showing it as front Z plus.
            Case Else
                rbFrontZpos.Enabled = True
                rbFrontZpos.Checked = True
        End Select
    End If
End Sub

Public Property Orientation() As Byte
    Get
        Orientation = lOrientation
    End Get
    Set(ByVal value As Byte)
        lOrientation = value
    End Set
End Property

Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
    ' Cancel also writes back the checked button. For example, if the orientation was not
    ' determined and nothing was checked, Orientation becomes FrontZPlus even though UserCancelled
    ' is True.
    SetCurrentOrientation()
    UserCancelled = True
    Me.Close()
End Sub

Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
    SetCurrentOrientation()
    UserCancelled = False
    Me.Close()
End Sub

''' <summary>
''' Maps the checked radio button to its enum value through an ElseIf chain. When no button is
''' checked, the final Else stores FrontZPlus.
''' </summary>
Public Sub SetCurrentOrientation()

    If rbFrontZneg.Checked = True Then
        lOrientation = clsBaseComponent.ePCBOrientation.FrontZMinus
    ElseIf rbTopZpos.Checked = True Then
        lOrientation = clsBaseComponent.ePCBOrientation.TopZPlus
    ElseIf rbTopZneg.Checked = True Then
        lOrientation = clsBaseComponent.ePCBOrientation.TopZMinus
    ElseIf rbRightZpos.Checked = True Then
        lOrientation = clsBaseComponent.ePCBOrientation.RightZPlus
    ElseIf rbRightZneg.Checked = True Then
        lOrientation = clsBaseComponent.ePCBOrientation.RightZMinus
    Else
        lOrientation = clsBaseComponent.ePCBOrientation.FrontZPlus
    End If

End Sub

''' <summary>
''' Each of the six CheckedChanged handlers only enables Continue. The event also fires for the
''' button being unchecked, which leaves the result unchanged.
''' </summary>
Private Sub rbFrontZpos_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbFrontZpos.CheckedChanged
    btnOK.Enabled = True
End Sub

Private Sub rbFrontZneg_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbFrontZneg.CheckedChanged
    btnOK.Enabled = True
End Sub

Private Sub rbTopZpos_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbTopZpos.CheckedChanged
    btnOK.Enabled = True
End Sub

Private Sub rbTopZneg_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbTopZneg.CheckedChanged
    btnOK.Enabled = True
End Sub

Private Sub rbRightZpos_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbRightZpos.CheckedChanged
    btnOK.Enabled = True
End Sub

Private Sub rbRightZneg_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rbRightZneg.CheckedChanged
    btnOK.Enabled = True
End Sub

Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

End Sub
End Class
