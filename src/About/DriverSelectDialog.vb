'-Soft project modules----------------------------------------------------------

Imports Brarevia.NetData

'-------------------------------------------------------------------------------

Namespace About
''' <summary>
''' Lets the user pick a database driver for a Connection that the caller passes to SetConnection,
''' which must run before the form is shown. The type combo filters the driver list to entries whose
''' ProviderType equals the selected combo index. OK or a double-click calls DriverInit on the
''' chosen driver. On success it saves the type index, sets DialogAccepted to True and closes, and
''' the caller reads that flag afterwards.
''' </summary>
Friend Class DriverSelectDialog

    '-------------------------------------------------------------------------------

    Dim _netData As Connection = Nothing

    '-------------------------------------------------------------------------------
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Cancel leaves DialogAccepted at the False set in SetConnection.
        Close()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        EnterDriver()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub CmbType_IndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbType.SelectedIndexChanged
        DriverTypeSelect()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub DlgDriver_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Drops the reference so the form holds no connection after closing.
        _netData = Nothing

    End Sub

    '-------------------------------------------------------------------------------

    Public Sub SetConnection(ByVal connection As Brarevia.NetData.Connection)

        _netData = connection

        '-Initialize list drivers

        CmbType.Items.Clear()
        ' Item order is meaningful: the index is compared with ProviderType and saved to settings,
        ' so picking "MySQLServer" (index 2) lists drivers whose ProviderType is 2.
        CmbType.Items.Add("Access")
        CmbType.Items.Add("SQLServer")
        CmbType.Items.Add("MySQLServer")
        CmbType.Items.Add("MaxDBServer")
        CmbType.Items.Add("PostgreSQLServer")
        CmbType.Items.Add("OracleServer")

        '-Initialize language

        Try

            ' Reset first so the caller sees False unless EnterDriver succeeds.
            _netData.DialogAccepted = False

            Text = Localize.DialogDriverText
            LabDriver.Text = Localize.DialogDriverSelect
            ChkUnicode.Text = Localize.DialogDriverUnicodeEnable
            BtnOK.Text = Localize.ButtonTextOK
            BtnCancel.Text = Localize.ButtonTextCancel

            ' Restores the last saved type index; setting SelectedIndex raises
            ' SelectedIndexChanged, and an out-of-range saved value throws into the Catch.
            CmbType.SelectedIndex = CInt(Val(GetSetting(DataStrings.sAppName, DataStrings.sSubkeyNetData, DataStrings.sSubkeyDriverType, String.Empty)))

            ' Fills the list even when the assignment above did not change the index and so raised
            ' no event.
            DriverTypeSelect()

        Catch ex As Exception

            DataShared.ShowError(ex)

        End Try

    End Sub

    '-------------------------------------------------------------------------------
    Private Sub DriverTypeSelect()

        ' Without a connection the list is left untouched.
        If _netData IsNot Nothing Then

            Try

                LstDrivers.Items.Clear()
                Dim drivers = _netData.DriversList()

                For index = 0 To (drivers.Length - 1)

                    ' Only drivers of the selected provider type are shown.
                    If (CmbType.SelectedIndex = drivers(index).ProviderType) Then

                        LstDrivers.Items.Add(drivers(index).DriverName)

                    End If

                Next index

            Catch ex As Exception

                DataShared.ShowError(ex)

            End Try

        End If

    End Sub


    '-------------------------------------------------------------------------------
    Private Sub LstDrivers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstDrivers.DoubleClick
        EnterDriver()
    End Sub

    '-------------------------------------------------------------------------------
    Private Sub EnterDriver()

        Try

            If LstDrivers.SelectedIndex = -1 Then

                ' Nothing is selected, so the user is prompted and the dialog stays open.
                MsgBox(Localize.DialogDriverSelect, MsgBoxStyle.Exclamation)
                LstDrivers.Focus()

            Else

                ' If DriverInit returns False, nothing is saved and the dialog stays open for
                ' another choice.
                If _netData.DriverInit(LstDrivers.Text, ChkUnicode.Checked) Then

                    SaveSetting(DataStrings.sAppName, DataStrings.sSubkeyNetData, DataStrings.sSubkeyDriverType, CmbType.SelectedIndex.ToString)
                    _netData.DialogAccepted = True
                    Close()

                End If

            End If

        Catch ex As Exception

            DataShared.ShowError(ex)

        End Try

    End Sub

End Class
End Namespace
