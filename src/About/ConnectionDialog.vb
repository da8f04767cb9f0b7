' Lets a user edit the settings of a Brarevia.NetData Connection (data source, database file,
' system database, passwords, user name, OS authentication and open mode) and then open it or
' create a new database. ApplyConnection is expected to run before the form loads, because the
' Load handler reads saved data sources only when the connection field is set. ApplyConnection
' stores the connection and create flag in shared fields and shapes, labels and fills the controls
' from the provider driver's capabilities and from values saved per driver name. The browse and OK
' handlers copy the connection's settings, apply the form's values to list databases or open the
' connection, and restore the copy in Finally unless OK succeeded. On success OK saves the values
' for next time, sets DialogAccepted and closes, and closing the form drops the connection
' reference.
Option Strict On
Option Explicit On 

Imports Brarevia.NetData

Namespace About
Partial Friend Class ConnectionDialog
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Connection being edited. ApplyConnection sets it and FormClosed clears it, so the drop-down
	''' handler checks it for Nothing.
	''' </summary>
	Private _connection As Connection 'Connection
	''' <summary>
	''' True when the dialog creates a database: OK calls DatabaseCreate before opening, browsing
	''' uses the create dialog, and saved names are not offered as defaults.
	''' </summary>
	Private _createMode As Boolean 'Create Mode
	''' <summary>
	''' Makes the server lookup run once per dialog; pressing F5 in the data-source box resets it to
	''' force a reload.
	''' </summary>
	Private _serverListLoaded As Boolean = False 'Server list loaded

    ''' <summary>
    ''' Lets the user pick a database. For a provider that lists databases, it connects to the typed
    ''' server and shows DatabaseSelectDialog; otherwise it shows a file dialog. The connection's
    ''' settings are copied first and written back in Finally, so browsing leaves the connection as
    ''' it was.
    ''' </summary>
    Private Sub BtnOpenDb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowseDatabase.Click
        ' Copies of every setting this handler may overwrite; the Finally block writes them back.
        Dim wasOpen As Boolean = False
        Dim dataSource As String = String.Empty 'DataSource
		Dim databaseName As String = String.Empty
		Dim systemDatabaseName As String = String.Empty
		Dim databasePassword As String = String.Empty
		Dim userPassword As String = String.Empty
		Dim userName As String = String.Empty
		Dim osAuthentication As Boolean = False
        Dim openMode As Brarevia.NetData.OpenModeEnum = OpenModeEnum.Unspecified
        Try
            With _connection
                wasOpen = .IsOpen
                dataSource = .DataSource
				databaseName = .DatabaseName
				systemDatabaseName = .SystemDatabaseName
				databasePassword = .DatabasePassword
				userName = .UserName
				userPassword = .UserPassword
                osAuthentication = .OSAuthentication
                openMode = .OpenMode
                ' Closed before reconfiguring; Finally reopens it only when wasOpen is True.
                .Close()
            End With
			If (Not _createMode) Then

				' Listing applies only when the server box is in use and the provider reports
				' DatabasesList support; otherwise the open-file dialog is used.
				If ((cmbDataSource.Enabled) AndAlso _connection.Supports(Brarevia.NetData.SupportsEnum.DatabasesList)) Then
                    ' With no server there is nothing to list, so the user is warned and focus
                    ' returns to the box; Exit Sub still runs Finally.
                    If cmbDataSource.Text.Length = 0 Then
                        MsgBox(Localize.MessageMissingServerDNS, MsgBoxStyle.Exclamation)
                        cmbDataSource.Focus()
                        Exit Sub
                    End If

                    With _connection
                        .DataSource = cmbDataSource.Text
                        ' Connects to the driver's default database so the list can be read before
                        ' any database is chosen.
                        .DatabaseName = .DefaultDatabaseName
						.SystemDatabaseName = txtSystemDatabase.Text

                        .UserName = txtUserName.Text
                        .UserPassword = txtUserPassword.Text
                        .OSAuthentication = ChkOSAuthentication.Checked
                        ' The listing connection uses Unspecified instead of the open mode chosen
                        ' in the combo.
                        .OpenMode = Brarevia.NetData.OpenModeEnum.Unspecified

                        Call .Open()
                    End With

                    Using dialog As New DatabaseSelectDialog
                        ' Pre-selects the database currently typed in the form.
                        dialog._initialDatabase = txtDatabaseName.Text  'Selected Database
                        ' If the list cannot be loaded, the dialog is closed without being shown.
                        If Not dialog.LoadDatabases(_connection) Then
                            dialog.Close()
                        Else
                            If (dialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then 'Database name
                                ' After OK the text box takes the connection's DatabaseName rather
                                ' than a value read from the dialog itself.
                                txtDatabaseName.Text = _connection.DatabaseName
                            End If
                        End If
                    End Using
                Else
                    With DialogOpenDb
                        If (.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then 'Database name
                            txtDatabaseName.Text = .FileName
                        End If
                    End With
				End If
			Else
				' In create mode only file providers, whose data source box is disabled, get the
				' create dialog; server providers get no browse action.
				If cmbDataSource.Enabled = False Then
					With DialogCreateDb
						If (.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then 'Database name
							txtDatabaseName.Text = .FileName
						End If
					End With
				End If
			End If
        Catch ex As System.Exception
			' The error is shown to the user and Finally still restores the connection.
			Call Brarevia.NetData.DataShared.ShowError(ex)
		Finally
			' Runs after success, early exit and error alike, so the connection always gets back
			' its original settings and open state.
			With _connection
				.Close()
                .DataSource = dataSource
				.DatabaseName = databaseName
				.SystemDatabaseName = systemDatabaseName

                .DatabasePassword = databasePassword

                .UserName = userName
				.UserPassword = userPassword
                .OSAuthentication = osAuthentication
                .OpenMode = openMode
                If (wasOpen) Then .Open()
            End With
		End Try
	End Sub

	''' <summary>
	''' Fills the system database box from the dialog set up in ApplyConnection; the connection is
	''' not touched.
	''' </summary>
	Private Sub BtnOpenSystemDb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowseSystem.Click
        Try
            With DialogOpenSystemDb
                If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    txtSystemDatabase.Text = .FileName
                End If
            End With
        Catch ex As System.Exception
			Call Brarevia.NetData.DataShared.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Applies the enabled controls to the connection, creates the database in create mode, then
	''' opens it. When Open returns True the values are saved per driver, DialogAccepted is set and
	''' the form closes with the new settings kept; a failed create, an Open returning False or an
	''' exception restores the copied settings in Finally.
	''' </summary>
	Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Dim dataSource As String = String.Empty 'DataSource
		Dim databaseName As String = String.Empty 'DatabaseName
		Dim systemDatabaseName As String = String.Empty 'SystemDatabaseName
		Dim databasePassword As String = String.Empty 'DatabasePassword
		Dim userName As String = String.Empty 'UserName
		Dim userPassword As String = String.Empty 'UserPassword
		Dim osAuthentication As Boolean = False 'OSAuthentication
		Dim wasOpen As Boolean = False 'Is Open
        Dim openMode As Brarevia.NetData.OpenModeEnum = OpenModeEnum.Unspecified 'OpenMode

		Dim db_name As String = String.Empty
		' Stays True until Open succeeds; Finally uses it to decide whether to roll the connection
		' back.
		Dim restore As Boolean = True
		Try
			With _connection
                wasOpen = .IsOpen
                dataSource = .DataSource
				databaseName = .DatabaseName
				systemDatabaseName = .SystemDatabaseName
				databasePassword = .DatabasePassword
				userName = .UserName
				userPassword = .UserPassword
                osAuthentication = .OSAuthentication
                openMode = .OpenMode
                .Close()

				' Only enabled controls are copied, so settings the provider does not use keep
				' their earlier values.
				If (cmbDataSource.Enabled) Then .DataSource = cmbDataSource.Text
				If (txtDatabaseName.Enabled) Then .DatabaseName = txtDatabaseName.Text
				If (TxtDatabasePassword.Enabled) Then .DatabasePassword = TxtDatabasePassword.Text
				If (txtSystemDatabase.Enabled) Then
					.SystemDatabaseName = txtSystemDatabase.Text
					' With no system database given, a file named system.<ext> beside the database
					' is used if it exists. Example: database C:\Data\app.dat with FileExtension
					' "dat,sys" gives C:\Data\system.sys; with just "dat" it gives
					' C:\Data\system.dat.
					If (.SystemDatabaseName.Length = 0) Then
						If (.DatabaseName.Length > 0) Then
							' For a bare file name GetDirectoryName returns an empty string, so
							' the candidate becomes "\system.<ext>".
							db_name = System.IO.Path.GetDirectoryName(.DatabaseName)
							If (db_name.EndsWith("\") = False) Then db_name = db_name & "\"
							db_name = db_name & "system."
							' The second comma-separated extension is used when there are exactly
							' two, otherwise the first.
							Dim extension() As String = Split(.FileExtension(), ",")
							If (extension.Length = 2) Then
								db_name = db_name & extension(1)
							Else
								db_name = db_name & extension(0)
							End If
							If (System.IO.File.Exists(db_name) = True) Then
								.SystemDatabaseName = db_name
							End If
						End If
					End If
				End If
				If (txtUserName.Enabled) Then .UserName = txtUserName.Text
				If (txtUserPassword.Enabled) Then .UserPassword = txtUserPassword.Text
                If (ChkOSAuthentication.Enabled) Then .OSAuthentication = ChkOSAuthentication.Checked

                ' Reset first, then set from the combo only for providers that support open modes;
                ' indexes follow the item order added in ApplyConnection.
                .OpenMode = Brarevia.NetData.OpenModeEnum.Unspecified
				If (.Supports(Brarevia.NetData.SupportsEnum.OpenMode)) Then
                    If (.ProviderType = Brarevia.NetData.ProviderTypeEnum.Access) Then
                        ' Index 0 (Unspecified) and -1 (nothing selected) match no case and leave
                        ' Unspecified.
                        Select Case cmbOpenMode.SelectedIndex
                            Case 1
                                .OpenMode = Brarevia.NetData.OpenModeEnum.Read
                            Case 2
                                .OpenMode = Brarevia.NetData.OpenModeEnum.Write
                            Case 3
                                .OpenMode = Brarevia.NetData.OpenModeEnum.ReadWrite
                            Case 4
                                .OpenMode = Brarevia.NetData.OpenModeEnum.DenyRead
                            Case 5
                                .OpenMode = Brarevia.NetData.OpenModeEnum.DenyWrite
                            Case 6
                                .OpenMode = Brarevia.NetData.OpenModeEnum.DenyNone
                            Case 7
                                .OpenMode = Brarevia.NetData.OpenModeEnum.Exclusive
                        End Select
					ElseIf (.ProviderType = ProviderTypeEnum.SQLite) Then
						' For SQLite only Read can be chosen; index 0 leaves Unspecified.
						Select Case cmbOpenMode.SelectedIndex
                            Case 1
                                 .OpenMode = Brarevia.NetData.OpenModeEnum.Read
                        End Select
                    End If

                End If


            End With

            ' The database is created from the form's text first; a False result exits and Finally
            ' restores the connection.
            If (_createMode) Then

                If (_connection.DatabaseCreate(txtDatabaseName.Text, txtSystemDatabase.Text, TxtDatabasePassword.Text) = False) Then Exit Sub
            End If


            ' Settings are saved only after Open returns True, so a failed connection never
            ' replaces the stored defaults.
            If (_connection.Open() = True) Then


                If (cmbDataSource.Enabled) Then
                    If cmbDataSource.Text.Length > 0 Then
                        ' Stores the server as the default that ApplyConnection reads back under
                        ' the same packed key when the connection has no data source.
                        SaveSetting(StringTable.ReadPackedString(81224), _connection.DriverName, StringTable.ReadPackedString(82645), cmbDataSource.Text)
                        ' A data source not yet in the list is saved under the first numbered key
                        ' that holds no entry, which extends the keys the Load handler reads from
                        ' "0" upward even when the drop-down has replaced the list.
                        If (cmbDataSource.FindStringExact(cmbDataSource.Text) = -1) Then
                            Dim index As Integer = 0
                            ' Example: if keys "0" and "1" hold entries and "2" is empty, the new
                            ' server is written to key "2".
                            Do While GetSetting(StringTable.ReadPackedString(81224), _connection.DriverName, index.ToString(), String.Empty).Length > 0
                                index = index + 1
                            Loop
                            SaveSetting(StringTable.ReadPackedString(81224), _connection.DriverName, index.ToString(), cmbDataSource.Text)
                        End If
                    End If
                End If
                ' Saved under the same keys ApplyConnection reads as defaults outside create mode.
                If (txtDatabaseName.Enabled) Then SaveSetting(StringTable.ReadPackedString(81224), _connection.DriverName, StringTable.ReadPackedString(82666), txtDatabaseName.Text)
				If txtSystemDatabase.Enabled = True Then SaveSetting(StringTable.ReadPackedString(81224), _connection.DriverName, StringTable.ReadPackedString(82691), txtSystemDatabase.Text)

				' The user name is stored; neither password is.
				If (txtUserName.Enabled) Then SaveSetting(StringTable.ReadPackedString(81224), _connection.DriverName, "UserName", txtUserName.Text)


				' Tells the caller the dialog succeeded; clearing restore makes Finally keep the
				' newly opened connection.
				_connection.DialogAccepted = True
				restore = False
				Me.Close()
			End If
        Catch ex As System.Exception
			Call Brarevia.NetData.DataShared.ShowError(ex)
		Finally
			' Writes back every copied setting and reopens only if the connection was open before.
			If (restore) Then
				With _connection
					.Close()
                    .DataSource = dataSource
					.DatabaseName = databaseName
					.SystemDatabaseName = systemDatabaseName
                    .DatabasePassword = databasePassword
                    .UserName = userName
					.UserPassword = userPassword
                    .OSAuthentication = osAuthentication
                    .OpenMode = openMode
                    If (wasOpen) Then .Open()
                End With
			End If
		End Try
	End Sub

	''' <summary>
	''' Closes without touching the connection, so DialogAccepted stays False as ApplyConnection
	''' left it.
	''' </summary>
	Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
		Me.Close()
	End Sub

	''' <summary>
	''' While OS authentication is checked the user name and password are disabled, which also makes
	''' BtnOK_Click skip copying and saving them.
	''' </summary>
	Private Sub ChkOSAuthentication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkOSAuthentication.Click
		LabUserName.Enabled = (Not ChkOSAuthentication.Checked)
		txtUserName.Enabled = (Not ChkOSAuthentication.Checked)
		LabUserPassword.Enabled = (Not ChkOSAuthentication.Checked)
		txtUserPassword.Enabled = (Not ChkOSAuthentication.Checked)
    End Sub

    ''' <summary>
    ''' For the MSSQL provider, replaces the saved entries loaded in Load with names from
    ''' DataShared.ListServerNames the first time the list opens; other providers keep the saved
    ''' list.
    ''' </summary>
    Private Sub cmbDataSource_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDataSource.DropDown
        If _connection Is Nothing Then
            Exit Sub
        End If
        If _connection.ProviderType = Brarevia.NetData.ProviderTypeEnum.MSSQL Then  'SQLServer
            If _serverListLoaded Then Exit Sub
            ' Set before the lookup, so a failing lookup is not retried on each drop-down until F5
            ' resets it.
            _serverListLoaded = True
            Dim oldCursor As System.Windows.Forms.Cursor = Me.Cursor
            Dim items() As String
            Dim Item As String
            Try
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' Lets the wait cursor appear before the lookup starts.
                System.Windows.Forms.Application.DoEvents()
                items = Brarevia.NetData.DataShared.ListServerNames()
                cmbDataSource.Items.Clear()
                For Each Item In items
                    ' The case-insensitive check keeps names differing only in case from appearing
                    ' twice.
                    If (FindItem(cmbDataSource, Item) = -1) Then cmbDataSource.Items.Add(Item)
                Next Item
            Catch ex As System.Exception
            Finally
                ' Restores the cursor whether or not the lookup threw; the exception is caught
                ' without a message.
                Me.Cursor = oldCursor
            End Try
        End If
    End Sub

    ''' <summary>
    ''' F5 clears the loaded flag and reruns the drop-down handler to fetch a fresh server list.
    ''' </summary>
    Private Sub cmbDataSource_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbDataSource.KeyDown
        If (e.KeyCode = System.Windows.Forms.Keys.F5) Then
            _serverListLoaded = False
            cmbDataSource_DropDown(cmbDataSource, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Drops the form's reference; the Connection object itself is not closed here.
    ''' </summary>
    Private Sub DialogConnect_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		_connection = Nothing
	End Sub

	''' <summary>
	''' Reads saved data sources for this driver from keys "0", "1" and upward, stopping at the
	''' first empty key or after key "255", so at most 256 load; case-insensitive duplicates are
	''' skipped.
	''' </summary>
	Private Sub DialogConnect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim index As Integer
		Dim DataSource As String
		cmbDataSource.Items.Clear()
		If (_connection Is Nothing = False) Then
			index = 0
			Do
				DataSource = GetSetting(StringTable.ReadPackedString(81224), _connection.DriverName, index.ToString(), String.Empty)
				If (DataSource.Length = 0) Then Exit Do
                If (FindItem(cmbDataSource, DataSource) = -1) Then cmbDataSource.Items.Add(DataSource)
                index = index + 1
            Loop While (index <= 255)
        End If
	End Sub

	''' <summary>
	''' Stores the connection and create flag, shapes and captions the controls from the provider
	''' driver, sets up the file dialogs, then fills the controls from the connection or from saved
	''' defaults. An exception is shown to the user and leaves the form partly set up.
	''' </summary>
	Public Sub ApplyConnection(ByVal connection As Brarevia.NetData.Connection, ByVal createMode As Boolean)
		Dim Extensions() As String
		Try
			_connection = connection
			_createMode = createMode

			With _connection.ProviderDriver
				'Display windows components
				If (Not .RequiresServer) Then
					If (.ProviderType = ProviderTypeEnum.Access) OrElse (.ProviderType = ProviderTypeEnum.SQLite) Then
						cmbDataSource.Enabled = False
						cmbDataSource.Visible = False

						LabDatabaseName.Top = 16
						txtDatabaseName.Top = 16
						BtnBrowseDatabase.Top = 16

						LabSystemDatabase.Top = 42
						txtSystemDatabase.Top = 42
						BtnBrowseSystem.Top = 42

                        LabDataSource.Top = 68
						TxtDatabasePassword.Top = 68
						' The password box is shown but enabled only when the connection supports
						' a database password.
						TxtDatabasePassword.Enabled = connection.Supports(SupportsEnum.DatabasePassword)
						TxtDatabasePassword.Visible = True
					Else
						' Other serverless providers keep the data source row in place but
						' disabled.
						LabDataSource.Enabled = False
						cmbDataSource.Enabled = False
					End If
				Else
					' RequiresServer is True in this branch, so both are enabled.
					LabDataSource.Enabled = connection.ProviderDriver.RequiresServer
					cmbDataSource.Enabled = connection.ProviderDriver.RequiresServer
				End If
				' These Enabled flags decide which values BtnOK_Click later copies to the
				' connection and saves.
				LabDatabaseName.Enabled = connection.ProviderDriver.RequiresDatabaseName
				txtDatabaseName.Enabled = connection.ProviderDriver.RequiresDatabaseName
				BtnBrowseDatabase.Enabled = connection.ProviderDriver.BrowseDatabase

				LabSystemDatabase.Enabled = connection.ProviderDriver.RequiresSystemDatabase
				txtSystemDatabase.Enabled = connection.ProviderDriver.RequiresSystemDatabase
				BtnBrowseSystem.Enabled = connection.ProviderDriver.RequiresSystemDatabase

				If connection.Supports(Brarevia.NetData.SupportsEnum.Authentication) Then
                    LabUserName.Enabled = True
                    txtUserName.Enabled = True
					LabUserPassword.Enabled = True
					txtUserPassword.Enabled = True
				Else
					LabUserName.Enabled = False
					txtUserName.Enabled = False
					LabUserPassword.Enabled = False
					txtUserPassword.Enabled = False
				End If

                If connection.Supports(SupportsEnum.OpenMode) Then
                    LabOpenMode.Enabled = True
                    cmbOpenMode.Enabled = True
                    ' Nothing is selected until the mode items are added further down.
                    cmbOpenMode.SelectedIndex = -1
                Else
                    ' Without open mode support the row is hidden and the login boxes widen to the
                    ' data source box's width.
                    LabOpenMode.Visible = False
                    cmbOpenMode.Visible = False
                    cmbOpenMode.SelectedIndex = -1
                    txtUserName.Width = cmbDataSource.Width
                    txtUserPassword.Width = cmbDataSource.Width
                End If

                ChkOSAuthentication.Enabled = .SupportsOSAuthentication
                ' Checked only when the driver supports OS authentication and its own flag is set;
                ' later replaced by the connection's flag when the box is enabled.
                ChkOSAuthentication.Checked = (.SupportsOSAuthentication AndAlso .OSAuthentication)

				If (connection.ProviderDriver.BrowseDatabase) Then
					' FileExtension is comma-separated; both database dialogs filter on the first
					' extension.
					Extensions = Split(connection.ProviderDriver.FileExtension, ",")
					With DialogOpenDb
						.CheckFileExists = True
						.CheckPathExists = True
						.DefaultExt = Extensions(0)
                        ' The filter joins the driver's file description, a packed separator
                        ' string and the first extension.
                        .Filter = connection.ProviderDriver.FileDescription + StringTable.ReadPackedString(82745) + Extensions(0)
                        .FilterIndex = 1
						.Multiselect = False
						.ShowHelp = False
						.ShowReadOnly = False
						.Title = "Open Database"
					End With

					With DialogCreateDb
						.CheckFileExists = False
						.CheckPathExists = True
						' The create dialog accepts a file that does not exist yet and prompts
						' before creating or overwriting.
						.CreatePrompt = True
						.DefaultExt = Extensions(0)
                        .Filter = connection.ProviderDriver.FileDescription + StringTable.ReadPackedString(82745) + Extensions(0)
                        .FilterIndex = 1
						.OverwritePrompt = True
						.ShowHelp = False
						.Title = "Create Database"
					End With
                End If

                If (connection.ProviderDriver.RequiresSystemDatabase = True) Then
					Extensions = Split(connection.ProviderDriver.FileExtension, ",")
					With DialogOpenSystemDb
						.CheckFileExists = True
						.CheckPathExists = True
						' Uses the second extension when there are exactly two, the same choice
						' BtnOK_Click makes when it builds the system.<ext> name.
						If Extensions.Length = 2 Then
							.DefaultExt = Extensions(1)
                            .Filter = StringTable.ReadPackedString(82752) + Extensions(1)
                        Else
							.DefaultExt = Extensions(0)
                            .Filter = StringTable.ReadPackedString(82752) + Extensions(0)
                        End If

                        .FilterIndex = 1
						.Multiselect = False
						.ShowHelp = False
						.ShowReadOnly = False
						.Title = "Select System Database"
					End With
                End If

                GrpConnection.Text = Brarevia.NetData.Localize.DialogConnectConnect
				GrpLogin.Text = Brarevia.NetData.Localize.DialogConnectLogin
				' The data source label shows the database password caption for Access and SQLite,
				' matching the layout set above.
				If (_connection.ProviderType = ProviderTypeEnum.Access) OrElse (_connection.ProviderType = ProviderTypeEnum.SQLite) Then
					LabDataSource.Text = Brarevia.NetData.Localize.DialogConnectDatabasePassword
				Else
					LabDataSource.Text = Brarevia.NetData.Localize.DialogConnectServerDNS 'server DNS
				End If
				LabDatabaseName.Text = Brarevia.NetData.Localize.DialogConnectDatabaseName
				LabSystemDatabase.Text = Brarevia.NetData.Localize.DialogConnectSystemDatabase
                LabUserName.Text = Brarevia.NetData.Localize.DialogConnectUserName
				LabUserPassword.Text = Brarevia.NetData.Localize.DialogConnectPassword
				ChkOSAuthentication.Text = Brarevia.NetData.Localize.DialogConnectOSAuthentication
				LabOpenMode.Text = Brarevia.NetData.Localize.DialogConnectOpenMode
				BtnOK.Text = Brarevia.NetData.Localize.ButtonTextOK
				BtnCancel.Text = Brarevia.NetData.Localize.ButtonTextCancel
				ToolTipCtr.SetToolTip(BtnBrowseDatabase, Brarevia.NetData.Localize.DialogConnectBrowseDatabase)
				ToolTipCtr.SetToolTip(BtnBrowseSystem, Brarevia.NetData.Localize.DialogConnectBrowseSystemDatabase)
				' These localized titles replace the literal titles set above.
				DialogOpenDb.Title = Brarevia.NetData.Localize.DialogConnectBrowseDatabase
				DialogOpenSystemDb.Title = Brarevia.NetData.Localize.DialogConnectBrowseSystemDatabase
				If (_createMode) Then
                    Me.Text = Brarevia.NetData.Localize.DialogConnectDatabaseCreate & " (" & _connection.DriverName & ")"
				Else
                    Me.Text = Brarevia.NetData.Localize.DialogConnectDatabaseConnection & " (" & _connection.DriverName & ")"
				End If
			End With

			'Set current values
            With _connection
                ' Reset so a cancelled or failed dialog reports not accepted.
                .DialogAccepted = False


				' An enabled box shows the connection's value, or the per-driver saved value when
				' the connection's is empty.
				If (cmbDataSource.Enabled = True) Then
                    If (.DataSource.Length() = 0) Then
                        cmbDataSource.Text = GetSetting(StringTable.ReadPackedString(81224), _connection.DriverName, StringTable.ReadPackedString(82645), String.Empty)
                    Else
                        cmbDataSource.Text = .DataSource
                    End If
                Else
					'DatabasePassword
                    If (_connection.ProviderType() = ProviderTypeEnum.Access) OrElse (_connection.ProviderType() = ProviderTypeEnum.SQLite) Then
						' The database password comes only from the connection, never from saved
						' settings.
						If (TxtDatabasePassword.Enabled = True) Then TxtDatabasePassword.Text = .DatabasePassword
					End If
				End If

                If (txtDatabaseName.Enabled = True) Then
                    ' In create mode saved names are not offered; the connection's value, even an
                    ' empty one, is shown.
                    If ((_createMode = False) And (.DatabaseName.Length() = 0)) Then
                        txtDatabaseName.Text = GetSetting(StringTable.ReadPackedString(81224), _connection.DriverName, StringTable.ReadPackedString(82666), String.Empty)
                    Else
                        txtDatabaseName.Text = .DatabaseName
                    End If
                End If

                If (txtSystemDatabase.Enabled = True) Then
                    If ((_createMode = False) And (.SystemDatabaseName.Length() = 0)) Then
                        txtSystemDatabase.Text = GetSetting(StringTable.ReadPackedString(81224), _connection.DriverName, StringTable.ReadPackedString(82691), String.Empty)
                    Else
                        txtSystemDatabase.Text = .SystemDatabaseName
                    End If
                End If

                If (.Supports(Brarevia.NetData.SupportsEnum.Authentication) = True) Then
                    If (txtUserName.Enabled = True) Then
                        If (.UserName.Length() = 0) Then
                            ' Falls back to the value under key "UserName", the key BtnOK_Click
                            ' writes.
                            txtUserName.Text = GetSetting(StringTable.ReadPackedString(81224), _connection.DriverName, "UserName", String.Empty)
                        Else
                            txtUserName.Text = .UserName
                        End If
                    End If

                End If
                ' Items are added in the order BtnOK_Click's Select Case expects, index 0
                ' Unspecified through 7 Exclusive. Example: OpenMode DenyWrite selects index 5,
                ' which OK maps back to DenyWrite.
                If (.Supports(SupportsEnum.OpenMode) = True) Then
                    If (.ProviderType = Brarevia.NetData.ProviderTypeEnum.Access) Then
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeUnspecified)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeRead)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeWrite)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeReadWrite)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeDenyRead)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeDenyWrite)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeDenyNone)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeExclusive)
                        Select Case .OpenMode
                            Case Brarevia.NetData.OpenModeEnum.Read
                                cmbOpenMode.SelectedIndex = 1
                            Case Brarevia.NetData.OpenModeEnum.Write
                                cmbOpenMode.SelectedIndex = 2
                            Case Brarevia.NetData.OpenModeEnum.ReadWrite
                                cmbOpenMode.SelectedIndex = 3
                            Case Brarevia.NetData.OpenModeEnum.DenyRead
                                cmbOpenMode.SelectedIndex = 4
                            Case Brarevia.NetData.OpenModeEnum.DenyWrite
                                cmbOpenMode.SelectedIndex = 5
                            Case Brarevia.NetData.OpenModeEnum.DenyNone
                                cmbOpenMode.SelectedIndex = 6
                            Case Brarevia.NetData.OpenModeEnum.Exclusive
                                cmbOpenMode.SelectedIndex = 7
                            Case Else
                                cmbOpenMode.SelectedIndex = 0
                        End Select

					ElseIf (.ProviderType = ProviderTypeEnum.SQLite) Then
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeUnspecified)
                        cmbOpenMode.Items.Add(Brarevia.NetData.Localize.DialogConnectOpenModeRead)
                        Select Case .OpenMode
                            Case Brarevia.NetData.OpenModeEnum.Read
                                cmbOpenMode.SelectedIndex = 1
                            Case Else
                                cmbOpenMode.SelectedIndex = 0
                        End Select
                    End If
                End If
                ' When the box is enabled, its final state follows the connection's own flag.
                If (ChkOSAuthentication.Enabled = True) Then ChkOSAuthentication.Checked = .OSAuthentication
            End With
        Catch ex As System.Exception
			Call Brarevia.NetData.DataShared.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Returns the index of the first item whose upper-cased text equals the upper-cased search
	''' text, or -1 when none match. Example: items "srvA" and "SRVB" with text "srvb" return 1.
	''' </summary>
	Private Function FindItem(ByVal combo As System.Windows.Forms.ComboBox, ByVal text As String) As Integer
		Dim index As Integer
		'Function searching String in ComboBox items-array
		For index = 0 To combo.Items.Count - 1
			If (combo.Items.Item(index).ToString.ToUpper = text.ToUpper) Then
				Return index 'string found
			End If 'if arrays are equal
		Next index
		Return -1 'string not found
	End Function

End Class
End Namespace
