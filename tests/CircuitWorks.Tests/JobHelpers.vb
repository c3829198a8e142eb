Imports System.IO
Imports System.Reflection
Imports CircuitWorks

''' <summary>
''' Runs the program's jobs as a user does: the main window as the start creates it, boards opened
''' into it, and the modal dialogs the jobs show answered in turn.
''' </summary>
Friend Module JobHelpers

    Friend ReadOnly DataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    Private WithEvents Watch As New Timer With {.Interval = 50}

    ''' <summary>Queues answers to the next modal dialogs: each gets the dialog when it shows.</summary>
    Friend Sub Answer(ParamArray actions() As Action(Of Form))
        For Each a In actions
            Answers.Enqueue(a)
        Next
        Watch.Start()
    End Sub

    ''' <summary>The answers not used yet (a job that showed fewer dialogs than expected leaves some).</summary>
    Friend Function PendingAnswers() As Integer
        Return Answers.Count
    End Function

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        If Answers.Count = 0 Then Watch.Stop() : Return
        Dim dlg = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If dlg Is Nothing Then Return
        Watch.Stop()
        Answers.Dequeue()(dlg)
        If Answers.Count > 0 Then Watch.Start()
    End Sub

    ''' <summary>An answer that presses the dialog's button with this caption (the &amp; of a mnemonic ignored).</summary>
    Friend Function Press(ByVal caption As String) As Action(Of Form)
        Return Sub(dlg)
                   Dim b = AllControls(dlg).OfType(Of Button)().First(Function(c) c.Text.Replace("&", "") = caption)
                   b.PerformClick()
               End Sub
    End Function

    ''' <summary>An answer to an open or save file dialog: types the file name and presses its Open or Save button.</summary>
    Friend Function ChooseFile(ByVal fileName As String) As Action(Of Form)
        Return Sub(dlg)
                   AllControls(dlg).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                   AllControls(dlg).OfType(Of Button)().First(Function(c) c.Text.Replace("&", "") = "Open" OrElse c.Text.Replace("&", "") = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>The text of a dialog: its labels, one after the other.</summary>
    Friend Function TextOf(ByVal dlg As Form) As String
        Return String.Join(" ", AllControls(dlg).OfType(Of Label)().Select(Function(l) l.Text))
    End Function

    Friend Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each c As Control In parent.Controls
            Yield c
            For Each cc In AllControls(c)
                Yield cc
            Next
        Next
    End Function

    Friend Const AnyMember As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>A control or item of a window by its designer name (WithEvents fields are properties).</summary>
    Friend Function Member(ByVal owner As Object, ByVal name As String) As Object
        Dim p = owner.GetType().GetProperty(name, AnyMember)
        If p IsNot Nothing Then Return p.GetValue(owner)
        Return owner.GetType().GetField(name, AnyMember).GetValue(owner)
    End Function

    ''' <summary>Clicks a ribbon, menu or quick-access item or a button of a window, as the user does.</summary>
    Friend Sub ClickItem(ByVal owner As Object, ByVal name As String)
        Dim item = Member(owner, name)
        If TypeOf item Is ToolStripItem Then
            DirectCast(item, ToolStripItem).PerformClick()
        Else
            item.GetType().GetMethod("PerformClick", AnyMember, Nothing, Type.EmptyTypes, Nothing).Invoke(item, Nothing)
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>The main window as the start creates it, shown.</summary>
    Friend Function NewMain() As frmCWMain
        Dim frm As New frmCWMain()
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>The board window the main window works on.</summary>
    Friend Function Child(ByVal frm As frmCWMain) As frmCWChild
        Return DirectCast(frm.ActiveMdiChild, frmCWChild)
    End Function

    ''' <summary>Closes the main window as the user does, so it lets go of its handlers.</summary>
    Friend Sub CloseMain(ByVal frm As frmCWMain)
        frm.Close()
        Application.DoEvents()
        Answers.Clear()
    End Sub

    ''' <summary>A copy of a test data file in a new temporary folder (with its library partner for IDF).</summary>
    Friend Function CopyOfData(ByVal ParamArray relativePaths() As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "cwjobs", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each p In relativePaths
            File.Copy(Path.Combine(DataFolder, p), Path.Combine(folder, Path.GetFileName(p)))
        Next
        Return Path.Combine(folder, Path.GetFileName(relativePaths(0)))
    End Function

End Module
