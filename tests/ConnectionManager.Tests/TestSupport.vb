Imports System.Configuration

' Tests share the program's static state (provider cache, last status, localization).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestSupport
    Friend ReadOnly Property MySqlTestConnection As String
        Get
            Return ConfigurationManager.AppSettings("MySqlTestConnection")
        End Get
    End Property

    Friend ReadOnly FinishWithMySql As Action(Of FormConnect) = Sub(wizard)
                                                                   wizard.ConnectionData.Connection.SetConnectionString("MySql.Data.MySqlClient", MySqlTestConnection)
                                                                   wizard.ButtonNext.PerformClick()
                                                                   wizard.ButtonOK.PerformClick()
                                                               End Sub

    Friend Function OpenForm(ByVal fileName As String) As FormConnectionManager
        Dim form As New FormConnectionManager()
        form.FileName = fileName
        form.Show()
        ' Large enough to show every row whatever size an earlier test left in the settings.
        form.Size = New Size(800, 600)
        Pump()
        ' Load names the file from the command line once the title is read; set it again here.
        form.FileName = fileName
        Return form
    End Function

    Friend Function TempFile(ByVal name As String, ByVal text As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "cmtests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim fileName As String = IO.Path.Combine(folder, name)
        If text IsNot Nothing Then IO.File.WriteAllText(fileName, text)
        Return fileName
    End Function

    ''' <summary>
    ''' A mouse click on a cell, as the user enters it.
    ''' </summary>
    Friend Sub Click(ByVal grid As DataGridView, ByVal column As Integer, ByVal row As Integer)
        Dim cell As Rectangle = grid.GetCellDisplayRectangle(column, row, False)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0)
        For Each name As String In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            GetType(DataGridView).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {args})
        Next
        Pump()
    End Sub

    ''' <summary>
    ''' A key pressed on the control, as the message loop hands it on.
    ''' </summary>
    Friend Sub PressKey(ByVal control As Control, ByVal key As Keys)
        Dim msg As Message = Message.Create(control.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        If Not control.PreProcessMessage(msg) Then GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {msg})
        Pump()
    End Sub

    Friend Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub
End Module
