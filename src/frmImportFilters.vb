' Shows a dialog listing import filter rules, each with an icon for its geometry type, and records
' whether the user confirmed with OK. The constructor translates the labels and buttons and loads
' the icon images. The caller then passes rules to SetRules to fill the list view, and reads
' UserCancelled once the form has closed.
Imports System.Reflection
Imports cwLanguage.clsLanguage

Public Class frmImportFilters
    ''' <summary>
    ''' Starts as True, so closing the form any way other than OK counts as a cancel.
    ''' </summary>
    Friend UserCancelled As Boolean = True
    Private UseNewIcons As Boolean = True
    Private rm As System.Resources.ResourceManager = _
        New System.Resources.ResourceManager("CircuitWorks.ResImages", Assembly.GetExecutingAssembly)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TranslateForm()

    End Sub

    Private Sub TranslateForm()
        lblCaption.Text = langStr(716)
        lblApply.Text = langStr(717)
        btnOK.Text = langStr(718)
        btnCancel.Text = langStr(719)

        If UseNewIcons Then ' US_12016
            ' Insert icons into the image list
            With ilListView
                .ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
                .ImageSize = New System.Drawing.Size(20, 20)


                ' Clearing first makes positions 0 to 8 in the image list match the order of the
                ' Add calls below, and SetRules relies on that order when it sets ImageIndex.
                .Images.Clear()

                .Images.Add("0", CType(rm.GetObject("I_CWComponentFilter_20"), System.Drawing.Image))
                .Images.Add("1", CType(rm.GetObject("I_CWNonPlatedHolesFilter_20"), System.Drawing.Image))
                .Images.Add("2", CType(rm.GetObject("I_CWPlatedHolesFilter_20"), System.Drawing.Image))
                .Images.Add("3", CType(rm.GetObject("I_CWTracesFilter_20"), System.Drawing.Image))
                .Images.Add("4", CType(rm.GetObject("I_CWPadsFilter_20"), System.Drawing.Image))
                .Images.Add("5", CType(rm.GetObject("I_CWFilledAreasFilter_20"), System.Drawing.Image))
                .Images.Add("6", CType(rm.GetObject("I_CWTextFilter_20"), System.Drawing.Image))
                .Images.Add("7", CType(rm.GetObject("I_CWKeepoutFilter_20"), System.Drawing.Image))
                .Images.Add("8", CType(rm.GetObject("I_CWViasFilter_20"), System.Drawing.Image))

            End With

        End If

    End Sub

    Public Sub SetRules(ByRef objRulesIn As cwUDTDEF.clsRules)

        Dim lvItem As ListViewItem
        Dim lItem As Integer
        Dim sRule As String
        Dim tmpRuleGeometry As Byte


        ' The list is rebuilt on each call, so calling again does not duplicate rows; an nRules of
        ' zero leaves it empty.
        lvRules.Items.Clear()
        With objRulesIn
            ' Add new rules
            For lItem = 0 To .nRules - 1
                lvItem = New ListViewItem
                sRule = .Rules(lItem).ToString

                ' Maps each geometry to its image position from TranslateForm, so a via rule gets
                ' 8, the vias icon. Any geometry not listed here gets 7, the keepout icon.
                Select Case .Rules(lItem).RuleGeometry

                    Case cgRULE_GEOMETRY_COMPONENT
                        tmpRuleGeometry = 0

                    Case cgRULE_GEOMETRY_NONPLATEDHOLE
                        tmpRuleGeometry = 1

                    Case cgRULE_GEOMETRY_HOLE
                        tmpRuleGeometry = 2

                    Case cgRULE_GEOMETRY_TRACE
                        tmpRuleGeometry = 3

                    Case cgRULE_GEOMETRY_PAD
                        tmpRuleGeometry = 4

                    Case cgRULE_GEOMETRY_SOLIDREGION
                        tmpRuleGeometry = 5

                    Case cgRULE_GEOMETRY_TEXT
                        tmpRuleGeometry = 6

                    Case cgRULE_GEOMETRY_VIA
                        tmpRuleGeometry = 8

                    Case Else
                        tmpRuleGeometry = 7

                End Select

                With lvItem
                    .Text = sRule
                    .ImageIndex = CInt(tmpRuleGeometry)
                    lvRules.Items.Add(lvItem)
                    ' This is called after Add, once the item belongs to the list view, so the
                    ' view scrolls to the newest row.
                    .EnsureVisible()
                End With ' lvItem

            Next
        End With ' objRulesIn

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only this handler clears the flag; the caller checks it after Close returns.
        UserCancelled = False
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        UserCancelled = True
        Me.Close()

    End Sub
End Class
