Imports System.Threading
Imports System.Windows.Forms

Public Class DialogTests

    ''' <summary>
    ''' Runs a modal dialog call on its own thread. A timer passes each form that this thread opens
    ''' to answer, which returns the button to click, and notes the form's name in seen.
    ''' </summary>
    Private Shared Function Run(ByVal dialog As Func(Of Boolean), ByVal answer As Func(Of Form, IButtonControl), ByRef seen As String) As Boolean
        ' The worker thread and the timer share these variables. last is the form answered most
        ' recently, so a form is answered once each time it comes to the top; names collects the
        ' Name of each answered form, in order.
        Dim result As Boolean, names As String = String.Empty, last As Form = Nothing
        ' The dialog runs on a new thread, so its modal loop blocks there while the test thread
        ' waits in Join.
        Dim worker As New Thread(Sub()
                                     ' A Windows Forms timer ticks through the message loop of the
                                     ' thread that created it. Once dialog() opens a modal form,
                                     ' that form's loop drives these ticks on the worker thread.
                                     Dim timer As New Windows.Forms.Timer With {.Interval = 300}
                                     AddHandler timer.Tick, Sub()
                                                                ' The chosen form is the last visible open form that
                                                                ' needs no Invoke, that is, one created on this
                                                                ' worker thread; forms of other threads are skipped.
                                                                Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso Not x.InvokeRequired)
                                                                ' A form already answered is skipped until another
                                                                ' form has been answered, so when a child dialog
                                                                ' closes, its parent is answered again.
                                                                If f Is Nothing OrElse f Is last Then Return
                                                                last = f
                                                                names &= f.Name & ";"
                                                                Dim button = answer(f)
                                                                ' No button means the form is closed. Otherwise the
                                                                ' click is posted with BeginInvoke, so it runs after
                                                                ' this Tick handler returns rather than inside it,
                                                                ' even when the click opens another modal form.
                                                                If button Is Nothing Then f.Close() Else f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                                                            End Sub
                                     timer.Start()
                                     result = dialog()
                                     timer.Dispose()
                                 End Sub) With {.IsBackground = True}
        worker.Start()
        ' The whole flow gets thirty seconds. The thread is a background one, so a dialog left
        ' open after a failed Join does not keep the test process alive.
        Assert.True(worker.Join(30000), "the dialog did not close")
        seen = names
        Return result
    End Function

    <Fact>
    Public Sub DialogDriversCancelReturnsFalse()
        Dim seen As String = Nothing
        Using oConnection As New Connection()
            ' Without DriverInit, the driver dialog DlgDriver comes up, and its Cancel button
            ' makes DialogDrivers return False.
            Assert.False(Run(AddressOf oConnection.DialogDrivers, Function(f) f.CancelButton, seen))
            Assert.Equal("DlgDriver;", seen)
        End Using
    End Sub

    <Fact>
    Public Sub DialogDriversOkLoadsTheChosenDriverAndSavesTheType()
        Dim seen As String = Nothing
        Using oConnection As New Connection()
            Assert.True(Run(AddressOf oConnection.DialogDrivers, Function(f)
                                                                      ' The enum value of Firebird is used as the position
                                                                      ' in CmbType's list.
                                                                      CType(f.Controls("CmbType"), ComboBox).SelectedIndex = ProviderTypeEnum.Firebird
                                                                      Dim drivers = CType(f.Controls("LstDrivers"), ListBox)
                                                                      drivers.SelectedIndex = drivers.FindStringExact("Firebird")
                                                                      Return f.AcceptButton
                                                                  End Function, seen))
            Assert.Equal("DlgDriver;", seen)
            Assert.Equal("Firebird", oConnection.DriverName)
            Assert.Equal(ProviderTypeEnum.Firebird, oConnection.ProviderType)
            ' Accepting stores the provider type, as its integer in text, in the
            ' BrareVia/NetData/DriverType setting.
            Assert.Equal(CInt(ProviderTypeEnum.Firebird).ToString, Microsoft.VisualBasic.GetSetting("BrareVia", "NetData", "DriverType"))
        End Using
    End Sub

    <Fact>
    Public Sub DialogBackupCancelReturnsFalse()
        Dim seen As String = Nothing, database As String = Nothing
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            oConnection.DatabaseName = "shop.fdb"
            Assert.False(Run(AddressOf oConnection.DialogBackup, Function(f)
                                                                      database = f.Controls("CmbDatabases").Text
                                                                      Return f.CancelButton
                                                                  End Function, seen))
            Assert.Equal("FormBackupDatabases;", seen)
            ' The database list shows the connection's database name in capitals: shop.fdb appears
            ' as SHOP.FDB.
            Assert.Equal("SHOP.FDB", database)
        End Using
    End Sub

    <Fact>
    Public Sub DialogRestoreCancelReturnsFalse()
        Dim seen As String = Nothing, source As String = Nothing
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.False(Run(Function() oConnection.DialogRestore(Nothing, String.Empty, "shop.bak"), Function(f)
                                                                                                            source = f.Controls("TxtPath").Text
                                                                                                            Return f.CancelButton
                                                                                                        End Function, seen))
            Assert.Equal("FrmDBRestore;", seen)
            ' The restore form's TxtPath starts with the third argument of DialogRestore.
            Assert.Equal("shop.bak", source)
        End Using
    End Sub

    <Fact>
    Public Sub DialogBackupBrowseOpensTheSaveDialog()
        Dim seen As String = Nothing, clicks As Integer = 0, path As String = Nothing
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            oConnection.DatabaseName = "shop.fdb"
            ' There are three answers. The first clicks BtnPath on the backup form; the second
            ' types copy into the editable name box of the form that opens and clicks Save; the
            ' third, back on the backup form, reads TxtPath and cancels.
            Run(AddressOf oConnection.DialogBackup, Function(f)
                                                        clicks += 1
                                                        If clicks = 1 Then Return CType(f.Controls("BtnPath"), IButtonControl)
                                                        If clicks = 2 Then
                                                            f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = "copy"
                                                            Return f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save")
                                                        End If
                                                        path = f.Controls("TxtPath").Text
                                                        Return f.CancelButton
                                                    End Function, seen)
        End Using
        ' The chosen name copy comes back in TxtPath with the extension ndb added.
        Assert.EndsWith("copy.ndb", path)
    End Sub

    <Fact>
    Public Sub DialogBackupStampKeepsTheUnderscoreInTheName()
        Dim seen As String = Nothing, path As String = Nothing
        ' The value -1 reads as True and turns the date-time stamp on; the Finally block deletes
        ' the setting again, so later tests get no stamp.
        Microsoft.VisualBasic.SaveSetting("BrareVia", "Firebird", "Backup_AppendDateTime", "-1")
        Try
            Using oConnection As New Connection()
                oConnection.DriverInit("Firebird")
                oConnection.DatabaseName = "my_shop.fdb"
                Run(AddressOf oConnection.DialogBackup, Function(f)
                                                            path = f.Controls("TxtPath").Text
                                                            Return f.CancelButton
                                                        End Function, seen)
            End Using
        Finally
            Microsoft.VisualBasic.DeleteSetting("BrareVia", "Firebird", "Backup_AppendDateTime")
        End Try
        ' my_shop.fdb becomes my_shop, an underscore, eight digits, an underscore, four digits and
        ' .ndb, so the underscore already in the name is kept and only the extension is replaced.
        Assert.Matches("my_shop_\d{8}_\d{4}\.ndb$", path)
    End Sub

End Class
