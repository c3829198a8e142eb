Imports cwUDTDEF

Namespace cwLibrary

    ''' <summary>
    ''' The component library window: one row per entry (name, part number, height, model file, configuration),
    ''' edited in place; Add makes an empty entry, "Add Model..." makes one from a model file, "Model..." sets
    ''' the model of the selected entry, Delete removes the selected entries. Each change is written to the
    ''' store at once and raises LibraryInfoChanged.
    ''' </summary>
    Public Class frmMain
        Inherits Form

        Public Event LibraryInfoChanged()

        Private ReadOnly library As cwDatabase.clsLibrary = cwDatabase.clsLibrary.Instance
        Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

        Public Sub New()
            Text = "Component Library"
            Size = New Size(800, 450)
            For Each c In {"Name|Name", "PartNumber|Part Number", "Height|Height", "ModelPath|Model File", "Configuration|Configuration"}
                Dim p = c.Split("|"c)
                grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = p(0), .DataPropertyName = p(0), .HeaderText = p(1)})
            Next
            grid.DataSource = library.ComponentTable
            Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
            Dim actions As (String, Action)() = {("Close", AddressOf Close), ("Delete", AddressOf DeleteSelected),
                                                 ("Model...", Sub() ChooseModel(False)), ("Add Model...", Sub() ChooseModel(True)),
                                                 ("Add", AddressOf AddEntry)}
            For Each a In actions
                Dim btn As New Button With {.Text = a.Item1, .AutoSize = True}
                AddHandler btn.Click, Sub() a.Item2()
                bar.Controls.Add(btn)
            Next
            Controls.Add(grid)
            Controls.Add(bar)
            ' commit after the grid has finished with the edited cell
            AddHandler grid.CellEndEdit, Sub() BeginInvoke(New MethodInvoker(AddressOf Commit))
            AddHandler grid.UserDeletedRow, Sub() Commit()
            AddHandler grid.DataError, Sub(s, e) e.ThrowException = False   ' a bad height stays in the cell
        End Sub

        ''' <summary>Writes pending edits to the store and tells the program; the user's current cell stays current
        ''' (the save rebinds the grid, which moves it to the first column).</summary>
        Private Sub Commit()
            If IsDisposed Then Return
            BindingContext(grid.DataSource).EndCurrentEdit()
            If library.ComponentTable.GetChanges() Is Nothing Then Return
            Dim cell = grid.CurrentCellAddress
            library.SaveLibrary()
            If cell.X >= 0 AndAlso cell.Y < grid.RowCount Then grid.CurrentCell = grid(cell.X, cell.Y)
            RaiseEvent LibraryInfoChanged()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            grid.EndEdit()
            Commit()
            MyBase.OnFormClosing(e)
        End Sub

        Private Sub DeleteSelected()
            grid.EndEdit()
            Dim entries = (From r As DataGridViewRow In grid.SelectedRows Select TryCast(r.DataBoundItem, DataRowView)).ToList()
            For Each entry In entries
                If entry IsNot Nothing Then entry.Row.Delete()
            Next
            Commit()
        End Sub

        Private Sub AddEntry()
            library.ComponentTable.Rows.Add(library.ComponentTable.NewRow())
            Commit()
            grid.CurrentCell = grid.Rows(grid.Rows.Count - 1).Cells(0)
            grid.BeginEdit(True)
        End Sub

        Private Sub ChooseModel(ByVal newEntry As Boolean)
            Dim entry = TryCast(grid.CurrentRow?.DataBoundItem, DataRowView)
            If Not newEntry AndAlso entry Is Nothing Then Return
            Using dlg As New OpenFileDialog With {.Filter = "Models (*.sldprt;*.sldasm)|*.sldprt;*.sldasm|All files|*.*",
                                                  .InitialDirectory = cwOPTDEF.clsOptions.Instance.ComponentPath}
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                If newEntry Then
                    Dim row = library.ComponentTable.NewRow()
                    row("Name") = IO.Path.GetFileNameWithoutExtension(dlg.FileName)
                    row("ModelPath") = dlg.FileName
                    library.ComponentTable.Rows.Add(row)
                Else
                    entry("ModelPath") = dlg.FileName
                    entry.EndEdit()
                End If
            End Using
            Commit()
        End Sub

        ''' <summary>
        ''' Puts the custom properties the options name (package name, part number, height in the display units)
        ''' on the component, so that UpdateComponent stores them with its library entry.
        ''' </summary>
        Public Shared Sub UpdateCustomProperties(ByRef cpt As clsComponent)
            If cpt Is Nothing Then Return
            Dim o = cwOPTDEF.clsOptions.Instance
            Dim height = If(o.DisplayUnits = 0, cpt.Height, cpt.Height / 0.0254)
            SetProperty(cpt, o.PropPackageName, cpt.Name)
            SetProperty(cpt, o.PropPartNumber, cpt.PartNumber)
            SetProperty(cpt, o.PropCompHeight, height.ToString("0.####", Globalization.CultureInfo.InvariantCulture))
        End Sub

        Private Shared Sub SetProperty(ByVal cpt As clsComponent, ByVal name As String, ByVal value As String)
            If String.IsNullOrEmpty(name) Then Return
            Dim p = cpt.Properties?.FirstOrDefault(Function(x) x IsNot Nothing AndAlso String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            If p Is Nothing Then cpt.AddProperty(name, value) Else p.Value = value
        End Sub

    End Class

End Namespace
