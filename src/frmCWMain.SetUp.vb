' Prepares the main ribbon form at startup and builds localized tooltips for its buttons.
' SetUpForm restores the saved quick access toolbar, translates the ribbon and reads one optional
' command-line argument that can switch the application type or name a file to open. It then
' applies names, icon, colour scheme and window size from clsOptions and My.Settings. If the CAD
' system is missing, it falls back from the SW edition to the standalone type, and it opens any
' requested file only after the toolbars are set.
Option Explicit On

Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports cwLanguage.clsLanguage
Imports cwOPTDEF
Imports cwUDTDEF
Imports cwIDFUDT
Imports cwIDF4UDT
Imports cwPADSUDT
Imports cwEDMDUDT
Imports cwDatabase.clsDatabase
Imports cwPreviewCtl.clsPreview
Imports cwLibrary.clsLibrary
Imports cwUDTTreeCtl.clsUDTTree
Imports cwPropertiesCtl.clsProperties
Imports cwFilterCtl.clsFilter
Imports cwCAD.clsCADFuncs

Imports System.IO

Partial Public Class frmCWMain
    Inherits Office2007RibbonForm

#Region "Private variables"
    Private objRevisions As clsECADRevisions

    ''' <summary>
    ''' Copied from clsOptions during setup; Appname and ShortAppname are read again if the
    ''' application type is changed below.
    ''' </summary>
    Private Appname As String
    Private ShortAppname As String
    Private CADSystemName As String

#End Region

#Region "Routines"

#Region "Start up and close down things"

    Private Sub SetUpForm()
        Dim strFile As String = ""
        Dim commands() As String
        Dim strQAT As String
        Try
            'set up QAT
            strQAT = My.Settings.QATLayout
            ' Only a non-empty saved layout is applied, so the ribbon's own layout stays when
            ' nothing was saved.
            If strQAT <> "" And Not strQAT Is Nothing Then
                RibbonMain.QatLayout = strQAT
            End If
            'translate ribbon
            TranslateForm()
            RibbonMain.SelectedRibbonTabItem = rbTabTools
            'localize organizer strings
            RibbonMain_LocalizeString(Me, Nothing)
            'get command line params
            commands = Environment.GetCommandLineArgs()
            ' The array's first element is the program path, so UBound = 1 means exactly one
            ' argument, for example "app.exe /VIEW"; with two or more arguments none of them is
            ' processed.
            If UBound(commands) = 1 Then
                'get the file
                If commands(1).ToUpper.Contains("/VIEW") Then
                    clsOptions.Instance.AppType = clsOptions.eAppType.CircuitWorksView
                End If
                If commands(1).ToUpper.Contains("/STANDALONE") Then
                    clsOptions.Instance.AppType = clsOptions.eAppType.CircuitWorks
                End If
                ' The file is only remembered here and is opened at the end, after the toolbars
                ' reflect the final application type.
                If My.Computer.FileSystem.FileExists(commands(1)) Then
                    strFile = commands(1)
                End If
            End If

            'set the application name
            Appname = clsOptions.Instance.AppName
            ShortAppname = clsOptions.Instance.ShortAppName
            CADSystemName = clsOptions.Instance.CADSystemName
            'set the icon
            Select Case clsOptions.Instance.AppType
                Case clsOptions.eAppType.CircuitWorks, clsOptions.eAppType.CircuitWorksOEM
                    Me.Icon = CType(rm.GetObject("CW"), System.Drawing.Icon)
                    Me.btnStart.Image = CType(rm.GetObject("CircuitWorks_32"), System.Drawing.Image)
                Case clsOptions.eAppType.CircuitWorksSW
                    Me.Icon = CType(rm.GetObject("CWS"), System.Drawing.Icon)
                    Me.btnStart.Image = CType(rm.GetObject("CircuitWorks_SW_32"), System.Drawing.Image)
                Case Else
                    Me.Icon = CType(rm.GetObject("CWV"), System.Drawing.Icon)
                    Me.btnStart.Image = CType(rm.GetObject("CircuitWorks_View_32"), System.Drawing.Image)
            End Select

            clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage
            Call GetFormPosition()
            ' ColorScheme 1 gives Blue and 2 gives Silver; 0, 3 or any other value gives Black.
            Select Case clsOptions.Instance.ColorScheme
                Case 1
                    RibbonPredefinedColorSchemes.ChangeOffice2007ColorTable(Me, eOffice2007ColorScheme.Blue)
                Case 2
                    RibbonPredefinedColorSchemes.ChangeOffice2007ColorTable(Me, eOffice2007ColorScheme.Silver)
                Case Else
                    RibbonPredefinedColorSchemes.ChangeOffice2007ColorTable(Me, eOffice2007ColorScheme.Black)
            End Select

            ' A saved size below the minimum is raised, for example a stored width of 600 becomes
            ' 800 and a height of 300 becomes 450.
            If My.Settings.frmWidth < 800 Then
                Me.Width = 800
            Else
                Me.Width = My.Settings.frmWidth
            End If
            If My.Settings.frmHeight < 450 Then
                Me.Height = 450
            Else
                Me.Height = My.Settings.frmHeight
            End If
            'set the application name
            Me.Text = Appname
            'refresh the MRU
            Call RefreshMRU()

            ' The SW edition needs the CAD system, so without it the type falls back to standalone
            ' and the names and title are refreshed; CADSystemName is not read again.
            If Not IsCADInstalled() And clsOptions.Instance.AppType = clsOptions.eAppType.CircuitWorksSW Then
                ShowMessage(langStr(154), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                clsOptions.Instance.AppType = clsOptions.eAppType.CircuitWorks
                Appname = clsOptions.Instance.AppName
                ShortAppname = clsOptions.Instance.ShortAppName
                Me.Text = Appname
            End If

            SetToolbars(objRevisions)

            'get any parameters
            commands = Environment.GetCommandLineArgs()
            ' Existence is checked again here because the file may have been removed while the
            ' form was being set up.
            If Not strFile = "" Then
                If My.Computer.FileSystem.FileExists(strFile) Then
                    OpenECADFile(strFile)
                End If
            End If
        Catch ex As Exception
            ' Any failure stops the remaining setup steps and shows the application name with the
            ' full exception text.
            ShowMessage(langStr(155, Appname, ex.ToString), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

#End Region

    'adds the image to the Tooltip
    Private Sub AddTooltip(ByVal btn As ButtonItem, ByVal titleResource As Integer, ByVal descResource As Integer)
        Dim sit As New SuperTooltipInfo
        ' The footer is set first, and the header and body come from the language table by
        ' resource number.
        SetTooltipFooter(sit)
        sit.HeaderText = langStr(titleResource)
        sit.BodyText = langStr(descResource)
        ' With the new icon set, the button's Icon is converted to a bitmap for the tooltip body;
        ' otherwise its Image is used as is.
        If UseNewIcons Then
            sit.BodyImage = btn.Icon.ToBitmap
        Else
            sit.BodyImage = btn.Image
        End If
        Me.SuperTooltip1.SetSuperTooltip(btn, sit)
    End Sub

#End Region

End Class
