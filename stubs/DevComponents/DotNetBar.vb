' Stand-in for the DevComponents DotNetBar user-interface library, written from the calls that the
' CircuitWorks program makes. It draws a plain ribbon, dock panes, status bar, tooltips, message box
' and tree list on ordinary Windows Forms. Cosmetic settings (colours, styles, LicenseKey) are only
' stored. Items, enums, event arguments, forms, tooltips and the message box are in this file.

Namespace DevComponents.DotNetBar.Rendering
    Public Enum eOffice2007ColorScheme
        Blue
        Silver
        Black
    End Enum
End Namespace

Namespace DevComponents.Editors
    Public Class ComboItem
        Public Property Text As String
        Public Property Image As Image
    End Class
End Namespace

Namespace DevComponents.DotNetBar

#Region "Enums"
    Public Enum eCornerType
        [Default]
        Square
        Rounded
    End Enum
    Public Enum eButtonStyle
        [Default]
        ImageAndText
    End Enum
    ' Yellow and Lemon are named by the program; any other value gives the system tooltip colours.
    Public Enum eTooltipColor
        [Default]
        Yellow
        Lemon
    End Enum
    Public Enum eDotNetBarStyle
        Office2007
    End Enum
    Public Enum eOrientation
        Horizontal
        Vertical
    End Enum
    Public Enum eHorizontalItemsAlignment
        Left
        Center
        Right
    End Enum
    Public Enum eVerticalItemsAlignment
        Top
        Middle
        Bottom
    End Enum
    Public Enum eLayoutType
        Toolbar
        DockContainer
    End Enum
    Public Enum eGrabHandleStyle
        None
        Caption
        ResizeHandle
    End Enum
    Public Enum eColorSchemePart
        None
        PanelBackground
        PanelBackground2
        PanelBorder
        PanelText
    End Enum
    Public Enum eButtonColor
        [Default]
        OrangeWithBackground
    End Enum
    ' Values are the Keys combinations, so a key press maps straight onto a shortcut.
    Public Enum eShortcut
        None = 0
        F1 = Keys.F1
        Del = Keys.Delete
        Ins = Keys.Insert
        CtrlA = Keys.Control Or Keys.A
        CtrlC = Keys.Control Or Keys.C
        CtrlO = Keys.Control Or Keys.O
        CtrlS = Keys.Control Or Keys.S
        CtrlV = Keys.Control Or Keys.V
        CtrlX = Keys.Control Or Keys.X
        CtrlY = Keys.Control Or Keys.Y
        CtrlZ = Keys.Control Or Keys.Z
    End Enum
    Public Enum eMenuVisibility
        VisibleAlways
        VisibleIfRecentlyUsed
    End Enum
    Public Enum eItemAlignment
        Near
        Far
    End Enum
    Public Enum eHotTrackingStyle
        [Default]
        Image
    End Enum
    Public Enum eBorderType
        None
        SingleLine
        Etched
    End Enum
    Public Enum eBorderSide
        None
        Bottom
    End Enum
    Public Enum eBarType
        Toolbar
        StatusBar
    End Enum
#End Region

#Region "Event arguments"
    Public Class LocalizeEventArgs
        Inherits EventArgs
        Public Property Key As String
        Public Property LocalizedValue As String
        Public Property Handled As Boolean
    End Class
    Public Class RibbonCustomizeEventArgs
        Inherits EventArgs
        Public Property PopupMenu As BaseItem
    End Class
    Public Class PopupOpenEventArgs
        Inherits EventArgs
    End Class
    Public Class SuperTooltipEventArgs
        Inherits EventArgs
        Public Sub New(source As Object)
            Me.Source = source
        End Sub
        Public ReadOnly Property Source As Object
    End Class
    Public Class BarClosingEventArgs
        Inherits CancelEventArgs
    End Class
    Public Class DockTabClosingEventArgs
        Inherits CancelEventArgs
    End Class
    Public Class AutoHideDisplayEventArgs
        Inherits EventArgs
    End Class
#End Region

#Region "Style records (stored only)"
    Public Class ElementStyle
        Public Property [Class] As String = ""
        Public Property CornerType As eCornerType
        Public Property Name As String
        Public Property TextColor As Color = Color.Empty
        Public Property BackColor As Color = Color.Empty
    End Class
    Public Class ColorPart
        Public Property ColorSchemePart As eColorSchemePart
    End Class
    Public Class PanelStyle
        Public Property Alignment As StringAlignment
        Public ReadOnly Property BackColor1 As New ColorPart
        Public ReadOnly Property BackColor2 As New ColorPart
        Public ReadOnly Property BorderColor As New ColorPart
        Public ReadOnly Property ForeColor As New ColorPart
        Public Property GradientAngle As Integer
    End Class
    ' Captions of the quick-access-toolbar customize menu; QatCustomizeMenuLabel heads it.
    Public Class RibbonSystemText
        Public Property MaximizeRibbonText As String
        Public Property MinimizeRibbonText As String
        Public Property QatAddItemText As String
        Public Property QatCustomizeMenuLabel As String = "Customize Quick Access Toolbar"
        Public Property QatCustomizeText As String
        Public Property QatDialogAddButton As String
        Public Property QatDialogCancelButton As String
        Public Property QatDialogCaption As String
        Public Property QatDialogCategoriesLabel As String
        Public Property QatDialogOkButton As String
        Public Property QatDialogPlacementCheckbox As String
        Public Property QatDialogRemoveButton As String
        Public Property QatPlaceAboveRibbonText As String
        Public Property QatPlaceBelowRibbonText As String
        Public Property QatRemoveItemText As String
    End Class

    Public NotInheritable Class RibbonPredefinedColorSchemes
        Friend Shared Back As Color = Color.FromArgb(219, 230, 244)
        ' Tints the ribbon, its groups and the status bar of the form.
        Public Shared Sub ChangeOffice2007ColorTable(target As Control, scheme As Rendering.eOffice2007ColorScheme)
            Select Case scheme
                Case Rendering.eOffice2007ColorScheme.Blue : Back = Color.FromArgb(219, 230, 244)
                Case Rendering.eOffice2007ColorScheme.Silver : Back = Color.FromArgb(232, 234, 238)
                Case Else : Back = Color.FromArgb(200, 204, 210)
            End Select
            Tint(target)
        End Sub
        Private Shared Sub Tint(c As Control)
            If TypeOf c Is ItemHost OrElse TypeOf c Is RibbonPanel Then c.BackColor = Back
            For Each k As Control In c.Controls
                Tint(k)
            Next
        End Sub
    End Class
#End Region

#Region "Items"
    Public Class SubItemsCollection
        Inherits Collection(Of BaseItem)
        Private ReadOnly mItem As BaseItem, mHost As ItemHost
        Friend Sub New(item As BaseItem, host As ItemHost)
            mItem = item : mHost = host
        End Sub
        Public Sub AddRange(items As BaseItem())
            For Each i In items
                Add(i)
            Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As BaseItem)
            MyBase.InsertItem(index, item)
            item.mParent = mItem : item.mHost = mHost
            Touch()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).mParent = Nothing : Me(index).mHost = Nothing
            MyBase.RemoveItem(index)
            Touch()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each i In Me
                i.mParent = Nothing : i.mHost = Nothing
            Next
            MyBase.ClearItems()
            Touch()
        End Sub
        Private Sub Touch()
            If mItem IsNot Nothing Then mItem.Changed() Else mHost.ItemChanged()
        End Sub
    End Class

    Public Class BaseItem
        Inherits Component
        Friend mParent As BaseItem, mHost As ItemHost, Tip As SuperTooltip
        Private mText As String = "", mVisible As Boolean = True, mEnabled As Boolean = True
        Public Event Click As EventHandler
        Friend Popup As ToolStripDropDown
        Public Sub New()
            SubItems = New SubItemsCollection(Me, Nothing)
        End Sub
        ''' <summary>Closes the popup menu this item opened, if it is still open.</summary>
        Public Sub ClosePopup()
            If Popup IsNot Nothing Then Popup.Close()
        End Sub
        Public ReadOnly Property SubItems As SubItemsCollection
        Public Property Name As String
        Public Property Tag As Object
        Public Property Stretch As Boolean
        Public Property CanCustomize As Boolean = True
        Public Property Tooltip As String = ""
        Public Property ItemAlignment As eItemAlignment
        Public Property Text As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = If(value, "") : Changed()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(value As Boolean)
                mVisible = value : Changed()
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(value As Boolean)
                mEnabled = value : Changed()
            End Set
        End Property
        Friend Overridable ReadOnly Property TipText As String
            Get
                Return Tooltip
            End Get
        End Property
        ' Repaints (and re-measures) the control that shows this item or its top container.
        Friend Sub Changed()
            Dim i As BaseItem = Me
            Do While i.mParent IsNot Nothing
                i = i.mParent
            Loop
            If i.mHost IsNot Nothing Then i.mHost.ItemChanged()
        End Sub
        ' A user click (ribbon, menu or shortcut).
        Friend Overridable Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
        ' Text without mnemonics or markup tags, and the text of a <div> part (shown as a tooltip).
        Friend Shared Function Plain(s As String) As String
            Return Regex.Replace(If(s, ""), "<[^>]*>", "").Replace("&&", ChrW(1)).Replace("&", "").Replace(ChrW(1), "&")
        End Function
        Friend Shared Function Detail(s As String) As String
            Dim i = If(s, "").IndexOf("<div", StringComparison.OrdinalIgnoreCase)
            Return If(i < 0, "", Plain(s.Substring(i)))
        End Function
    End Class

    Public Class ButtonItem
        Inherits BaseItem
        Private mChecked As Boolean, mImage As Image, mIcon As Icon, mIconBmp As Image
        Public Event PopupOpen(sender As Object, e As PopupOpenEventArgs)
        ' Click never toggles Checked: the program flips it itself.
        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                mChecked = value : Changed()
            End Set
        End Property
        Public Property Image As Image
            Get
                Return mImage
            End Get
            Set(value As Image)
                mImage = value : Changed()
            End Set
        End Property
        ' When set, the icon is shown in place of Image.
        Public Property Icon As Icon
            Get
                Return mIcon
            End Get
            Set(value As Icon)
                mIcon = value : mIconBmp = If(value Is Nothing, Nothing, value.ToBitmap) : Changed()
            End Set
        End Property
        Friend ReadOnly Property Picture As Image
            Get
                Return If(mIconBmp, mImage)
            End Get
        End Property
        Public ReadOnly Property Shortcuts As New List(Of eShortcut)
        Public Property ButtonStyle As eButtonStyle
        Public Property AutoExpandOnClick As Boolean
        Public Property ShowSubItems As Boolean = True
        Public Property ColorTable As eButtonColor
        Public Property HotTrackingStyle As eHotTrackingStyle
        Public Property ImagePaddingHorizontal As Integer
        Public Property ImagePaddingVertical As Integer
        Public Property SubItemsExpandWidth As Integer
        Friend Sub RaisePopupOpen()
            RaiseEvent PopupOpen(Me, New PopupOpenEventArgs)
        End Sub
    End Class

    Public Class Office2007StartButton
        Inherits ButtonItem
    End Class

    Public Class CheckBoxItem
        Inherits BaseItem
        Private mChecked As Boolean
        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                mChecked = value : Changed()
            End Set
        End Property
        ' False keeps the popup open after a click.
        Public Property AutoCollapseOnClick As Boolean = True
        ' A user click toggles first, so the Click handler reads the new state.
        Friend Overrides Sub PerformClick()
            Checked = Not Checked
            MyBase.PerformClick()
        End Sub
    End Class

    Public Class LabelItem
        Inherits BaseItem
        Public Property TextAlignment As StringAlignment
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property BorderType As eBorderType
        Public Property BorderSide As eBorderSide
        Public Property PaddingLeft As Integer
        Public Property PaddingRight As Integer
        Public Property PaddingTop As Integer
        Public Property PaddingBottom As Integer
    End Class

    Public Class ProgressBarItem
        Inherits BaseItem
        Private mMax As Integer = 100, mValue As Integer
        Public Property Maximum As Integer
            Get
                Return mMax
            End Get
            Set(value As Integer)
                mMax = value : Changed()
            End Set
        End Property
        Public Property Value As Integer
            Get
                Return mValue
            End Get
            Set(value As Integer)
                mValue = value : Changed()
            End Set
        End Property
        Public Property Width As Integer = 100
        Public ReadOnly Property BackStyle As New ElementStyle
        Public Property ChunkGradientAngle As Single
        Public Property MenuVisibility As eMenuVisibility
        Public Property RecentlyUsed As Boolean
    End Class

    ' The arrow at the end of the quick-access toolbar; its menu shows or hides the QAT buttons.
    Public Class QatCustomizeItem
        Inherits BaseItem
        Friend Overrides ReadOnly Property TipText As String
            Get
                Return LocalizationKeys.Localize(LocalizationKeys.QatCustomizeTooltip, "Customize Quick Access Toolbar")
            End Get
        End Property
    End Class

    ' Invisible layout box: a column (Vertical) or row of items in a ribbon group, a section in a menu.
    Public Class ItemContainer
        Inherits BaseItem
        Friend LaidOut As Size
        Public Property LayoutOrientation As eOrientation
        Public Property MinimumSize As Size
        Public ReadOnly Property Size As Size
            Get
                Return If(LaidOut.IsEmpty, MinimumSize, LaidOut)
            End Get
        End Property
        Public Property MultiLine As Boolean
        Public Property ResizeItemsToFit As Boolean
        Public Property ItemSpacing As Integer
        Public Property HorizontalItemAlignment As eHorizontalItemsAlignment
        Public Property VerticalItemAlignment As eVerticalItemsAlignment
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public ReadOnly Property TitleStyle As New ElementStyle
    End Class

    Public Class RibbonTabItem
        Inherits BaseItem
        Friend mChecked As Boolean
        Public Property Panel As RibbonPanel
        ' The selected tab.
        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                If value AndAlso TypeOf mHost Is RibbonControl Then
                    DirectCast(mHost, RibbonControl).SelectedRibbonTabItem = Me
                Else
                    mChecked = value
                End If
            End Set
        End Property
        Public Sub [Select]()
            Checked = True
        End Sub
    End Class

    ' The single tab of a dock bar; Control is the pane's content.
    Public Class DockContainerItem
        Inherits BaseItem
        Private mControl As Control
        Public Property Control As Control
            Get
                Return mControl
            End Get
            Set(value As Control)
                mControl = value : Changed()
            End Set
        End Property
        Public Property DefaultFloatingSize As Size
    End Class
#End Region

#Region "Forms"
    ''' <summary>
    ''' An empty subclass, so the window keeps the plain system frame and caption, whereas the
    ''' library's Office2007Form paints its own styled frame.
    ''' </summary>
    Public Class Office2007Form
        Inherits Form
    End Class

    Public Class Office2007RibbonForm
        Inherits Form
        Public Property EnableGlass As Boolean
        ' Ribbon button shortcuts (Ctrl+O, Ctrl+S) work wherever the focus is, MDI children included.
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            For Each c As Control In Controls
                If TypeOf c Is RibbonControl AndAlso DirectCast(c, RibbonControl).DoShortcut(keyData) Then Return True
            Next
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
        ' Mono raises no MdiChildActivate when closing a child activates the next one, nor when a click
        ' activates another child (Windows does), so the main window would keep working on the old
        ' child: raise it once the child is gone, and when a child other than the last one activates.
        ' Its Activated alone misses some: Mono skips it for a child that lost its last activation while
        ' the focus was outside it (on the ribbon or a pane: no Deactivate then), so the focus that every
        ' activation gives the child counts too.
        ' Mono takes a child out before its FormClosed, so a child maximised as it closes leaves its
        ' successor normal: maximise that one once the child is gone, as Windows does.
        Private mLastActive As Form
        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is MdiClient Then
                AddHandler e.Control.ControlRemoved, Sub(o, a) If IsHandleCreated Then BeginInvoke(New Action(Of Form)(AddressOf ChildGone), a.Control)
                AddHandler e.Control.ControlAdded, Sub(o, a) If TypeOf a.Control Is Form Then AddHandler DirectCast(a.Control, Form).Activated, AddressOf ChildActivated : AddHandler a.Control.GotFocus, AddressOf ChildActivated : AddHandler DirectCast(a.Control, Form).FormClosing, AddressOf ChildClosing
            End If
        End Sub
        Private Sub ChildGone(gone As Form)
            If IsDisposed Then Return
            If gone.WindowState = FormWindowState.Maximized AndAlso ActiveMdiChild IsNot Nothing Then ActiveMdiChild.WindowState = FormWindowState.Maximized
            OnMdiChildActivate(EventArgs.Empty)
        End Sub
        ' Deferred, so that a child closing meanwhile is done with its own closing events first.
        Private Sub ChildActivated(sender As Object, e As EventArgs)
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(Sub() If Not IsDisposed AndAlso sender IsNot mLastActive AndAlso sender Is ActiveMdiChild Then OnMdiChildActivate(EventArgs.Empty)))
        End Sub
        ' A click on the close box of another child activates it first (Windows does), so the main window hears its close.
        Private Sub ChildClosing(sender As Object, e As FormClosingEventArgs)
            If sender IsNot mLastActive AndAlso e.CloseReason <> CloseReason.MdiFormClosing Then DirectCast(sender, Form).Activate() : OnMdiChildActivate(EventArgs.Empty)
        End Sub
        Protected Overrides Sub OnMdiChildActivate(e As EventArgs)
            mLastActive = ActiveMdiChild
            MyBase.OnMdiChildActivate(e)
        End Sub
    End Class
#End Region

#Region "Tooltips"
    Public Class SuperTooltipInfo
        Public Sub New()
        End Sub
        Public Sub New(headerText As String, footerText As String, bodyText As String, bodyImage As Image, footerImage As Image, color As eTooltipColor)
            Me.HeaderText = headerText : Me.FooterText = footerText : Me.BodyText = bodyText
            Me.BodyImage = bodyImage : Me.FooterImage = footerImage : Me.Color = color
        End Sub
        Public Property HeaderText As String
        Public Property BodyText As String
        Public Property FooterText As String
        Public Property BodyImage As Image
        Public Property FooterImage As Image
        Public Property Color As eTooltipColor
    End Class

    ' Tooltip provider for items. While a tooltip shows, BeforeTooltipDisplay has told the program
    ' which item is under the mouse; TooltipClosed follows when it hides.
    Public Class SuperTooltip
        Inherits Component
        Private ReadOnly mTips As New Dictionary(Of Object, SuperTooltipInfo)
        Private Shared sPanel As TipPanel, sOwner As SuperTooltip
        Public Event BeforeTooltipDisplay(sender As Object, e As SuperTooltipEventArgs)
        Public Event TooltipClosed(sender As Object, e As EventArgs)
        Public Property DefaultTooltipSettings As SuperTooltipInfo
        Public Property LicenseKey As String
        Public Sub SetSuperTooltip(item As Object, info As SuperTooltipInfo)
            If info Is Nothing Then mTips.Remove(item) Else mTips(item) = info
            If TypeOf item Is BaseItem Then DirectCast(item, BaseItem).Tip = If(info Is Nothing, Nothing, Me)
        End Sub
        Friend Function Info(item As Object) As SuperTooltipInfo
            Dim i As SuperTooltipInfo = Nothing
            mTips.TryGetValue(item, i)
            Return i
        End Function

        ' Shows the tooltip of an item below rectangle r of the host control, inside the host's form.
        Friend Shared Sub ShowTip(item As BaseItem, host As Control, r As Rectangle)
            HideTip()
            Dim f = host.FindForm()
            If f Is Nothing Then Return
            Dim owner = item.Tip
            Dim inf = If(owner Is Nothing, Nothing, owner.Info(item))
            If inf Is Nothing Then
                If item.TipText = "" Then Return
                inf = New SuperTooltipInfo With {.BodyText = item.TipText}
            End If
            If owner IsNot Nothing Then owner.RaiseBefore(item)
            sPanel = New TipPanel(inf)
            Dim p = f.PointToClient(host.PointToScreen(New Point(r.Left, r.Bottom + 2)))
            If p.Y + sPanel.Height > f.ClientSize.Height Then p.Y = f.PointToClient(host.PointToScreen(r.Location)).Y - sPanel.Height - 2
            p.X = Math.Max(0, Math.Min(p.X, f.ClientSize.Width - sPanel.Width))
            sPanel.Location = p
            f.Controls.Add(sPanel)
            sPanel.BringToFront()
            sOwner = owner
        End Sub
        Friend Shared Sub HideTip()
            If sPanel Is Nothing Then Return
            Dim p = sPanel, o = sOwner
            sPanel = Nothing : sOwner = Nothing
            If p.Parent IsNot Nothing Then p.Parent.Controls.Remove(p)
            p.Dispose()
            If o IsNot Nothing Then o.RaiseClosed()
        End Sub
        Private Sub RaiseBefore(item As BaseItem)
            RaiseEvent BeforeTooltipDisplay(Me, New SuperTooltipEventArgs(item))
        End Sub
        Private Sub RaiseClosed()
            RaiseEvent TooltipClosed(Me, EventArgs.Empty)
        End Sub
    End Class

    ' The tooltip box: bold header, body image and text, then a footer line.
    Friend Class TipPanel
        Inherits Control
        Private Const W As Integer = 270
        Private ReadOnly mInfo As SuperTooltipInfo
        Friend Sub New(info As SuperTooltipInfo)
            mInfo = info
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            Select Case info.Color
                Case eTooltipColor.Yellow : BackColor = Color.FromArgb(255, 252, 214)
                Case eTooltipColor.Lemon : BackColor = Color.FromArgb(255, 250, 205)
                Case Else : BackColor = SystemColors.Info
            End Select
            ForeColor = SystemColors.InfoText
            Size = New Size(W, Render(Nothing))
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Render(e.Graphics)
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub
        ' Lays the parts out top to bottom, drawing them when g is given; returns the height.
        Private Function Render(g As Graphics) As Integer
            Const F = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
            Dim y = 6
            If mInfo.HeaderText <> "" Then
                Using b As New Font(Font, FontStyle.Bold)
                    Dim h = TextRenderer.MeasureText(mInfo.HeaderText, b, New Size(W - 16, 0), F).Height
                    If g IsNot Nothing Then TextRenderer.DrawText(g, mInfo.HeaderText, b, New Rectangle(8, y, W - 16, h), ForeColor, F)
                    y += h + 4
                End Using
            End If
            Dim x = 8, imgH = 0
            If mInfo.BodyImage IsNot Nothing Then
                Dim s = Fit(mInfo.BodyImage, 32)
                If g IsNot Nothing Then g.DrawImage(mInfo.BodyImage, New Rectangle(New Point(x, y), s))
                x += s.Width + 6 : imgH = s.Height
            End If
            If mInfo.BodyText <> "" OrElse imgH > 0 Then
                Dim h = TextRenderer.MeasureText(If(mInfo.BodyText, ""), Font, New Size(W - x - 8, 0), F).Height
                If g IsNot Nothing Then TextRenderer.DrawText(g, mInfo.BodyText, Font, New Rectangle(x, y, W - x - 8, h), ForeColor, F)
                y += Math.Max(h, imgH) + 6
            End If
            If mInfo.FooterText <> "" Then
                If g IsNot Nothing Then g.DrawLine(SystemPens.ControlDark, 6, y, W - 6, y)
                y += 4 : x = 8
                If mInfo.FooterImage IsNot Nothing Then
                    If g IsNot Nothing Then g.DrawImage(mInfo.FooterImage, x, y, 16, 16)
                    x += 20
                End If
                Dim h = Math.Max(16, TextRenderer.MeasureText(mInfo.FooterText, Font, New Size(W - x - 8, 0), F).Height)
                If g IsNot Nothing Then TextRenderer.DrawText(g, mInfo.FooterText, Font, New Rectangle(x, y, W - x - 8, h), ForeColor, F)
                y += h + 4
            End If
            Return y + 2
        End Function
        Friend Shared Function Fit(img As Image, max As Integer) As Size
            If img.Width <= max AndAlso img.Height <= max Then Return img.Size
            Dim k = max / Math.Max(img.Width, img.Height)
            Return New Size(CInt(img.Width * k), CInt(img.Height * k))
        End Function
    End Class
#End Region

#Region "Message box"
    Public NotInheritable Class LocalizationKeys
        Public Const MessageBoxOkButton As String = "MessageBoxOkButton"
        Public Const MessageBoxCancelButton As String = "MessageBoxCancelButton"
        Public Const MessageBoxYesButton As String = "MessageBoxYesButton"
        Public Const MessageBoxNoButton As String = "MessageBoxNoButton"
        Public Const QatCustomizeTooltip As String = "QatCustomizeTooltip"
        Public Shared Event LocalizeString(sender As Object, e As LocalizeEventArgs)
        ' Asks the program for the text of a key; the default stands when no handler answers.
        Friend Shared Function Localize(key As String, def As String) As String
            Dim e As New LocalizeEventArgs With {.Key = key}
            RaiseEvent LocalizeString(Nothing, e)
            Return If(e.Handled AndAlso e.LocalizedValue IsNot Nothing, e.LocalizedValue, def)
        End Function
    End Class

    ' A message box whose button captions come from LocalizationKeys.LocalizeString.
    Public NotInheritable Class MessageBoxEx
        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return Show(text, caption, buttons, icon, MessageBoxDefaultButton.Button1)
        End Function
        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Dim results As DialogResult()
            Select Case buttons
                Case MessageBoxButtons.OKCancel : results = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : results = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.YesNoCancel : results = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.RetryCancel : results = {DialogResult.Retry, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : results = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case Else : results = {DialogResult.OK}
            End Select
            Dim ico As Icon = Nothing
            Select Case CInt(icon)
                Case 16 : ico = SystemIcons.Error
                Case 32 : ico = SystemIcons.Question
                Case 48 : ico = SystemIcons.Warning
                Case 64 : ico = SystemIcons.Information
            End Select
            Using f As New Form With {.Text = caption, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False,
                                      .MaximizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent}
                Dim x = 12
                If ico IsNot Nothing Then
                    f.Controls.Add(New PictureBox With {.Image = ico.ToBitmap, .Bounds = New Rectangle(12, 12, 32, 32)})
                    x = 56
                End If
                Dim ts = TextRenderer.MeasureText(If(text, ""), f.Font, New Size(440, 0), TextFormatFlags.WordBreak)
                f.Controls.Add(New Label With {.Text = text, .UseMnemonic = False, .Bounds = New Rectangle(x, 14, ts.Width + 8, ts.Height + 4)})
                Dim top = Math.Max(ts.Height + 4, 32) + 26
                Dim w = Math.Max(x + ts.Width + 24, results.Length * 88 + 20)
                f.ClientSize = New Size(w, top + 40)
                Dim bx = w - results.Length * 88 - 4
                For i = 0 To results.Length - 1
                    Dim b As New Button With {.Text = ButtonText(results(i)), .DialogResult = results(i), .Bounds = New Rectangle(bx + i * 88, top, 80, 26)}
                    f.Controls.Add(b)
                    If i = CInt(defaultButton) \ 256 Then f.AcceptButton = b : f.ActiveControl = b
                    If results(i) = DialogResult.Cancel OrElse results.Length = 1 Then f.CancelButton = b
                Next
                Dim owner = Form.ActiveForm
                If owner Is Nothing Then f.StartPosition = FormStartPosition.CenterScreen
                Dim r = f.ShowDialog(owner)
                Return If(r = DialogResult.None, DialogResult.Cancel, r)
            End Using
        End Function
        Private Shared Function ButtonText(r As DialogResult) As String
            Select Case r
                Case DialogResult.OK : Return LocalizationKeys.Localize(LocalizationKeys.MessageBoxOkButton, "OK")
                Case DialogResult.Cancel : Return LocalizationKeys.Localize(LocalizationKeys.MessageBoxCancelButton, "Cancel")
                Case DialogResult.Yes : Return LocalizationKeys.Localize(LocalizationKeys.MessageBoxYesButton, "&Yes")
                Case DialogResult.No : Return LocalizationKeys.Localize(LocalizationKeys.MessageBoxNoButton, "&No")
                Case Else : Return "&" & r.ToString()
            End Select
        End Function
    End Class
#End Region

End Namespace
