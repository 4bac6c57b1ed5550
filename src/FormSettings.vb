Option Explicit On
Option Strict On
Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms

''' <summary>
''' Shared methods to load and save settings of forms.
''' </summary>
Public Class FormSettings
  Inherits System.Configuration.ApplicationSettingsBase

  ' ==================================================
  ' configure FormSettings class as ApplicationSettingsBase with Singleton design pattern
  Private DefaultProvider As New System.Configuration.LocalFileSettingsProvider()
  ''' <summary>
  ''' One shared instance serves every form, and Synchronized wraps it so settings access is
  ''' thread-safe. Each call switches its SettingsKey to the current form before reading or writing.
  ''' </summary>
  Private Shared DefaultInstance As FormSettings = CType(Synchronized(New FormSettings()), FormSettings)

  Public Shared ReadOnly Property [Default]() As FormSettings
    Get
      Return defaultInstance
    End Get
  End Property

  Private Sub New()
    ' The provider is initialized before it is added, so it is ready when the first property that
    ' refers to it is registered.
    DefaultProvider.Initialize("LocalFileSettingsProvider", New System.Collections.Specialized.NameValueCollection())
    Providers.Add(DefaultProvider)
  End Sub

  ''' <summary>
  ''' A name is registered only once per session, so the default value from the first registration
  ''' is the one that sticks.
  ''' </summary>
  Private Shared Sub RegisterSettingsProperty(ByVal propertyName As String, ByVal propertyType As Type, ByVal defaultValue As String)
    If [Default].Properties(propertyName) IsNot Nothing Then
      Return
    End If
    Dim provider As System.Configuration.SettingsProvider = [Default].DefaultProvider
    Dim attributes As New System.Configuration.SettingsAttributeDictionary()
    ' based upon ApplicationScopedPropertyAttribute
    ' appears to be the same functionality as "UserScopedSettingAttribute"
    Dim a As System.Configuration.SettingAttribute = New System.Configuration.UserScopedSettingAttribute()
    attributes.Add(a.TypeId, a)
    ' Properties are user scoped and stored as strings. The two final True arguments make
    ' serialization and deserialization errors throw, not pass silently.
    Dim property1 As New System.Configuration.SettingsProperty(propertyName, propertyType, provider, False, defaultValue, System.Configuration.SettingsSerializeAs.[String], attributes, True, True)
    [Default].Properties.Add(property1)
  End Sub

  Private Shared Sub SaveSettingsProperty(ByVal propertyName As String, ByVal value As Object)
    Dim property1 As System.Configuration.SettingsProperty = [Default].Properties(propertyName)
    ' Values for unregistered names are dropped without error, so a property must be registered
    ' before it is saved.
    If property1 Is Nothing Then ' theoretically impossible because an immediately preceding call to Load processed this
      Return
    End If
    [Default](propertyName) = value
  End Sub

  ''' <summary> Load at form.New.
  ''' load a specific Application Settings property. </summary>
  ''' <param name="form">the instance of the form.</param>
  ''' <param name="propertyName">the name of the property to save.</param>
  ''' <param name="propertyType">the type of the property.</param>
  ''' <param name="defaultValue">String containing default value converted to string</param>
  Public Shared Function LoadFormProperty(ByVal form As Form, ByVal propertyName As String, ByVal propertyType As Type, ByVal defaultValue As String) As Object
    If form Is Nothing Then
      Return Nothing
    End If
    Try
      ' The key is the form's type name, so every instance of one form class shares the same
      ' stored values.
      [Default].SettingsKey = form.[GetType]().Name
      RegisterSettingsProperty(propertyName, propertyType, defaultValue)
      ' Reload is needed after registering so the stored value of the new property is read instead
      ' of its default.
      [Default].Reload()
      'now try to read the value
      Return [Default](propertyName)
    Catch e As ArgumentException
      ' The application settings key isn't a valid file name
      ' it's ok if we can't save form settings, for whatever reasons.
    Catch e As System.Configuration.ConfigurationException
      ' Can't create user-level file path
    End Try
    Return Nothing
  End Function

  ''' <summary> Save at form.Closed.
  ''' save a specific Application Settings property. </summary>
  ''' <param name="form">the instance of the form.</param>
  ''' <param name="propertyName">the name of the property to save.</param>
  ''' <param name="propertyType">the type of the property.</param>
  ''' <param name="value">the value of the property to save.</param>
  Public Shared Sub SaveFormProperty(ByVal form As Form, ByVal propertyName As String, ByVal propertyType As Type, ByVal value As Object)
    If form Is Nothing Then
      Return
    End If
    Try
      [Default].SettingsKey = form.[GetType]().Name
      ' The default is the value's own text, or an empty string when the value is Nothing.
      RegisterSettingsProperty(propertyName, propertyType, If((value Is Nothing), "", value.ToString()))
      SaveSettingsProperty(propertyName, value)
    Catch e As ArgumentException
      ' The application settings key isn't a valid file name
      ' it's ok if we can't save form settings, for whatever reasons.
    Catch e As System.Configuration.ConfigurationException
      ' Can't save user-level file path
      MsgBox(e.Message)
    End Try
  End Sub

  Private Shared Sub SetFormSizeAndLocation(ByVal f As Form, ByVal location As Point, ByVal size As Size)
    ' A zero width or height means no size was ever stored (the default is "0, 0"), so the
    ' designer size is kept.
    If size.Width = 0 OrElse size.Height = 0 Then
      Return
    End If
    Dim s As Screen
    ' The size is capped to the working area of the screen nearest the saved location, and the
    ' location moved into it. For example, 2560x1440 on a 1920x1040 area becomes 1920x1040.
    s = Screen.FromPoint(location)
    Dim r As Rectangle = s.WorkingArea
    size.Width = Math.Min(size.Width, r.Width)
    size.Height = Math.Min(size.Height, r.Height)
    location.X = Math.Max(r.Left, Math.Min(location.X, r.Right - size.Width))
    location.Y = Math.Max(r.Top, Math.Min(location.Y, r.Bottom - size.Height))
    f.Location = location
    f.Size = size
  End Sub

  ''' <summary> Load at form.New.
  ''' </summary>
  ''' <param name="form">the instance of the form.</param>
  Public Shared Sub LoadFormState(ByVal form As Form)
    If form Is Nothing Then
      Return
    End If
    Try
      [Default].SettingsKey = form.[GetType]().Name
      RegisterSettingsProperty("WindowState", GetType(FormWindowState), "Normal")
      RegisterSettingsProperty("Location", GetType(Point), "0, 0")
      RegisterSettingsProperty("Size", GetType(Size), "0, 0")
      [Default].Reload()

      ' restore the form's window state
      Dim fw As FormWindowState = CType([Default]("WindowState"), FormWindowState)
      ' Minimized is restored as Maximized as well, so a form never opens minimized.
      If fw <> FormWindowState.Normal Then
        form.WindowState = FormWindowState.Maximized
      Else
        ' Normal must be set before Location and Size, or the bounds would apply to a different
        ' window state.
        form.WindowState = FormWindowState.Normal
      End If
      Dim location As Point = CType([Default]("Location"), Point)
      Dim size As Size = CType([Default]("Size"), Size)
      If fw = FormWindowState.Normal Then SetFormSizeAndLocation(form, location, size)

      'restore datagridviews in form
      For Each c As Control In form.Controls
        LoadControl(c)
      Next
    Catch e As ArgumentException
      ' The application settings key isn't a valid file name
      ' it's ok if we can't save form settings, for whatever reasons.
    Catch e As System.Configuration.ConfigurationException
      ' Can't load user-level file path
    End Try
  End Sub


  ''' <summary> Save at form.Closed.
  ''' </summary>
  ''' <param name="form">the instance of the form.</param>
  Public Shared Sub SaveFormState(ByVal form As Form)
    If form Is Nothing Then
      Return
    End If
    Try
      ' Only names registered by LoadFormState in this session are written, so LoadFormState must
      ' have run for this form first.
      [Default].SettingsKey = form.[GetType]().Name
      SaveSettingsProperty("WindowState", form.WindowState)
      ' Bounds are kept only in the Normal state, so the maximized size never overwrites the
      ' restore size.
      If form.WindowState = FormWindowState.Normal Then
        SaveSettingsProperty("Location", form.Location)
        SaveSettingsProperty("Size", form.Size)
      End If

      For Each c As Control In form.Controls
        SaveControl(c)
      Next
      ' One Save persists the bounds and the values that SaveControl wrote; under Mono a second
      ' Save dropped the values that the first one wrote.
      [Default].Save()

    Catch e As ArgumentException
      ' The application settings key isn't a valid file name
      ' it's ok if we can't save form settings, for whatever reasons.
    Catch e As System.Configuration.ConfigurationException
      ' Can't save user-level file path
      MsgBox(e.Message)
    End Try
  End Sub


  Friend Shared Sub LoadControl(ByVal ctrl As Control)
    ' check for essentials
    Dim c As String = ctrl.GetType().ToString()
    ' The exact type name is compared, so subclasses of SplitContainer or DataGridView are not
    ' matched.
    If c = "System.Windows.Forms.SplitContainer" Then
      LoadControl(CType(ctrl, SplitContainer))
    ElseIf c = "System.Windows.Forms.DataGridView" Then
      LoadControl(CType(ctrl, DataGridView))
    End If
    'recursion, check for children
    For Each child As Control In ctrl.Controls
      ' Recursion reaches controls nested in panels, including the panels of a SplitContainer.
      LoadControl(child)
    Next
  End Sub
  Friend Shared Sub SaveControl(ByVal ctrl As Control)
    ' check for essentials
    Dim c As String = ctrl.GetType().ToString()
    If c = "System.Windows.Forms.SplitContainer" Then
      SaveControl(CType(ctrl, SplitContainer))
    ElseIf c = "System.Windows.Forms.DataGridView" Then
      SaveControl(CType(ctrl, DataGridView))
    End If
    ' recursion, check for children
    For Each child As Control In ctrl.Controls
      SaveControl(child)
    Next
  End Sub
  Friend Shared Sub LoadControl(ByVal ctrl As SplitContainer)
    ' The key is built from the control Name, so controls with the same Name on one form share a
    ' setting. Invariant culture keeps the default text readable in any locale.
    RegisterSettingsProperty(ctrl.Name & ".SplitterDistance", ctrl.SplitterDistance.[GetType](), ctrl.SplitterDistance.ToString("G", CultureInfo.InvariantCulture))
    ' Reload runs for each control because each registration needs it before its stored value can
    ' be read.
    [Default].Reload()
    ' restore the splitter position
    ctrl.SplitterDistance = CInt([Default](ctrl.Name & ".SplitterDistance"))
  End Sub
  Friend Shared Sub SaveControl(ByVal ctrl As SplitContainer)
    RegisterSettingsProperty(ctrl.Name & ".SplitterDistance", ctrl.SplitterDistance.[GetType](), ctrl.SplitterDistance.ToString("G", CultureInfo.InvariantCulture))
    SaveSettingsProperty(ctrl.Name & ".SplitterDistance", ctrl.SplitterDistance)
  End Sub
  ''' <summary> Load at form.New.
  ''' </summary>
  Friend Shared Sub LoadControl(ByVal ctrl As DataGridView)
    ' check for essentials
    For Each column As DataGridViewColumn In ctrl.Columns
      ' Only fixed-width columns are registered, because the grid computes the width of auto-sized
      ' columns itself.
      Select Case column.AutoSizeMode
        Case DataGridViewAutoSizeColumnMode.NotSet, DataGridViewAutoSizeColumnMode.None
          RegisterSettingsProperty(ctrl.Name & "." & column.Name & ".Width", column.Width.[GetType](), column.Width.ToString("G", CultureInfo.InvariantCulture))
      End Select
    Next column
    [Default].Reload()

    For Each column As DataGridViewColumn In ctrl.Columns
      ' Columns that are not resizable keep their designer width, even though a width was
      ' registered for them.
      If column.Resizable <> DataGridViewTriState.[False] Then
        Select Case column.AutoSizeMode
          Case DataGridViewAutoSizeColumnMode.NotSet, DataGridViewAutoSizeColumnMode.None
            column.Width = CInt([Default](ctrl.Name & "." & column.Name & ".Width"))
          Case Else
            'skipped this column
        End Select
      End If
    Next column
  End Sub
  ''' <summary> Save at form.Closed.
  ''' </summary>
  Friend Shared Sub SaveControl(ByVal ctrl As DataGridView)
    ' check for essentials
    For Each column As DataGridViewColumn In ctrl.Columns
      If column.Resizable <> DataGridViewTriState.[False] Then
        Select Case column.AutoSizeMode
          Case DataGridViewAutoSizeColumnMode.NotSet, DataGridViewAutoSizeColumnMode.None
            RegisterSettingsProperty(ctrl.Name & "." & column.Name & ".Width", column.Width.[GetType](), column.Width.ToString("G", CultureInfo.InvariantCulture))
            SaveSettingsProperty(ctrl.Name & "." & column.Name & ".Width", column.Width)
          Case Else
        End Select
      End If
    Next column
  End Sub

End Class
