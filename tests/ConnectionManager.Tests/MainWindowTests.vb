Imports System.Xml.Linq

Public Class MainWindowTests
    ''' <summary>
    ''' Two entries are enabled in connectionStrings, and one is disabled in a second section
    ''' declared with the same section type. The tests map the Enabled column to the section each
    ''' entry lives in.
    ''' </summary>
    Private Const Sample As String = "<?xml version=""1.0"" encoding=""utf-8""?>
<configuration>
  <configSections>
    <section name=""disabledConnectionStrings"" type=""System.Configuration.ConnectionStringsSection, System.Configuration, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"" />
  </configSections>
  <connectionStrings>
    <add name=""Main"" connectionString=""Server=db;Database=shop;Uid=u;Pwd=p"" providerName=""MySql.Data.MySqlClient"" />
    <add name=""Orders"" connectionString=""Data Source=srv;Initial Catalog=Orders;Integrated Security=SSPI"" providerName=""System.Data.SqlClient"" />
  </connectionStrings>
  <disabledConnectionStrings>
    <add name=""Old"" connectionString=""Data Source=old;Initial Catalog=Old;Integrated Security=SSPI"" providerName=""System.Data.SqlClient"" />
  </disabledConnectionStrings>
</configuration>"

    ''' <summary>
    ''' Returns Nothing when the section is missing, which is different from an empty array; the
    ''' tests use this to check that a section was removed.
    ''' </summary>
    Private Shared Function Names(ByVal fileName As String, ByVal section As String) As String()
        Dim element As XElement = XDocument.Load(fileName).Root.Element(section)
        If element Is Nothing Then Return Nothing
        Return element.Elements("add").Select(Function(e) e.Attribute("name").Value).ToArray()
    End Function

    <Fact>
    Public Sub OpenListsEnabledAndDisabledRowsAndNamesTheFile()
        Dim fileName As String = TempFile("web.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            ' The table holds one row for each entry of both sections, and Enabled is True only
            ' for rows from connectionStrings.
            Dim rows = form.ConnectionStrings.Rows.Cast(Of DataRow)().ToDictionary(Function(r) CStr(r("Name")), Function(r) CBool(r("Enabled")))
            Assert.Equal(3, rows.Count)
            Assert.True(rows("Main") AndAlso rows("Orders"))
            Assert.False(rows("Old"))
            Assert.EndsWith(" - web.config", form.Text)
            Assert.Equal(fileName, form.ToolStripStatusLabel1.Text)
            Assert.Equal(0, form.ToolStripComboBoxProtection.SelectedIndex)
            ' Readable columns: the Mono width mend measures the cells.
            Assert.True(form.ColumnProviderName.Width > TextRenderer.MeasureText("MySql.Data.MySqlClient", form.TableConnections.Font).Width)
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesRenameMoveAndDeleteBack()
        Dim fileName As String = TempFile("app.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            Dim table As DataTable = form.ConnectionStrings
            ' The changes go straight into the DataTable — rename, disable, delete — and Save
            ' writes each one back to its section.
            Dim main As DataRow = table.Select("Name = 'Main'")(0)
            main("Name") = "Shop"
            table.Select("Name = 'Orders'")(0)("Enabled") = False
            table.Select("Name = 'Old'")(0).Delete()
            form.MenuItemFileSave.PerformClick()
            Assert.Equal({"Shop"}, Names(fileName, "connectionStrings"))
            Assert.Equal({"Orders"}, Names(fileName, "disabledConnectionStrings"))

            ' Enabling the last disabled row removes the empty section.
            form.ConnectionStrings.Select("Name = 'Orders'")(0)("Enabled") = True
            form.MenuItemFileSave.PerformClick()
            ' Sorted because this check does not depend on the order of entries in the file.
            Assert.Equal({"Orders", "Shop"}, Names(fileName, "connectionStrings").OrderBy(Function(n) n).ToArray())
            Assert.Null(Names(fileName, "disabledConnectionStrings"))
            ' After the save the deleted row is gone from the table, leaving Shop and Orders.
            Assert.Equal(2, form.ConnectionStrings.Rows.Count)

            ' Cancel on the closing prompt keeps the window and the row being edited.
            form.ConnectionStrings.Rows(1).Delete()
            Dim edited As DataRowView = CType(form.TableConnections.Rows(0).DataBoundItem, DataRowView)
            edited.BeginEdit()
            edited("Name") = "Typed"
            ' A pool-thread timer looks for the message box every 200 ms and clicks Cancel through
            ' BeginInvoke. This is needed because form.Close blocks in the modal prompt on the
            ' test thread.
            Using New Threading.Timer(Sub()
                                          Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                          If box IsNot Nothing AndAlso box.IsHandleCreated Then box.BeginInvoke(Sub() box.Controls.OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick())
                                      End Sub, Nothing, 200, 200)
                form.Close()
            End Using
            Assert.False(form.IsDisposed)
            Assert.Equal("Typed", edited("Name"))
            ' Rejecting the changes leaves the table with nothing pending before the form is
            ' disposed.
            form.ConnectionStrings.RejectChanges()
        End Using
    End Sub

    <Fact>
    Public Sub SaveKeepsTheUnchangedSectionAndTheGridListsWhatTheFileHolds()
        Dim fileName As String = TempFile("web.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            ' saved merges both sections and sorts them; listed reads the Name cells, skipping the
            ' new row. Comparing the two shows the grid matches the file.
            Dim saved As Func(Of String()) = Function() Names(fileName, "connectionStrings").Concat(If(Names(fileName, "disabledConnectionStrings"), {})).OrderBy(Function(n) n).ToArray()
            Dim listed As Func(Of String()) = Function() form.TableConnections.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(form.ColumnName.Index).Value)).OrderBy(Function(n) n).ToArray()
            Dim grid As DataGridView = form.TableConnections
            ' Rows are found by their Name cell, because after edits the grid order need not
            ' follow the table order.
            Dim rowOf As Func(Of String, Integer) = Function(name) grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) name.Equals(r.Cells(form.ColumnName.Index).Value)).Index
            ' Save ends an edit still open in the grid.
            grid.CurrentCell = grid.Rows(rowOf("Main")).Cells(form.ColumnName.Index)
            grid.BeginEdit(True)
            ' The typed text is still only in the editing control; only the save commits it.
            grid.EditingControl.Text = "Shop"
            form.MenuItemFileSave.PerformClick()
            ' The disabled section is written back unchanged.
            Assert.Equal({"Old"}, Names(fileName, "disabledConnectionStrings"))
            Assert.Equal({"Old", "Orders", "Shop"}, saved())
            Assert.Equal(saved(), listed())

            ' A click on a check box is in the table at once, so the save prompt sees it.
            Click(grid, form.ColumnEnable.Index, rowOf("Old"))
            ' A check-box click must reach the table right away, or GetChanges would be Nothing
            ' and Save would see nothing to write.
            Assert.NotNull(form.ConnectionStrings.GetChanges())
            form.MenuItemFileSave.PerformClick()
            ' Old is enabled now, so it moves to the end of connectionStrings.
            Assert.Equal({"Shop", "Orders", "Old"}, Names(fileName, "connectionStrings"))
            Assert.Null(Names(fileName, "disabledConnectionStrings"))
            Assert.Equal(saved(), listed())

            ' Reopen while the grid stands on its new row.
            grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells(form.ColumnName.Index)
            form.MenuItemFileReopen.PerformClick()
            Assert.Equal(saved(), listed())
        End Using
    End Sub

    <Fact>
    Public Sub NewClearsAndReopenReadsTheFileAgain()
        Dim fileName As String = TempFile("app.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            ' The file is changed behind the form's back, so only a fresh read can show "Changed".
            IO.File.WriteAllText(fileName, Sample.Replace("""Main""", """Changed"""))
            form.MenuItemFileReopen.PerformClick()
            Assert.Single(form.ConnectionStrings.Select("Name = 'Changed'"))
            ' New empties the table and clears FileName, which leaves nothing to reopen.
            form.MenuItemFileNew.PerformClick()
            Assert.Equal(0, form.ConnectionStrings.Rows.Count)
            Assert.Null(form.FileName)
            Assert.False(form.MenuItemFileReopen.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CopyGivesTabSeparatedRowsAndPasteAddsThem()
        Dim fileName As String = TempFile("app.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            form.TableConnections.ClearSelection()
            form.TableConnections.Rows(0).Selected = True
            ' Cells are tab-separated, Enabled is written as "True", and each row ends with
            ' Environment.NewLine.
            Assert.Equal("True" & vbTab & "Main" & vbTab & "MySql.Data.MySqlClient" & vbTab & "Server=db;Database=shop;Uid=u;Pwd=p" & Environment.NewLine,
                         FormConnectionManager.GetTextForClipboard(form.TableConnections))

            Dim columnCount As Integer = 0
            ' columnCount is the widest row: rows of 2 and 3 cells give 3. The trailing CRLF adds
            ' no empty row.
            Dim rows = FormConnectionManager.ParseClipboardText("a" & vbTab & "b" & vbCrLf & "c" & vbTab & "d" & vbTab & "e" & vbCrLf, columnCount)
            Assert.Equal(2, rows.Count)
            Assert.Equal(3, columnCount)

            Clipboard.SetText("True" & vbTab & "Copied" & vbTab & "System.Data.SqlClient" & vbTab & "Data Source=x" & vbCrLf &
                              "False" & vbTab & "Copied2" & vbTab & "System.Data.SqlClient" & vbTab & "Data Source=y")
            form.TableConnections.ClearSelection()
            ' The paste target is the first cell of the new row, so both clipboard rows become new
            ' rows.
            form.TableConnections.CurrentCell = form.TableConnections(0, form.TableConnections.NewRowIndex)
            form.TableConnections.CurrentCell.Selected = True
            form.MenuItemEditPaste.PerformClick()
            Assert.Single(form.ConnectionStrings.Select("Name = 'Copied'"))
            form.ConnectionStrings.RejectChanges()
        End Using
    End Sub

    <Fact>
    Public Sub LeavingANewRowWithoutANameShowsTheMessageAndTheWindowStays()
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", Sample))
            Dim grid As DataGridView = form.TableConnections
            Dim shown As String = Nothing
            Using New Threading.Timer(Sub()
                                          Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                          If box Is Nothing OrElse Not box.IsHandleCreated Then Return
                                          shown = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                          box.BeginInvoke(New Action(AddressOf box.Close))
                                      End Sub, Nothing, 200, 200)
                ' An empty new row is dropped without a word.
                Click(grid, form.ColumnName.Index, grid.NewRowIndex)
                Click(grid, form.ColumnName.Index, 0)
                Assert.Null(shown)
                ' The grid has one more row than the view, the new row, so leaving the empty new
                ' row added nothing to the table.
                Assert.Equal(form.ConnectionStrings.DefaultView.Count + 1, grid.Rows.Count)

                ' A name alone, then Enter: the message, and the row is dropped.
                Click(grid, form.ColumnName.Index, grid.NewRowIndex)
                grid.BeginEdit(True)
                grid.EditingControl.Text = "Typed"
                ' ProcessDialogKey is invoked through reflection so the grid handles Enter as it
                ' would from the keyboard. Pump then lets the message box appear.
                GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {Keys.Enter})
                Pump()
                ' The name was given but ProviderName is null, so the table's constraint message
                ' is shown and the table keeps its 3 rows.
                Assert.Equal("Column 'ProviderName' does not allow nulls.", shown)
                Assert.Equal(3, form.ConnectionStrings.Rows.Count)
                Assert.Equal(4, grid.Rows.Count)
                shown = Nothing

                Click(grid, form.ColumnName.Index, grid.NewRowIndex)
                ' Only Enabled is set on this row, so leaving it breaks the constraint on Name
                ' instead.
                Click(grid, form.ColumnEnable.Index, grid.NewRowIndex)
                Assert.True(CBool(grid.CurrentCell.EditedFormattedValue))
                Try
                    Click(grid, form.ColumnName.Index, 0)
                Catch ex As Reflection.TargetInvocationException
                    ' Mono's message loop hands an error from the grid to Application.OnThreadException.
                    Application.OnThreadException(ex.InnerException)
                End Try
            End Using
            ' shown is written on the timer thread and read only after the timer has been
            ' disposed.
            Assert.Equal("Column 'Name' does not allow nulls.", shown)
            Assert.False(form.IsDisposed)
            Assert.Equal(3, form.ConnectionStrings.Rows.Count)
            Assert.Equal(4, form.TableConnections.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EscapeDropsTheNewRowAndTheWindowStays()
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", Sample))
            Dim grid As DataGridView = form.TableConnections
            form.Activate()
            Click(grid, form.ColumnName.Index, grid.NewRowIndex)
            grid.BeginEdit(True)
            grid.EditingControl.Text = "Typed"
            ' Escape cancels the edit and discards the new row: no changes, and 4 grid rows (3
            ' plus the new row).
            PressKey(grid.EditingControl, Keys.Escape)
            Assert.Null(form.ConnectionStrings.GetChanges())
            Assert.Equal(4, grid.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub KeyMovesWithinTheNewRowRunTheWizardThereAndUpEndsTheRow()
        Dim fileName As String = TempFile("app.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            Dim grid As DataGridView = form.TableConnections
            ' The first wizard is finished; any other wizard is cancelled, and a message box closed.
            Dim shown As New List(Of Form)
            Using New Threading.Timer(Sub()
                                          ' Each window other than the main form is handled only
                                          ' once. The first FormConnect is finished with the MySQL
                                          ' helper, and every later window is closed.
                                          Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form AndAlso f.IsHandleCreated AndAlso Not shown.Contains(f))
                                          If box Is Nothing Then Return
                                          shown.Add(box)
                                          box.BeginInvoke(Sub()
                                                              If shown.Count = 1 AndAlso TypeOf box Is FormConnect Then FinishWithMySql(CType(box, FormConnect))
                                                              If box.Visible Then box.Close()
                                                          End Sub)
                                      End Sub, Nothing, 200, 200)
                ' Tab from a typed name runs the wizard on that row.
                For Each typed As String In {"Typed2", "Typed3"}
                    Click(grid, form.ColumnName.Index, grid.NewRowIndex)
                    grid.BeginEdit(True)
                    grid.EditingControl.Text = typed
                    ' Tab out of a typed name opens the FormConnect wizard for that row.
                    PressKey(grid.EditingControl, Keys.Tab)
                Next
                ' Up leaves the cancelled row: the message, and the row is dropped.
                grid.Focus()
                PressKey(grid, Keys.Up)
                Click(grid, form.ColumnName.Index, grid.NewRowIndex)
                ' Right on the new row opens one more wizard, which the timer closes; this is the
                ' fourth entry expected below.
                PressKey(grid, Keys.Right)
                ' An empty row is dropped without a message.
                grid.Focus()
                PressKey(grid, Keys.Up)
            End Using
            Assert.Equal({"FormConnect", "FormConnect", "MessageBoxForm", "FormConnect"}, shown.Select(Function(f) f.GetType().Name).ToArray())
            ' The rows are Main, Orders, Old, Typed2 and the new row. Up from the empty new row
            ' lands on row 3, and Right had moved the column to ProviderName.
            Assert.Equal(New Point(form.ColumnProviderName.Index, 3), grid.CurrentCellAddress)
            Assert.Equal(5, grid.Rows.Count)
            form.MenuItemFileSave.PerformClick()
        End Using
        ' Only Typed2 went through the wizard, so it is the only new entry saved.
        Assert.Equal({"Main", "Orders", "Typed2"}, Names(fileName, "connectionStrings"))
    End Sub

    <Fact>
    Public Sub AClickedEnabledBoxLeavesTheGridWholeForReopenAndNew()
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", Sample))
            Dim grid As DataGridView = form.TableConnections
            Click(grid, form.ColumnEnable.Index, 0)
            form.MenuItemFileReopen.PerformClick()
            ' After Reopen the grid holds the three file rows and an empty new row.
            Assert.Equal({"Main", "Orders", "Old", Nothing}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(form.ColumnName.Index).Value).ToArray())

            Click(grid, form.ColumnEnable.Index, 0)
            ' File|New asks to save the click: No.
            Using New Threading.Timer(Sub()
                                          Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                          ' "No" answers the save prompt, so the clicked change is
                                          ' discarded.
                                          If box IsNot Nothing AndAlso box.IsHandleCreated Then box.BeginInvoke(Sub() box.Controls.OfType(Of Button)().First(Function(b) b.Text = "No").PerformClick())
                                      End Sub, Nothing, 200, 200)
                form.MenuItemFileNew.PerformClick()
            End Using
            Click(grid, form.ColumnName.Index, grid.NewRowIndex)
            ' The grid is empty after New, so the new row is at index 0.
            Assert.Equal(0, grid.CurrentCell.RowIndex)
        End Using
    End Sub

    <Fact>
    Public Sub PasteOnTheNewRowAddsTheCopiedRow()
        Dim fileName As String = TempFile("app.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            Dim grid As DataGridView = form.TableConnections
            ' Clicking the Enabled box of the new row makes that row current, so the paste lands
            ' there.
            Click(grid, form.ColumnEnable.Index, grid.NewRowIndex)
            Clipboard.SetText("False" & vbTab & "Copied" & vbTab & "System.Data.SqlClient" & vbTab & "Data Source=x")
            form.MenuItemEditPaste.PerformClick()
            Dim added As DataRow = form.ConnectionStrings.Select("ConnectionString = 'Data Source=x'").Single()
            Assert.Equal(DataRowState.Added, added.RowState)
            Assert.Equal({"Copied", False}, {added("Name"), added("Enabled")})

            ' Cut takes the row out of the table; pasted on the next new row it comes back, and the
            ' row pasted before stays.
            grid.ClearSelection()
            grid.Rows(1).Selected = True
            form.MenuItemEditCut.PerformClick()
            ' Cut only marks the row Deleted; it leaves the table when the file is saved.
            Assert.Equal(DataRowState.Deleted, form.ConnectionStrings.Rows(1).RowState)
            Click(grid, form.ColumnEnable.Index, grid.NewRowIndex)
            form.MenuItemEditPaste.PerformClick()
            ' The cut Orders row comes back as a second Added row.
            Assert.Equal({"Copied", "Orders"}, form.ConnectionStrings.Select("", "", DataViewRowState.Added).Select(Function(r) CStr(r("Name"))).ToArray())
            Assert.Equal(form.ConnectionStrings.DefaultView.Count + 1, grid.Rows.Count)
            form.MenuItemFileSave.PerformClick()
            Assert.Equal({"Main", "Orders"}, Names(fileName, "connectionStrings"))
            ' Orders goes back to the enabled section, while Copied was pasted with False and
            ' joins Old.
            Assert.Equal({"Old", "Copied"}, Names(fileName, "disabledConnectionStrings"))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAndCuttingPastedRowsLeaveTheGridWholeForClicksAndSave()
        Dim fileName As String = TempFile("app.config", Sample)
        Using form As FormConnectionManager = OpenForm(fileName)
            Dim grid As DataGridView = form.TableConnections
            form.Activate()
            Click(grid, form.ColumnEnable.Index, grid.NewRowIndex)
            Clipboard.SetText("True" & vbTab & "PasteA" & vbTab & "MySql.Data.MySqlClient" & vbTab & "Server=127.0.0.1" & vbCrLf &
                              "False" & vbTab & "PasteB" & vbTab & "System.Data.SqlClient" & vbTab & "Data Source=b")
            ' The pasted rows sit at indexes 3 (PasteA) and 4 (PasteB).
            form.MenuItemEditPaste.PerformClick()
            ' Delete on PasteA while PasteB, the last row, is current.
            grid.ClearSelection()
            grid.Rows(3).Selected = True
            grid.Focus()
            PressKey(grid, Keys.Delete)
            ' Clicking row 0 leaves the last row before the save.
            Click(grid, form.ColumnName.Index, 0)
            form.MenuItemFileSave.PerformClick()
            Assert.Equal({"Main", "Orders"}, Names(fileName, "connectionStrings"))
            Assert.Equal({"Old", "PasteB"}, Names(fileName, "disabledConnectionStrings"))

            ' Cut on the current last row.
            Click(grid, form.ColumnName.Index, 3)
            grid.ClearSelection()
            grid.Rows(3).Selected = True
            form.MenuItemEditCut.PerformClick()
            Click(grid, form.ColumnName.Index, 0)
            form.MenuItemFileSave.PerformClick()
            Assert.Equal({"Old"}, Names(fileName, "disabledConnectionStrings"))
            ' The grid has one row more than the table, the new row, so the cut left no stray grid
            ' row.
            Assert.Equal(form.ConnectionStrings.Rows.Count + 1, grid.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PastingAValueThatEnabledCannotTakeWritesTheOtherFields()
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", Sample))
            Dim grid As DataGridView = form.TableConnections
            Clipboard.SetText("Typed1" & vbTab & "MySql.Data.MySqlClient" & vbTab & "Server=127.0.0.1")
            grid.ClearSelection()
            grid.CurrentCell = grid(form.ColumnEnable.Index, 1)
            grid.CurrentCell.Selected = True
            form.MenuItemEditPaste.PerformClick()
            Dim row As DataRow = form.ConnectionStrings.Rows(1)
            Assert.Equal({True, "MySql.Data.MySqlClient", "Server=127.0.0.1", "Data Source=srv;Initial Catalog=Orders;Integrated Security=SSPI"}, row.ItemArray.Skip(1).ToArray())
            ' The paste overwrites row 1 and adds no row.
            Assert.Equal(3, form.ConnectionStrings.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SelectAllCopiesTheRowsAndPastingThemAfterNewAddsEachOne()
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", Sample))
            Dim grid As DataGridView = form.TableConnections
            form.MenuItemSelectAll.PerformClick()
            form.MenuItemEditCopy.PerformClick()
            ' Select All copies the three table rows but not the new row.
            Assert.Equal({"True" & vbTab & "Main" & vbTab & "MySql.Data.MySqlClient" & vbTab & "Server=db;Database=shop;Uid=u;Pwd=p",
                          "True" & vbTab & "Orders" & vbTab & "System.Data.SqlClient" & vbTab & "Data Source=srv;Initial Catalog=Orders;Integrated Security=SSPI",
                          "False" & vbTab & "Old" & vbTab & "System.Data.SqlClient" & vbTab & "Data Source=old;Initial Catalog=Old;Integrated Security=SSPI"},
                         Clipboard.GetText().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))

            ' The empty grid's new row takes the pasted rows, and each one is saved.
            form.MenuItemFileNew.PerformClick()
            Click(grid, form.ColumnEnable.Index, grid.NewRowIndex)
            form.MenuItemEditPaste.PerformClick()
            Assert.Equal(form.ConnectionStrings.Rows.Count + 1, grid.Rows.Count)
            ' New cleared FileName, so the test names a file before saving.
            form.FileName = TempFile("saved.config", Nothing)
            form.MenuItemFileSave.PerformClick()
            Assert.Equal({"Main", "Orders"}, Names(form.FileName, "connectionStrings"))
            Assert.Equal({"Old"}, Names(form.FileName, "disabledConnectionStrings"))
        End Using
    End Sub

    <Fact>
    Public Sub SelectingARowAfterAnEditWasCancelledGivesTheGridTheKeys()
        Using form As FormConnectionManager = OpenForm(TempFile("app.config", Sample))
            Dim grid As DataGridView = form.TableConnections
            form.Activate()
            grid.CurrentCell = grid(form.ColumnName.Index, 1)
            grid.BeginEdit(True)
            Pump()
            ' The edit is cancelled before a row is selected; the grid must then get the focus
            ' back.
            grid.CancelEdit()
            grid.Rows(0).Selected = True
            Pump()
            Assert.True(grid.Focused)
        End Using
    End Sub

    <Fact>
    Public Sub HelpFileIsFoundForTheCultureInTheHelpFolderFirst()
        Dim folder As String = IO.Path.GetDirectoryName(TempFile("x", Nothing))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "help"))
        For Each name As String In {"help\App-de.chm", "App-de.chm", "App.chm"}
            ' The backslash is replaced by the platform separator so the folder layout is built
            ' the same way on any OS.
            IO.File.WriteAllText(IO.Path.Combine(folder, name.Replace("\"c, IO.Path.DirectorySeparatorChar)), "")
        Next
        ' The culture-specific file in the help subfolder wins over the one next to it and over
        ' App.chm.
        Assert.Equal(folder & "\help\App-de.chm", AppHelp.FindHelpFile(folder, "App.chm", New Globalization.CultureInfo("de-DE")))
        ' No French file exists, so the plain file is found, and "App" without an extension gets
        ' .chm.
        Assert.Equal(folder & "\App.chm", AppHelp.FindHelpFile(folder, "App", New Globalization.CultureInfo("fr-FR")))
        ' A missing file gives Nothing, and a Nothing culture is accepted.
        Assert.Null(AppHelp.FindHelpFile(folder, "Other", Nothing))
    End Sub

    <Fact>
    Public Sub AboutBoxShowsTheTitle()
        ConnectionConfiguration.AppTitle = "gConnectionManager x64"
        Using about As New FormAbout()
            about.Show()
            Pump()
            Assert.Equal("gConnectionManager x64", about.LabelTitle.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Each block below creates a new GridForm, and each one loads what the previous block saved.
    ''' </summary>
    Private Class GridForm
        Inherits Form
        Friend Grid As New DataGridView() With {.Name = "Grid"}

        Public Sub New()
            Grid.Columns.Add("Column1", "Column1")
            Controls.Add(Grid)
        End Sub
    End Class

    <Fact>
    Public Sub WindowBoundsAndColumnWidthsComeBack()
        Using form As New GridForm()
            FormSettings.LoadFormState(form)
            ' The width is set after loading, so the save below is what stores 77.
            form.Grid.Columns(0).Width = 77
            form.Show()
            form.Location = New Point(40, 50)
            form.Size = New Size(420, 310)
            FormSettings.SaveFormState(form)
        End Using
        Using form As New GridForm()
            ' With Manual start position, the loaded location is the one the window keeps.
            form.StartPosition = FormStartPosition.Manual
            FormSettings.LoadFormState(form)
            Assert.Equal(New Rectangle(40, 50, 420, 310), form.Bounds)
            Assert.Equal(77, form.Grid.Columns(0).Width)
            ' A location off every screen is brought back onto the screen.
            form.Show()
            ' 9000,9000 is off every screen, and it is saved that way.
            form.Location = New Point(9000, 9000)
            FormSettings.SaveFormState(form)
        End Using
        Using form As New GridForm()
            form.StartPosition = FormStartPosition.Manual
            FormSettings.LoadFormState(form)
            Assert.True(Screen.FromPoint(form.Location).WorkingArea.Contains(form.Bounds))
            ' A maximized window gets its column widths back too.
        End Using
        Using form As New GridForm()
            FormSettings.LoadFormState(form)
            form.Grid.Columns(0).Width = 66
            ' The window is maximized without being shown; the width must still be saved.
            form.WindowState = FormWindowState.Maximized
            FormSettings.SaveFormState(form)
        End Using
        Using form As New GridForm()
            FormSettings.LoadFormState(form)
            Assert.Equal(FormWindowState.Maximized, form.WindowState)
            Assert.Equal(66, form.Grid.Columns(0).Width)
        End Using
    End Sub

    <Fact>
    Public Sub LockedFileNeedsAdministratorRestart()
        Dim fileName As String = TempFile("app.config", Sample)
        ' A freshly written temp file needs no admin rights.
        Assert.False(AdminHelper.IsAdminRequired(fileName))
        ' FileShare.None blocks every other open, so the check reports that admin rights are
        ' needed.
        Using IO.File.Open(fileName, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            Assert.True(AdminHelper.IsAdminRequired(fileName))
        End Using
    End Sub
End Class
