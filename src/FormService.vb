' Shared helpers that fit Windows Forms grids and the forms that hold them.
' SetDataGridViewAlignment samples cell values to right-align numeric text columns and to give
' two-decimal formatting to doubles. The two resize routines size the form from the grid's
' preferred column widths and height, then keep it on the primary screen's working area through
' FitToScreen and CenterIfNotVisible. DrawReadOnlyCheckBox paints a disabled check box during a
' cell painting event. The helpers share no state and act only on the controls passed in.
Imports System.Windows.Forms
Imports System.Drawing

Public NotInheritable Class FormService
    ''' <summary>
    ''' The private constructor blocks instances, so callers reach every member through the class.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Shared Sub SetDataGridViewAlignment(ByVal table As DataGridView)
        If table Is Nothing Then
            Return
        End If

        ' Up to 3 rows decide a column's value type, and up to 10 rows are scanned for decimals;
        ' with 25 rows that is 3 and 10, with 2 rows it is 2 and 2.
        Dim sampleCount As Integer = If(table.Rows.Count > 3, 3, table.Rows.Count)
        Dim scanCount As Integer = If(table.Rows.Count > 10, 10, table.Rows.Count)
        If sampleCount = 0 Then
            Return
        End If

        Dim str As String
        Dim item As Object
        For Each col As DataGridViewColumn In table.Columns
            If TypeOf col Is DataGridViewTextBoxColumn Then
                item = Nothing
                ' This keeps the first sampled value that is neither Nothing nor DBNull.
                For i As Integer = 0 To sampleCount - 1
                    item = table.Rows(i).Cells(col.Name).Value
                    If item IsNot Nothing AndAlso Not TypeOf item Is DBNull Then
                        Exit For
                    End If
                Next

                If item Is Nothing Then
                    Continue For
                End If

                ' VB cases do not fall through, so String, Char, DateTime and Boolean keep the
                ' default alignment. Double and every other type, such as integers, are
                ' right-aligned.
                Select Case item.GetType().ToString
                    Case "System.String"
                    Case "System.Char"
                    Case "System.DateTime"
                    Case "System.Boolean"
                    Case "System.Double"
                        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        Dim precision As Integer = 0
                        For i As Integer = 0 To scanCount - 1
                            item = table.Rows(i).Cells(col.Name).Value
                            If item IsNot Nothing Then
                                str = item.ToString()
                                ' Precision counts characters after the first dot in ToString, so
                                ' "3.14" gives 6-1-1 = 4-... that is length 4 minus index 1 minus
                                ' 1 = 2. A dot at index 0 is ignored.
                                If str.IndexOf("."c) > 0 AndAlso precision < (str.Length - str.IndexOf("."c) - 1) Then
                                    precision = str.Length - str.IndexOf("."c) - 1
                                End If
                            End If
                        Next

                        ' The f2 format is applied only when the longest fraction seen is exactly
                        ' 2 digits; "1.5" and "2.25" give f2, while "1.125" gives 3 and leaves the
                        ' format unset.
                        If precision = 2 Then
                            col.DefaultCellStyle.Format = "f2"
                        End If
                    Case Else
                        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End Select
            End If
        Next

    End Sub

    Public Shared Sub ResizeFormAndDataGridViewColumns(ByVal form As Form, ByVal table As DataGridView)
        If form Is Nothing OrElse table Is Nothing Then
            Return
        End If

        ' AllCells sizing makes GetPreferredWidth reflect cell contents.
        table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        'calculating form width and finding widest column
        Dim width As Integer = form.Width - table.Width
        ' The strict comparison keeps the first of several equally wide columns, and index 0 is
        ' used when there are no columns.
        Dim wideColWidth As Integer = 0
        Dim wideColIdx As Integer = 0
        For i As Integer = 0 To table.ColumnCount - 1
            table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Dim colWidth As Integer = table.Columns(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
            If colWidth > wideColWidth Then
                wideColWidth = colWidth
                wideColIdx = i
            End If
            width += colWidth
        Next

        Dim availableSpace As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' Height is the form's non-grid height plus the grid's preferred height.
        Dim height As Integer = form.Height - table.Height + table.PreferredSize.Height

        If height < availableSpace.Height - 100 Then
            form.Height = height
        Else
            form.Height = availableSpace.Height - 100
        End If

        If width < availableSpace.Width - 100 Then
            form.Width = width
            ' The widest column takes up leftover space so the grid shows no empty band.
            If table.ColumnCount > 0 Then table.Columns(wideColIdx).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Else
            form.Width = availableSpace.Width - 100

            ' When the content is too wide, each column at least 150 pixels wide shares the fill.
            ' If none qualifies, the widest column fills instead.
            Dim fillMode As Boolean = False
            For i As Integer = 0 To table.ColumnCount - 1
                Dim colWidth As Integer = table.Columns(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                If colWidth >= 150 Then
                    table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    fillMode = True
                End If
            Next

            If Not fillMode Then
                table.Columns(wideColIdx).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
        End If

        CenterIfNotVisible(form)
    End Sub

    Public Shared Sub ResizeFormByDataGridView(ByVal form As Form, ByVal table As DataGridView)
        ResizeFormByDataGridView(form, table, 0)
    End Sub

    ''' <summary>
    ''' A maxRows of 0 means no row limit.
    ''' </summary>
    Public Shared Sub ResizeFormByDataGridView(ByVal form As Form, ByVal table As DataGridView, ByVal maxRows As Integer)
        If form Is Nothing OrElse table Is Nothing Then
            Return
        End If

        'calculating form width
        Dim height As Integer = table.PreferredSize.Height
        Dim width As Integer = 5
        If maxRows > 0 AndAlso table.RowCount > maxRows Then
            ' Rows beyond maxRows are removed using the first row's height and divider; 20 rows
            ' with a limit of 5 and a height of 22+1 take 15*23 = 345 pixels off.
            height -= (table.RowCount - maxRows) * (table.Rows(0).Height + table.Rows(0).DividerHeight)
            width += 15
        End If

        ' The form only grows here, by the gap between the wanted size and the grid's current
        ' size.
        If height > table.Height Then
            form.Height += (height - table.Height)
        End If

        For Each col As DataGridViewColumn In table.Columns
            If col.Visible Then
                Dim colWidth As Integer = col.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                If colWidth < col.MinimumWidth Then
                    colWidth = col.MinimumWidth
                End If
                width += colWidth
            End If
        Next

        ' A summed width that already exceeds the grid but falls short of its preferred width is
        ' raised to the preferred width.
        If width < table.PreferredSize.Width AndAlso width > table.Width Then
            width = table.PreferredSize.Width
        End If

        If width > table.Width Then
            form.Width += (width - table.Width)
        End If

        ' Columns are auto-sized after the form has been widened, so they use the new room.
        table.AutoResizeColumns()

        FitToScreen(form)
        CenterIfNotVisible(form)
    End Sub

    Friend Shared Sub FitToScreen(ByVal form As Form)
        ' Oversized forms are clamped 100 pixels short of the work-area height and placed 50 below
        ' its top. The width gets a 200-pixel margin with 100 on the left, which centres it
        ' horizontally.
        If form.Height > Screen.PrimaryScreen.WorkingArea.Height - 100 Then
            form.Height = Screen.PrimaryScreen.WorkingArea.Height - 100
            form.Top = Screen.PrimaryScreen.WorkingArea.Top + 50
        End If
        If form.Width > Screen.PrimaryScreen.WorkingArea.Width - 200 Then
            form.Width = Screen.PrimaryScreen.WorkingArea.Width - 200
            form.Left = Screen.PrimaryScreen.WorkingArea.Left + 100
        End If
    End Sub

    Friend Shared Sub CenterIfNotVisible(ByVal form As Form)
        Dim workingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' Each axis is recentred only when the form runs past that edge yet still fits. With an
        ' area height of 1000, a form 600 tall and a bottom at 1100, Top becomes 200.
        If form.Bottom > workingArea.Bottom AndAlso form.Height < workingArea.Height Then
            form.Top = workingArea.Top + (workingArea.Height - form.Height) \ 2
        End If
        If form.Right > workingArea.Right AndAlso form.Width < workingArea.Width Then
            form.Left = workingArea.Left + (workingArea.Width - form.Width) \ 2
        End If
    End Sub

    Public Shared Sub DrawReadOnlyCheckBox(ByVal e As DataGridViewCellPaintingEventArgs, ByVal renderWithVisualStyles As Boolean, ByVal checked As Boolean)
        If e Is Nothing Then
            Return
        End If

        ' Without visual styles the grid's own painting is left alone. With them, the background
        ' is painted and a disabled box is drawn 5,4 pixels inside the cell. Setting Handled stops
        ' the default cell paint.
        If renderWithVisualStyles Then
            e.PaintBackground(e.ClipBounds, True)
            Dim pos As New System.Drawing.Point(e.CellBounds.X + 5, e.CellBounds.Y + 4)
            If checked Then
                CheckBoxRenderer.DrawCheckBox(e.Graphics, pos, System.Windows.Forms.VisualStyles.CheckBoxState.CheckedDisabled)
            Else
                CheckBoxRenderer.DrawCheckBox(e.Graphics, pos, System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedDisabled)
            End If

            e.Handled = True
        End If
    End Sub

End Class
