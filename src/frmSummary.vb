' Shows a pre-build summary of the first board in an ECAD model and lets the user choose Build or
' Cancel. The caller may set the trace-decal fields and showUseTraceDecalsOption, then calls
' ShowWarnings so the list and form height are set before the form is shown. ShowWarnings runs a
' fixed series of checks and adds one list row per problem. Each row carries a short tag code,
' which the selection handler maps to a translated explanation. After the form closes, the caller
' reads UserCancelled, NoBoard, UseTraceDecals and StoreDecalInModel.
Imports cwOPTDEF
Imports cwLanguage

Public Class frmSummary
    ''' <summary>
    ''' Starts True so that closing the form any way other than the Build button, including the
    ''' window's close box, counts as a cancel; only btnBuild_Click sets it to False.
    ''' </summary>
    Public UserCancelled As Boolean = True
    ''' <summary>
    ''' Set by ShowWarnings only when the board cannot build and its CAD path is empty or names a
    ''' file that does not exist.
    ''' </summary>
    Public NoBoard As Boolean = False
    Private ShortAppName As String
    ''' <summary>
    ''' Works both ways: a True value set before the form loads pre-checks the box, and the checkbox
    ''' click handler writes the user's choice back here.
    ''' </summary>
    Public UseTraceDecals As Boolean = False
    ''' <summary>
    ''' Cleared together with UseTraceDecals whenever the use-trace-decal box is unchecked, so it is
    ''' True only while both boxes are ticked.
    ''' </summary>
    Public StoreDecalInModel As Boolean = False
    ''' <summary>
    ''' When False, OnFormLoad unchecks and disables both trace-decal checkboxes.
    ''' </summary>
    Public showUseTraceDecalsOption As Boolean = True

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ShortAppName = clsOptions.Instance.ShortAppName
        ' The language must be set before TranslateForm runs, so that every langStr call below
        ' returns text in the configured language.
        clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage
        TranslateForm()
    End Sub
    Private Sub TranslateForm()
        Me.Text = clsOptions.Instance.AppName
        ' Translate form here...
        lblReview.Text = clsLanguage.langStr(241)
        lblCaption.Text = clsLanguage.langStr(242)
        ' Stays empty until a warning row is selected; lvWarnings_ItemSelectionChanged fills it.
        lblDescription.Text = ""
        gpWarnings.Text = clsLanguage.langStr(722)
        ' Buttons...
        btnBuild.Text = clsLanguage.langStr(736)
        btnCancel.Text = clsLanguage.langStr(719)
        'traces
        lblTracesInfo.Text = clsLanguage.langStr(2107)
        chkUseTraceDecal.Text = clsLanguage.langStr(2108)
        chkStoreDecal.Text = clsLanguage.langStr(2109)
    End Sub
    ''' <summary>
    ''' Every check reads only Boards(0), and rows are appended without clearing the list, so a
    ''' second call would add duplicate rows. Image 0 marks a blocking problem and image 1 a lesser
    ''' warning. bIssues records whether any row was added and drives the layout at the end.
    ''' </summary>
    Public Sub ShowWarnings(ByRef objECAD As cwUDTDEF.clsUDTDEF)
        Dim bIssues As Boolean = False
        Dim i As Integer
        Dim n As Integer
        Dim nCount As Integer
        NoBoard = False

        ' Total components minus filtered components gives the number that would be built; zero
        ' gives the single "no components" row (tag CO2), and the height checks in the Else branch
        ' are skipped.
        If objECAD.Boards(0).nComponents - objECAD.Boards(0).nFilteredComponents() = 0 Then
            ' No components
            AddListItem(clsLanguage.langStr(249), "CO2", 0)
            bIssues = True
        Else
            'Components
            i = objECAD.Boards(0).nZeroHeightComponents(n)
            ' The reported figure is i - n; for example, i = 5 and n = 2 gives a row that shows 3.
            If i - n > 0 Then
                ' Zero height components exist
                If clsOptions.Instance.AppType = clsOptions.eAppType.IEC_VB Then
                    AddListItem(clsLanguage.langStr(250, CStr(i - n)), "ZH", 1)
                Else
                    ' Report if options so specify
                    If clsOptions.Instance.ZeroHeightComponents Then
                        ' Model zero height components
                        AddListItem(clsLanguage.langStr(251, CStr(i - n)), "ZH", 1)
                    Else
                        AddListItem(clsLanguage.langStr(250, CStr(i - n)), "ZH", 1)
                    End If
                End If
                bIssues = True
            End If
            ' Zero height component instances
            nCount = 0
            ' Counts every instance with InstanceHeight 0 across all components, skipping
            ' components whose Instances is Nothing. This gives a separate ZH row alongside the
            ' per-component count above.
            For i = 0 To objECAD.Boards(0).Components.Count - 1
                If Not IsNothing(objECAD.Boards(0).Components(i).Instances) Then
                    For k = 0 To objECAD.Boards(0).Components(i).Instances.Count - 1
                        If objECAD.Boards(0).Components(i).Instances(k).InstanceHeight = 0 Then
                            nCount = nCount + 1
                        End If
                    Next k
                End If
            Next
            If nCount > 0 Then
                AddListItem(clsLanguage.langStr(2163, CStr(nCount)), "ZH", 1)
                lvWarnings.Scrollable = True
                bIssues = True
            End If
        End If
        If objECAD.Boards(0).Height = 0 Then
            ' Board has no height.
            AddListItem(clsLanguage.langStr(243), "BO", 0)
            bIssues = True
        End If

        ' The board-file checks run only when the board is not in the CanBuild state. The two
        ' checks are independent Ifs, not ElseIf, so one board can add both BD1 and BD2 rows.
        If objECAD.Boards(0).Buildstatus <> cwUDTDEF.clsBaseComponent.enmBuildStatus.CanBuild Then
            If objECAD.Boards(0).CADPath = "" Then
                ' Input box for existing board part is empty.
                AddListItem(clsLanguage.langStr(244), "BD1", 0)
                bIssues = True
                NoBoard = True
            End If
            If Not My.Computer.FileSystem.FileExists(objECAD.Boards(0).CADPath) Then
                ' File not found.
                AddListItem(clsLanguage.langStr(245), "BD2", 0)
                bIssues = True
                NoBoard = True
            End If
        End If

        'Holes
        i = objECAD.Boards(0).nNonPlatedHoles - objECAD.Boards(0).nFilteredNonPlatedHoles()
        ' The comparison is strict. With HoleWarning = 100, 100 unfiltered holes add no row and
        ' 101 add one. The same strict rule applies to every threshold below.
        If i > clsOptions.Instance.HoleWarning Then
            AddListItem(clsLanguage.langStr(246, ShortAppName, i.ToString), "HO", 0)
            bIssues = True
        End If
        i = objECAD.Boards(0).nPlatedHoles - objECAD.Boards(0).nFilteredPlatedHoles()
        If i > clsOptions.Instance.HoleWarning Then
            AddListItem(clsLanguage.langStr(247, ShortAppName, i.ToString), "HO", 0)
            bIssues = True
        End If
        'new components
        i = objECAD.Boards(0).nNewComponents(False)
        If i > clsOptions.Instance.NewComponentWarning Then
            AddListItem(clsLanguage.langStr(248, ShortAppName, i.ToString), "CO", 0)
            bIssues = True
        End If
        'Padstacks
        If clsOptions.Instance.ModelCopperFeaturesAs <> clsOptions.eModelCopperFeaturesAs.PADS Then
            i = objECAD.Boards(0).nPads - objECAD.Boards(0).nFilteredPads()
            If i > clsOptions.Instance.PadWarning Then
                AddListItem(clsLanguage.langStr(252, ShortAppName, i.ToString), "PD", 0)
                bIssues = True
            End If
            'traces
            i = objECAD.Boards(0).nTraces - objECAD.Boards(0).nFilteredTraces()
            If i > clsOptions.Instance.TraceWarning Then
                AddListItem(clsLanguage.langStr(253, ShortAppName, i.ToString), "TR", 0)
                bIssues = True
            End If
            'filled areas
            i = objECAD.Boards(0).nFilledAreas - objECAD.Boards(0).nFilteredFilledAreas()
            If i > clsOptions.Instance.AreaWarning Then
                AddListItem(clsLanguage.langStr(254, ShortAppName, i.ToString), "FA", 0)
                bIssues = True
            End If
        End If
        'route keep-ins
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kRouteKeepin, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "RI", 0)
            bIssues = True
        End If
        'placement keep-ins
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kPlacementKeepin, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "CI", 0)
            bIssues = True
        End If
        'route keep-outs
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kRouteKeepout, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "RK", 0)
            bIssues = True
        End If
        'placement keep-outs
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kPlacementKeepout, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "CK", 0)
            bIssues = True
        End If
        'via
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.WIRE, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "VK", 0)
            bIssues = True
        End If
        'trace keep-outs
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kTraceKeepout, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "TK", 0)
            bIssues = True
        End If
        'test-point keep-outs
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.TestPKeepOut, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "PK", 0)
            bIssues = True
        End If
        'silkscreen keep-outs
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kSilkKeepout, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "SK", 0)
            bIssues = True
        End If
        'hole keep-outs
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.HoleKeepOut, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "HK", 0)
            bIssues = True
        End If
        'other
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kOtherOutline, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "OO", 0)
            bIssues = True
        End If
        'component groups
        i = objECAD.Boards(0).nComponentsOfType(cwUDTDEF.clsBaseComponent.ComponentType.kCompGroup, n)
        If i - n > clsOptions.Instance.OutlineWarning Then
            AddListItem(clsLanguage.langStr(259, ShortAppName, (i - n).ToString), "CG", 0)
            bIssues = True
        End If

        'Check options that may affect build to ensure user understands potential problems prior to build. For example, if fix components is not turned on, rotating components may result in broken assemblies 
        If clsOptions.Instance.FixComponents And clsOptions.Instance.FeatureTreeName <> 0 Then
            AddListItem(clsLanguage.langStr(255, ShortAppName), "WN1", 1)
            bIssues = True
        ElseIf Not clsOptions.Instance.FixComponents And clsOptions.Instance.FeatureTreeName <> 0 Then
            AddListItem(clsLanguage.langStr(256, ShortAppName), "WN2", 1)
            bIssues = True
        ElseIf clsOptions.Instance.FixComponents And clsOptions.Instance.FeatureTreeName = 0 Then
            AddListItem(clsLanguage.langStr(257, ShortAppName), "WN3", 1)
            bIssues = True
        End If

        If clsOptions.Instance.ConstrainGeometry Then
            AddListItem(clsLanguage.langStr(258, ShortAppName), "WN4", 1)
            bIssues = True
        End If

        'Show/hide static text objects 
        If bIssues Then
            lvWarnings.Items(0).Selected = True
            picCritical.Visible = True
            lblReview.Text = clsLanguage.langStr(241)
            gpWarnings.Visible = True
            Me.MinimumSize = New Size(510, 400)
            Me.Height = 400
            btnCancel.TabIndex = 0
        Else
            picMainInfo.Visible = True
            lblReview.Text = clsLanguage.langStr(260, ShortAppName)
            gpWarnings.Visible = False
            Me.MinimumSize = New Size(510, 240)
            Me.Height = 240
            btnBuild.TabIndex = 0
        End If
        'Enable / disable traces dialog 
        If objECAD.Boards(0).nTraces = 0 Then
            chkUseTraceDecal.Enabled = False
            chkStoreDecal.Enabled = False
            lblTracesInfo.Enabled = False
            picTracesInfo.Enabled = False
        Else
            chkUseTraceDecal.Enabled = True
            chkStoreDecal.Enabled = True
            lblTracesInfo.Enabled = True
            picTracesInfo.Enabled = True
        End If


    End Sub
    ''' <summary>
    ''' Adds a leading space to the text and stores TagIn in the item's Tag;
    ''' lvWarnings_ItemSelectionChanged later reads that Tag to choose a description. EnsureVisible
    ''' scrolls the list to each new row.
    ''' </summary>
    Private Sub AddListItem(ByVal TextIn As String, ByVal TagIn As String, ByVal ImageNo As Byte)
        Dim l As ListViewItem
        TextIn = " " & TextIn
        If ImageNo < 0 Then
            l = lvWarnings.Items.Add(TextIn)
        Else
            l = lvWarnings.Items.Add(TextIn, ImageNo)
        End If
        l.Tag = TagIn
        l.EnsureVisible()
        l = Nothing
    End Sub
    Private Sub btnBuild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuild.Click
        ' This is the only place UserCancelled becomes False, so the caller treats the build as
        ' confirmed only after this click.
        UserCancelled = False
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        UserCancelled = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' This event fires for both selection and deselection. When the selection is cleared,
    ''' SelectedItems is empty and the index throws. The empty Catch then leaves the previous
    ''' description on screen.
    ''' </summary>
    Private Sub lvWarnings_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvWarnings.ItemSelectionChanged
        Dim sCode As String

        Try
            sCode = lvWarnings.SelectedItems(0).Tag.ToString
            Select Case sCode
                Case "BO"
                    lblDescription.Text = clsLanguage.langStr(261, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "BD1"
                    lblDescription.Text = clsLanguage.langStr(262, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "BD2"
                    lblDescription.Text = clsLanguage.langStr(263, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "HO"
                    lblDescription.Text = clsLanguage.langStr(264)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "CO"
                    lblDescription.Text = clsLanguage.langStr(265)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "PD"
                    lblDescription.Text = clsLanguage.langStr(266)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "TR"
                    lblDescription.Text = clsLanguage.langStr(267)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "FA"
                    lblDescription.Text = clsLanguage.langStr(268)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "CO1"
                    lblDescription.Text = clsLanguage.langStr(269)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "CO2"
                    lblDescription.Text = clsLanguage.langStr(270)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "OT"
                    lblDescription.Text = clsLanguage.langStr(271)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "ZH"
                    ' The ZH text is chosen from the ZeroHeightComponents option alone, whatever
                    ' the application type.
                    If Not clsOptions.Instance.ZeroHeightComponents Then
                        lblDescription.Text = clsLanguage.langStr(272, ShortAppName)
                    Else
                        lblDescription.Text = clsLanguage.langStr(273, ShortAppName)
                    End If
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "WN1"
                    lblDescription.Text = clsLanguage.langStr(274)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "WN2"
                    lblDescription.Text = clsLanguage.langStr(275)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "WN3"
                    lblDescription.Text = clsLanguage.langStr(276)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "WN4"
                    lblDescription.Text = clsLanguage.langStr(277)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "NW"
                    lblDescription.Text = clsLanguage.langStr(278, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                Case "RI", "CI", "RK", "CK", "VK", "TK", "PK", "SK", "HK", "OO", "CG", "UG"
                    lblDescription.Text = clsLanguage.langStr(1424, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                ' Any tag without a case hides the description label and its icon.
                Case Else
                    lblDescription.Text = ""
                    lblDescription.Visible = False
                    picInfo.Visible = False
            End Select
        Catch
            ' ignore...
        End Try
    End Sub

    Private Sub frmSummary_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the list's single column two pixels narrower than the list, so that each row's
        ' text spans the full list width.
        lvWarnings.Columns(0).Width = lvWarnings.Width - 2
    End Sub

    ''' <summary>
    ''' Handles Click, not CheckedChanged. Unchecking clears and disables the store option and
    ''' resets both public fields, so StoreDecalInModel cannot remain True without UseTraceDecals.
    ''' </summary>
    Private Sub OnUseTraceDecals(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseTraceDecal.Click

        If chkUseTraceDecal.Checked Then
            chkStoreDecal.Enabled = True
            UseTraceDecals = True
        Else
            chkStoreDecal.Checked = False
            chkStoreDecal.Enabled = False
            UseTraceDecals = False
            StoreDecalInModel = False
        End If
    End Sub

    Private Sub OnStoreDecal(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStoreDecal.Click

        ' Mirrors the checkbox state into StoreDecalInModel, which the caller reads after the form
        ' closes.
        If chkStoreDecal.Checked Then
            StoreDecalInModel = True
        Else
            StoreDecalInModel = False
        End If
    End Sub

    ''' <summary>
    ''' Runs when the form is first shown, after the caller has set the public fields. These lines
    ''' only ever check the boxes and never uncheck them, so a False field leaves the designer's
    ''' state as it is.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If UseTraceDecals Then chkUseTraceDecal.Checked = True
        If StoreDecalInModel Then chkStoreDecal.Checked = True

        'This option can be turned off by setting showUseTraceDecalsOption = False
        If showUseTraceDecalsOption = False Then
            chkStoreDecal.Checked = False
            chkStoreDecal.Enabled = False
            chkUseTraceDecal.Checked = False
            chkUseTraceDecal.Enabled = False
        End If
    End Sub
End Class
