Option Explicit On

''' <summary>
''' Save and Load User Settings INCLUDING Window location, ..etc
''' </summary>
''' <remarks></remarks>
Public Class clsMainFormSettings

    'Window location, ..etc
    Const SN_WinState As String = "WinState"
    ''' <summary>
    ''' Setting names are the form's Name plus a suffix. For example, a form named frmMain stores
    ''' "frmMainWinSize". Load and save must use the same suffixes.
    ''' </summary>
    Const SN_WinLocation As String = "WinLocation"
    Const SN_WinSize As String = "WinSize"

    ''' $$   Generic User Settings code   ' 2010/08/01 (start)

    Private Sub SetSettingsReccursive(ByRef oCtrl As Control)
        'This function needs to go thru ALL tabs to save last tab state that is selected in each tab control
        'If a tab is visible then it is saved regardless at the current time.
        'So, when the next tab in the tab control is "made visible" by the user it is saved on this code here

        For Each oChildCtrl As Control In oCtrl.Controls
            ' Types are matched exactly, so a control derived from any of these types is neither
            ' saved nor searched into. Keys are control names alone, so two controls with the same
            ' Name anywhere on the form overwrite each other's value.
            If oChildCtrl.GetType Is GetType(TabControl) Then
                SetSettingsReccursive(oChildCtrl)
                ' Child tab controls are handled first. Then this control's selected index goes
                ' into the per-user registry store used by SaveSetting.
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, CType(oChildCtrl, TabControl).SelectedIndex.ToString)
            ElseIf oChildCtrl.GetType Is GetType(GroupBox) Or _
                   oChildCtrl.GetType Is GetType(TabPage) Or _
                   oChildCtrl.GetType Is GetType(TableLayoutPanel) Or _
                   oChildCtrl.GetType Is GetType(Panel) Then
                SetSettingsReccursive(oChildCtrl)
            ElseIf oChildCtrl.GetType Is GetType(CheckBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, CType(oChildCtrl, CheckBox).Checked.ToString)
            ElseIf oChildCtrl.GetType Is GetType(ComboBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, CType(oChildCtrl, ComboBox).Text)
            ElseIf oChildCtrl.GetType Is GetType(ListBox) Then
                ' For a ListBox, Text is the text of the selected item.
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, oChildCtrl.Text)
            ElseIf oChildCtrl.GetType Is GetType(RadioButton) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, CType(oChildCtrl, RadioButton).Checked.ToString)
            ElseIf oChildCtrl.GetType Is GetType(TextBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, oChildCtrl.Text)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This must handle the same control types as SetSettingsReccursive, or saved values are never
    ''' read back or defaults are applied to unsaved controls.
    ''' </summary>
    Private Sub GetSettingsReccursive(ByRef oCtrl As Control)

        For Each oChildCtrl As Control In oCtrl.Controls
            If oChildCtrl.GetType Is GetType(TabControl) Then
                GetSettingsReccursive(oChildCtrl)
                Try
                    ' A stored value that is not a number, or an index beyond the tab count, is
                    ' ignored. A missing value selects the first tab.
                    CType(oChildCtrl, TabControl).SelectTab(CInt(GetSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, "0")))
                Catch ex As Exception
                End Try
            ElseIf oChildCtrl.GetType Is GetType(GroupBox) Or _
                   oChildCtrl.GetType Is GetType(TabPage) Or _
                   oChildCtrl.GetType Is GetType(TableLayoutPanel) Or _
                   oChildCtrl.GetType Is GetType(Panel) Then
                GetSettingsReccursive(oChildCtrl)
            ElseIf oChildCtrl.GetType Is GetType(CheckBox) Then
                ' A missing value defaults to "True", so on first load every check box is checked.
                CType(oChildCtrl, CheckBox).Checked = CBool(GetSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, "True"))
            ElseIf oChildCtrl.GetType Is GetType(ComboBox) Then
                CType(oChildCtrl, ComboBox).Text = CStr(GetSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, ""))
            ElseIf oChildCtrl.GetType Is GetType(ListBox) Then
                oChildCtrl.Text = CStr(GetSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, ""))
            ElseIf oChildCtrl.GetType Is GetType(RadioButton) Then
                ' With the same "True" default, each radio button unchecks its siblings when
                ' checked, so on first load the last one in each container stays checked.
                CType(oChildCtrl, RadioButton).Checked = CBool(GetSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, "True"))
            ElseIf oChildCtrl.GetType Is GetType(TextBox) Then
                ' A missing value keeps the text the form was designed with.
                oChildCtrl.Text = CStr(GetSetting(My.Application.Info.AssemblyName, "LastSettings", oChildCtrl.Name, oChildCtrl.Text))
            End If
        Next
    End Sub

#Region " Save DataTable to Resource file "

    ''' <summary>
    ''' Nothing is stored for a table that is Nothing or has no TableName. Each named table gets its
    ''' own &lt;TableName&gt;.resx file, which is rewritten on every save.
    ''' </summary>
    Public Sub SaveDtToResource(ByVal dt As DataTable)

        'Save Datatable To Resource file

        If (dt Is Nothing) = False AndAlso dt.TableName <> "" Then
            '.NET Framework controls exactly where it will live on this specific operating system.
            Dim sUsersApplicationDataPath As String = Application.UserAppDataPath

            If Not System.IO.Directory.Exists(sUsersApplicationDataPath) Then
                System.IO.Directory.CreateDirectory(sUsersApplicationDataPath)
            End If

            Dim rw As Resources.ResXResourceWriter = New Resources.ResXResourceWriter( _
                clsUtil.Path_FixTrailingSeparator(sUsersApplicationDataPath, "") & dt.TableName & ".resx")
            rw.AddResource(dt.TableName, dt)
            ' The resx content is generated when the writer is closed, so the file is only
            ' complete after this call.
            rw.Close()
        End If

    End Sub

    ''' <summary>
    ''' dt must not be Nothing, and its TableName picks both the file and the entry key. If no file
    ''' exists, dt is left unchanged.
    ''' </summary>
    Public Sub GetDtFromResource(ByRef dt As DataTable)
        'Loads the DataTables from the Resource file
        Dim reader As Resources.ResXResourceReader

        Dim sUsersApplicationDataPath As String = Application.UserAppDataPath

        If Not System.IO.Directory.Exists(sUsersApplicationDataPath) Then
            System.IO.Directory.CreateDirectory(sUsersApplicationDataPath)
        End If
        sUsersApplicationDataPath = clsUtil.Path_FixTrailingSeparator(sUsersApplicationDataPath, "")

        If System.IO.File.Exists(sUsersApplicationDataPath & dt.TableName & ".resx") Then
            'Load The Datatable from Resources
            reader = New Resources.ResXResourceReader(sUsersApplicationDataPath & dt.TableName & ".resx")
            Dim d As IDictionaryEnumerator = reader.GetEnumerator
            Dim oD As DictionaryEntry

            While d.MoveNext
                oD = CType(d.Current, DictionaryEntry)
                'Get the DataTable from the Resource file
                If oD.Key.ToString = dt.TableName Then
                    ' The caller's reference is replaced by the stored table. Other references to
                    ' the old table do not see the loaded rows. If several entries match, the last
                    ' one wins.
                    dt = CType(oD.Value, DataTable)
                End If
            End While
            reader.Close()
        End If

    End Sub

#End Region

    ''' $$   Generic User Settings code    2010/08/01 (done)

    ''' <summary>The User Setting is setup to be User and Roaming and Persistent on each option</summary>
    ''' <param name="SetngNameStr">Name of My.Settings setting to save</param>
    ''' <param name="DfltValueObj">Default value for MySetting to save</param>
    ''' <param name="UserScopedBool">Is this MySetting to be applied to current user only or should it be applied to this PC?</param>
    ''' <param name="RoamingBool">Should this MySetting setting be transferred with each person or just on this laptop</param>
    ''' <remarks></remarks>
    Public Sub AddMySetting(ByVal SetngNameStr As String, _
                            ByRef DfltValueObj As Object, _
                            Optional ByVal UserScopedBool As Boolean = True, _
                            Optional ByVal RoamingBool As Boolean = False)
        ' A setting is registered at run time only when no setting with that name exists yet.
        ' Existing settings keep their value and attributes. DfltValueObj must not be Nothing,
        ' because its type becomes the setting's type.
        Dim oMySetngs As My.MySettings = My.MySettings.Default
        ' Mono's settings provider hands back each stored setting it was not told of as a value with
        ' no type, which cannot be read; it is dropped here, and its stored text is given to the
        ' property added below.
        Dim oStored As System.Configuration.SettingsPropertyValue = oMySetngs.PropertyValues(SetngNameStr)
        If oStored IsNot Nothing AndAlso oStored.Property.PropertyType Is Nothing Then
            oMySetngs.PropertyValues.Remove(SetngNameStr)
            oMySetngs.Properties.Remove(SetngNameStr)
        Else
            oStored = Nothing
        End If
        ' Get the settings
        If oMySetngs.Properties(SetngNameStr) Is Nothing Then
            Dim colSetngAttrs As System.Configuration.SettingsAttributeDictionary = New Configuration.SettingsAttributeDictionary()
            If UserScopedBool Then
                colSetngAttrs.Add(GetType(System.Configuration.UserScopedSettingAttribute), _
                    New System.Configuration.UserScopedSettingAttribute())
            Else
                colSetngAttrs.Add(GetType(System.Configuration.ApplicationScopedSettingAttribute), _
                    New System.Configuration.ApplicationScopedSettingAttribute())
            End If

            If RoamingBool Then
                colSetngAttrs.Add(GetType(System.Configuration.SettingsManageabilityAttribute), _
                    New System.Configuration.SettingsManageabilityAttribute(System.Configuration.SettingsManageability.Roaming))
            End If
            Dim oSetngProps As System.Configuration.SettingsProperty
            ' The arguments give a writable property with no default value, stored as a string,
            ' that throws on serialize or deserialize errors.
            oSetngProps = New System.Configuration.SettingsProperty(SetngNameStr, _
                DfltValueObj.GetType(), _
                oMySetngs.Providers("LocalFileSettingsProvider"), _
                False, Nothing, Configuration.SettingsSerializeAs.String, colSetngAttrs, True, True)
            oMySetngs.Properties.Add(oSetngProps)
            If oStored IsNot Nothing Then
                oMySetngs.PropertyValues.Add(New System.Configuration.SettingsPropertyValue(oSetngProps) With {.SerializedValue = oStored.SerializedValue})
            End If

            ' Reading Item loads any stored value. When nothing is stored, the value passed in
            ' becomes the current value; a value type then reads as its empty default, not Nothing.
            If oMySetngs.Item(SetngNameStr) Is Nothing OrElse oMySetngs.PropertyValues(SetngNameStr).UsingDefaultValue Then
                oMySetngs.PropertyValues(SetngNameStr).PropertyValue = DfltValueObj
            End If
        End If
        oMySetngs = Nothing
    End Sub

    ''' <summary>Gets the users settings by the key name that is different per computer.
    ''' If no key name is found then a new setting and value is created and the value is returned.</summary>
    ''' <param name="SetngNameStr">Name of My.Settings setting to retrieve</param>
    ''' <param name="DestValueObj">Object to save the Result of the My.Settings setting</param>
    ''' <param name="UserScopedBool">Is this MySetting User based or PC based</param>
    ''' <param name="RoamingBool">Should this MySetting setting be transferred with each person or just on this laptop</param>
    ''' <remarks>Does Not save MySettings, one must call My.Settings for that detail.</remarks>
    Public Sub AddGetMySetting(ByVal SetngNameStr As String, _
                               ByRef DestValueObj As Object, _
                               Optional ByVal UserScopedBool As Boolean = True, _
                               Optional ByVal RoamingBool As Boolean = False)
        AddMySetting(SetngNameStr, DestValueObj, UserScopedBool, RoamingBool)
        ' When nothing was stored, the value that was passed in comes back unchanged.
        DestValueObj = My.Settings.Item(SetngNameStr)
    End Sub

    ''' <summary>Load the last form settings used by this user on this computer.</summary>
    ''' <param name="MyForm">Form to apply MySettings to</param>
    ''' <remarks></remarks>
    Public Sub LoadFormSettings(ByVal MyForm As Control)
        Dim sCtrlName As String

        'Load the last form settings used by this user on this computer and
        'apply to the form passed in
        sCtrlName = MyForm.Name ' "WinState" 'name the setting "FrmName WinState"
        'Setting WindowState requires the change in Manual Size and Location
        CType(MyForm, Form).StartPosition = FormStartPosition.Manual

        ' When a property is passed ByRef, VB copies the result back into it. This call is what
        ' applies the stored window state, and the two calls below apply the stored location and
        ' size.
        AddGetMySetting(sCtrlName + SN_WinState, CType(MyForm, Form).WindowState, True, True)

        AddGetMySetting(sCtrlName + SN_WinLocation, MyForm.Location, True, True)
        AddGetMySetting(sCtrlName + SN_WinSize, MyForm.Size, True, True)

        'Ensure Top , Left and Width, Height (bounds of screen)
        If MyForm.Location.X < 0 Then MyForm.Location = New Point(0, MyForm.Location.Y)
        ' A form closed while minimized stores a location like (-32000, -32000), and these two
        ' checks turn it into (0, 0).
        If MyForm.Location.Y < 0 Then MyForm.Location = New Point(MyForm.Location.X, 0)
        ' The size is held to at least 200 x 100 so a stored tiny size cannot leave the window
        ' unusable.
        If MyForm.Size.Width < 200 Then MyForm.Size = New Size(200, MyForm.Size.Height)
        If MyForm.Size.Height < 100 Then MyForm.Size = New Size(MyForm.Size.Width, 100)

        ' Control values are restored after the window bounds.
        GetSettingsReccursive(MyForm)
    End Sub

    ''' <summary>Overload method to Set User Setting or add it to the collection</summary>
    ''' <param name="SetngNameStr">Name of My.Settings setting to retrieve</param>
    ''' <param name="SrceValueObj">Value that the My.Settings setting is to be set to</param>
    ''' <param name="UserScopedBool">Is this MySetting User based or PC based</param>
    ''' <param name="RoamingBool">Should this MySetting setting be transferred with each person or just on this laptop</param>
    ''' <remarks></remarks>
    Public Sub AddSetMySetting(ByVal SetngNameStr As String, _
                               ByVal SrceValueObj As Object, _
                               Optional ByVal UserScopedBool As Boolean = True, _
                               Optional ByVal RoamingBool As Boolean = False)
        AddMySetting(SetngNameStr, SrceValueObj, UserScopedBool, RoamingBool)
        ' The value is only changed in memory here. SaveFormSettings calls My.Settings.Save to
        ' persist it.
        My.Settings.Item(SetngNameStr) = SrceValueObj
    End Sub

    ''' <summary>Save the current form settings used by this user on this computer.</summary>
    ''' <param name="MyForm">Form to save current MySettings to</param>
    ''' <remarks></remarks>
    Public Sub SaveFormSettings(ByVal MyForm As Control)

        'Save the current form settings used by this user on this computer and
        'apply to the form passed in
        Dim sCtrlName As String = MyForm.Name

        ' State, location and size are saved as they are, even when the form is minimized or
        ' maximized.
        AddSetMySetting(sCtrlName + SN_WinState, CType(MyForm, Form).WindowState, True, True)
        AddSetMySetting(sCtrlName + SN_WinLocation, CType(MyForm, Form).Location, True, True)
        AddSetMySetting(sCtrlName + SN_WinSize, CType(MyForm, Form).Size, True, True)

        ' Control values go straight to the registry through SaveSetting. The window values
        ' persist only through the Save below.
        Call SetSettingsReccursive(MyForm)

        ' Registered settings are persisted for this user.
        My.Settings.Save()
    End Sub

    ''' <summary>This property return the FirstRunOnThisPC value from Settings, firsttime it wil return true</summary>
    ''' <value>This property return the FirstRunOnThisPC value from Settings, firsttime it wil return true</value>
    ''' <returns>Boolean value that indicates if this is the first time this user+pc combo runs this program</returns>
    ''' <remarks>Call this code to check if there is a FirstRunOnThisPC value in the Settings file.</remarks>
    <Configuration.UserScopedSetting()> _
    <Configuration.DefaultSettingValue("True")> _
        Public ReadOnly Property FirstRunOnThisPC() As Boolean
        Get
            ' The setting is registered with a string default, so it stores "True" or "False" and
            ' CBool parses it.
            Dim sFirstRunOnThisPC As Object = Boolean.TrueString
            Me.AddGetMySetting("FirstRunOnThisPC", sFirstRunOnThisPC, True, True)
            If CBool(sFirstRunOnThisPC) Then
                ' After the first read, later reads in the same run return False. The change
                ' outlasts the run only if My.Settings is saved afterwards.
                Me.AddSetMySetting("FirstRunOnThisPC", Boolean.FalseString, True, True)
                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class
