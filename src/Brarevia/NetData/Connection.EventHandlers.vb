' Reports whether a named table in an Access-provider connection is a linked table, and declares
' the delegate types for the class's connection, backup, restore, compaction, driver-filter and
' table-copy events. The check runs only when the provider is Access and the table exists. It then
' binds an ADOX catalog to the connection's ADODB connection and reads the table's "Jet
' OLEDB:Create Link" property. A failure while reading the property yields False, and the COM
' wrappers taken from the catalog are released in a Finally block whatever the outcome.
Imports System.Runtime.InteropServices

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable

#Region "Public Methods"
    ''' <summary>
    ''' Returns False unless the provider is Access, the table exists and the ADOX property read
    ''' succeeds; otherwise the result is the provider's own link flag for that table.
    ''' </summary>
    Public Function IsAccessLinkedTable(ByVal sTableName As String) As Boolean
        Dim RetVal As Boolean = False
        ' Both guards must pass before any COM object is created, so a non-Access provider or a
        ' missing table falls through to the final Return with False.
        If ProviderType = ProviderTypeEnum.Access Then
            If TableExist(sTableName) Then
                Select Case ProviderType
                    Case ProviderTypeEnum.Access
                        ' The catalog and each collection or item taken from it are held in
                        ' separate variables so the Finally block can release every wrapper;
                        ' chaining the calls would leave the intermediate wrappers alive until
                        ' garbage collection.
                        Dim oCatalog As New ADOX.Catalog
                        Dim Tables As ADOX.Tables = Nothing
                        Dim Table As ADOX.Table = Nothing
                        Dim Properties As ADOX.Properties = Nothing
                        Dim [Property] As ADOX.Property = Nothing

                        Try
                            ' The catalog reads its schema through the ADODB connection returned
                            ' by GetAdodbConnection.
                            oCatalog.ActiveConnection = Me.GetAdodbConnection()

                            Tables = oCatalog.Tables
                            Table = Tables(sTableName)
                            Properties = Table.Properties

                            ' Jet and ACE providers expose this property as True for a linked
                            ' table and False for a local one; an indexer lookup that fails for
                            ' the table or the property throws into the Catch, which returns
                            ' False.
                            [Property] = Properties("Jet OLEDB:Create Link")
                            ' The Variant value is converted implicitly to Boolean, and the Return
                            ' below still runs the Finally block before the caller receives the
                            ' value.
                            RetVal = [Property].Value
                            Return RetVal
                        Catch ex As Exception
                            ' No Access driver
                            ' No Way, we can get the info IsAccessLinkedTable
                            Return RetVal
                        Finally
                            ' Releases run in reverse order of acquisition, from property to
                            ' catalog, and each is guarded because an early exception leaves the
                            ' later variables Nothing; FinalReleaseComObject drops the runtime
                            ' wrapper's reference count to zero at once instead of waiting for
                            ' finalization.
                            If Not [Property] Is Nothing Then
                                Runtime.InteropServices.Marshal.FinalReleaseComObject([Property])
                                [Property] = Nothing
                            End If
                            If Not Properties Is Nothing Then
                                Runtime.InteropServices.Marshal.FinalReleaseComObject(Properties)
                                Properties = Nothing
                            End If
                            If Not Table Is Nothing Then
                                Runtime.InteropServices.Marshal.FinalReleaseComObject(Table)
                                Table = Nothing
                            End If
                            If Not Tables Is Nothing Then
                                Runtime.InteropServices.Marshal.FinalReleaseComObject(Tables)
                                Tables = Nothing
                            End If
                            If Not oCatalog Is Nothing Then
                                Runtime.InteropServices.Marshal.FinalReleaseComObject(oCatalog)
                                oCatalog = Nothing
                            End If
                        End Try
                End Select

                Dim oDbEngine As Object = Nothing
                Dim oDatabase As Object = Nothing
                Dim TableDefs As Object = Nothing
                Dim TableDef As Object = Nothing
                Try
                    If DriverName = "Microsoft Access Database" OrElse _
                        DriverName = "Microsoft Access Driver (*.mdb)" Then
                        oDbEngine = CreateObject("DAO.DbEngine.120", "")
                    Else
                        If IntPtr.Size = 8 Then
                            Try
                                oDbEngine = CreateObject("DAO.DbEngine.120", "")
                            Catch ex As Exception
                                oDbEngine = CreateObject("DAO.DbEngine.36", "")
                            End Try
                        Else
                            oDbEngine = CreateObject("DAO.DbEngine.36", "")
                        End If
                    End If

                    If Not oDbEngine Is Nothing Then
                        If String.IsNullOrEmpty(_databasePassword) Then
                            oDatabase = oDbEngine.OpenDatabase(_databaseName, False, False, String.Empty)
                        Else
                            oDatabase = oDbEngine.OpenDatabase(_databaseName, False, False, ";PWD=" & _databasePassword)
                        End If

                        TableDefs = oDatabase.TableDefs
                        TableDef = TableDefs(sTableName)
                        Dim iAttributes As Integer = TableDef.Attributes

                        '2^30 1073741824
                        '2^29 536870912
                        If (iAttributes And 1073741824) = 1073741824 OrElse (iAttributes And 536870912) = 536870912 Then
                            RetVal = True
                        Else
                            RetVal = False
                        End If
                    End If
                Catch ex As Exception
                    ' No Access driver
                    ' No Way, we can get the info IsAccessLinkedTable
                Finally
                    If Not TableDef Is Nothing Then
                        Marshal.FinalReleaseComObject(TableDef)
                        TableDef = Nothing
                    End If
                    If Not TableDefs Is Nothing Then
                        Marshal.FinalReleaseComObject(TableDefs)
                        TableDefs = Nothing
                    End If
                    If Not oDatabase Is Nothing Then
                        Try
                            oDatabase.Close()
                        Catch exc As Exception

                        End Try
                        Marshal.FinalReleaseComObject(oDatabase)
                        oDatabase = Nothing
                    End If
                    If Not oDbEngine Is Nothing Then
                        Marshal.FinalReleaseComObject(oDbEngine)
                        oDbEngine = Nothing
                    End If
                End Try
            End If
        End If
        ' Reached with False when the provider check or the table-existence check fails.
        Return RetVal
    End Function
#End Region

    ''' <summary>
    ''' Open and close notifications carry no arguments.
    ''' </summary>
    Public Delegate Sub ConnectionClosedEventHandler()
    Public Delegate Sub ConnectionOpenedEventHandler()
    ''' <summary>
    ''' Backup and restore handlers receive the database name together with the destination or
    ''' source string respectively.
    ''' </summary>
    Public Delegate Sub DatabaseBackupedEventHandler(ByVal DBName As String, ByVal sDestination As String)
    Public Delegate Sub DatabaseCompactedEventHandler()
    Public Delegate Sub DatabaseRestoredEventHandler(ByVal DBName As String, ByVal sSource As String)
    ''' <summary>
    ''' Visible is passed ByRef, so a handler can assign it and the raiser reads the value back
    ''' after the event; with several handlers, a later one can overwrite an earlier one's choice.
    ''' </summary>
    Public Delegate Sub DriverListFilterEventHandler(ByVal oDataDriver As DataDriver, ByRef Visible As Boolean)
    ''' <summary>
    ''' Progress arrives as the current record number against the total; a handler that derives a
    ''' percentage, e.g. 25 of 100 giving 25, must guard against a RecordCount of zero.
    ''' </summary>
    Public Delegate Sub TableCopyProgressEventHandler(ByVal RecordNumber As Integer, ByVal RecordCount As Integer)

End Class
End Namespace
