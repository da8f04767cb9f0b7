' Drops tables, checks whether a table exists and adds columns, taking SQL text from the
' provider-specific _driver and filling its placeholders from named-parameter lists. Each
' schema-changing method first evicts the table from the connection's cache so later reads do not
' use the old shape. A drop runs the first driver statement, then per-column cleanup for
' auto-increment columns, then the remaining statements. An existence check either opens a schema
' rowset or runs a query, then compares the returned names case-insensitively, and column adds go
' through ADOX for Access and TableFieldAdd2 for other providers.
Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable

    ''' <summary>
    ''' Returns True only when every statement that runs succeeds; any failed step returns False,
    ''' possibly after earlier statements have already changed the database.
    ''' </summary>
    Public Function TableDelete(ByVal TableName As String) As Boolean

        ' The cache entry is dropped before any SQL runs, so it is gone even when the drop later
        ' fails.
        RemoveTableFromCache(TableName)

        Dim _Fields As New Fields

        ' Columns are listed only when the driver defines both auto-increment queries, and they
        ' are read here, before the drop statement runs, while the table can still be inspected.
        If _driver.AutoIncrementExistQuery.Length > 0 Then
            If _driver.AutoIncrementDropQuery.Length > 0 Then
                _Fields = TableFieldsList(TableName, True, True)
                If _Fields Is Nothing Then
                    ' Exit Function returns the unset result, False, and nothing has been dropped
                    ' yet.
                    Exit Function
                End If
            End If
        End If
        ' Keys are the placeholder names that the driver statements contain.
        Dim lstParams As New Specialized.ListDictionary
        lstParams.Add("TABLE NAME", TableName)
        lstParams.Add("SERVER NAME", _userName)

        Dim asStatements() As String = _driver.TableDeleteQueries
        ' The first TableDeleteQueries entry is the drop statement, so TableDeleteQueries must hold at least one
        ' entry.
        Dim sSqlString As String = ApplyParameterList(asStatements(0), lstParams)

        If ExecuteSqlCommand(sSqlString, True) = False Then
            Return False
        End If

        If _driver.AutoIncrementExistQuery.Length > 0 Then
            If _driver.AutoIncrementDropQuery.Length > 0 Then
                ' Cleanup runs only for columns flagged AutoIncrement; a table without such
                ' columns skips this loop entirely.
                For Each _Field As Field In _Fields
                    If _Field.AutoIncrement Then
                        Dim sFieldName As String = String.Empty
                        ' The column's BaseName is preferred and Name is used only when BaseName
                        ' is empty.
                        If _Field.BaseName.Length > 0 Then
                            sFieldName = _Field.BaseName
                        Else
                            sFieldName = _Field.Name
                        End If
                        ' A failed cleanup returns False with the table already dropped and the
                        ' remaining statements never run.
                        If ExecuteConditionalStatements(TableName, sFieldName) = False Then
                            Exit Function
                        End If
                    End If
                Next
            End If
        End If

        ' Index 0 has already run, so the loop starts at 1, and the first entry that resolves to
        ' empty text ends it; for {drop, A, "", B} only A runs after the drop.
        For i As Integer = 1 To asStatements.Length - 1
            sSqlString = ApplyParameterValues(asStatements(i), lstParams)
            If sSqlString.Length <= 0 Then
                Exit For
            End If
            If ExecuteSqlCommand(sSqlString, True) = False Then
                Return False
            End If
            sSqlString = String.Empty
        Next

        Return True

    End Function

    ''' <summary>
    ''' Passing an empty schema leaves the owner parts empty when the driver query is built.
    ''' </summary>
    Public Function TableExist(ByVal TableName As String) As Boolean

        Return TableExist(TableName, String.Empty)

    End Function

    ''' <summary>
    ''' Errors from the lookup are not caught; they propagate after the Finally block disposes the
    ''' table and command.
    ''' </summary>
    Public Function TableExist(ByVal TableName As String, ByVal SchemaName As String) As Boolean

        Dim _Cmm As Command = Nothing
        Dim _DataTable As DataTable = Nothing
        Dim _Keys() As String = New String() {}

        Dim sDatabase As String = String.Empty
        Dim sOwnerLike As String = String.Empty
        Dim sNomeTabella As String = String.Empty
        Dim sCatalogColumn As String = String.Empty
        Dim sQuery As String = String.Empty

        ' The result stays False unless the name match below succeeds.
        TableExist = False
        Try
            'Suddivido il OWNER dal nome della Tabella
            ParseTwoPartName(SchemaName, sDatabase, sOwnerLike)
            Dim lstParams As New Specialized.ListDictionary
            lstParams.Add("OWNER NAME", sDatabase)
            lstParams.Add("ESCAPE OWNER NAME", sOwnerLike)
            ' The name and catalog column names may contain owner placeholders, so they are
            ' resolved from the same list the query uses.
            sNomeTabella = ApplyParameters(_driver.TablesNameColumn, lstParams)
            sCatalogColumn = ApplyOptionalParameters(_driver.TablesCatalogColumn, lstParams)
            'Prendo il nome della Tabella
            sQuery = _driver.TableExistQuery(TableName, sOwnerLike)

            ' A leading "%" selects a schema-rowset lookup. The rest must hold at least two
            ' ';'-separated parts: the schema to open, then its restrictions with placeholders
            ' filled from lstParams.
            If sQuery.StartsWith("%") = True Then
                ' Substring(1) strips the marker before splitting, so "%X;Y" becomes {"X", "Y"}.
                Dim sTableCoupleArr() As String = Split(sQuery.Substring(1), ";"c)
                Dim oValues() As Object = New Object() {}
                Dim sRestrictions As String = ReplaceNamedValues(sTableCoupleArr(1), lstParams)
                ' ParseRecord turns the filled restriction text into the value array that
                ' OpenSchemaTable takes as its filter.
                ParseRecord(sRestrictions, oValues)
                _DataTable = OpenSchemaTable(sTableCoupleArr(0), oValues)
                _Keys = GetColumnValues(_DataTable, sOwnerLike, sNomeTabella, sCatalogColumn, Nothing)
            Else
                ' In this branch the placeholders are filled in the SQL text itself before the
                ' command is built.
                sQuery = ApplyParameterList(sQuery, lstParams)
                _Cmm = CreateCommand(sQuery, True)
                _DataTable = DataTable(_Cmm)
                _Keys = GetColumnValues(_DataTable, sOwnerLike, sNomeTabella, sCatalogColumn, Nothing)
            End If

            ' The match ignores case, so "Orders" is found when the catalog returns "ORDERS".
            TableExist = DataShared.IndexOfIgnoreCase(_Keys, TableName) <> -1

        Finally
            ' The table is disposed before the command that produced it.
            If _DataTable IsNot Nothing Then
                _DataTable.Dispose()
                _DataTable = Nothing
            End If
            If _Cmm IsNot Nothing Then
                _Cmm.Dispose()
                _Cmm = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Adds a nullable-or-not column with no auto-increment and no default; DBNull.Value is the
    ''' marker for no default.
    ''' </summary>
    Public Function TableFieldAdd(ByVal TableName As String, ByVal FieldName As String, ByVal FieldType As DataTypeEnum, _
                                  ByVal FieldSize As Integer, ByVal FieldAllowDBNull As Boolean) As Boolean

        RemoveTableFromCache(TableName)

        If ProviderType = ProviderTypeEnum.Access Then
            Return AddFieldViaAdox(TableName, FieldName, FieldType, FieldSize, FieldAllowDBNull, False, DBNull.Value)
        Else
            Return TableFieldAdd2(TableName, FieldName, FieldType, FieldSize, FieldAllowDBNull, False, DBNull.Value)
        End If

    End Function

    ''' <summary>
    ''' Same as the shorter overload but passes the auto-increment flag through, still with no
    ''' default value.
    ''' </summary>
    Public Function TableFieldAdd(ByVal TableName As String, ByVal FieldName As String, ByVal FieldType As DataTypeEnum, _
                                  ByVal FieldSize As Integer, ByVal FieldAllowDBNull As Boolean, ByVal FieldAutoIncrement As Boolean) As Boolean

        RemoveTableFromCache(TableName)

        If ProviderType = ProviderTypeEnum.Access Then
            Return AddFieldViaAdox(TableName, FieldName, FieldType, FieldSize, FieldAllowDBNull, FieldAutoIncrement, DBNull.Value)
        Else
            Return TableFieldAdd2(TableName, FieldName, FieldType, FieldSize, FieldAllowDBNull, FieldAutoIncrement, DBNull.Value)
        End If

    End Function

    ''' <summary>
    ''' Every overload evicts the cached table and then picks the path by ProviderType, so this one
    ''' differs only in forwarding DefaultValue.
    ''' </summary>
    Public Function TableFieldAdd(ByVal TableName As String, ByVal FieldName As String, ByVal FieldType As DataTypeEnum, _
                                  ByVal FieldSize As Integer, ByVal FieldAllowDBNull As Boolean, _
                                  ByVal FieldAutoIncrement As Boolean, ByVal DefaultValue As Object) As Boolean

        RemoveTableFromCache(TableName)

        If ProviderType = ProviderTypeEnum.Access Then
            Return AddFieldViaAdox(TableName, FieldName, FieldType, FieldSize, FieldAllowDBNull, FieldAutoIncrement, DefaultValue)
        Else
            Return TableFieldAdd2(TableName, FieldName, FieldType, FieldSize, FieldAllowDBNull, FieldAutoIncrement, DefaultValue)
        End If

    End Function

    ''' <summary>
    ''' Any unsupported type or ADOX failure surfaces as an exception, and the COM objects are
    ''' released in the Finally block whether the append succeeded or not.
    ''' </summary>
    Private Function AddFieldViaAdox(ByVal edbTableName As String, ByVal edbFieldName As String, ByVal edbFieldType As DataTypeEnum, ByVal edbFieldSize As Integer, ByVal edbFieldAllowDBNull As Boolean, ByVal edbFieldAutoIncrement As Boolean, ByVal edbDefaultValue As Object) As Boolean

        Dim _ADOXCatalog As ADOX.Catalog = Nothing
        Dim _ADOXTables As ADOX.Tables = Nothing
        Dim _ADOXTable As ADOX.Table = Nothing
        Dim _ADOXColumns As ADOX.Columns = Nothing
        Dim _ADOXColumn As ADOX.Column = Nothing

        AddFieldViaAdox = False
        Try
            _ADOXCatalog = New ADOX.Catalog
            ' The catalog works over the ADODB connection returned by GetAdodbConnection, so the
            ' column is added through that connection.
            _ADOXCatalog.ActiveConnection = GetAdodbConnection()
            _ADOXTables = _ADOXCatalog.Tables
            _ADOXTable = _ADOXTables.Item(edbTableName)
            _ADOXTable.Name = edbTableName
            _ADOXColumns = _ADOXTable.Columns
            _ADOXColumn = New ADOX.Column
            ' ADOX needs ParentCatalog set on a new column before provider properties such as
            ' AUTOINCREMENT or the Jet OLEDB entries can be read or written.
            _ADOXColumn.ParentCatalog = _ADOXCatalog
            _ADOXColumn.Name = edbFieldName
            Select Case edbFieldType
                Case DataTypeEnum.dtShort
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adSmallInt
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
                    If edbFieldAllowDBNull = True Then
                        _ADOXColumn.Attributes = _ADOXColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
                    End If

                Case DataTypeEnum.dtInteger
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adInteger
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
                    ' An auto-increment integer never gets adColNullable, whatever
                    ' edbFieldAllowDBNull says.
                    If edbFieldAutoIncrement = True Then
                        _ADOXColumn.Properties("AUTOINCREMENT").Value = True
                    Else
                        If edbFieldAllowDBNull = True Then
                            _ADOXColumn.Attributes = _ADOXColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
                        End If
                    End If

                Case DataTypeEnum.dtSingle
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adSingle
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
                    If edbFieldAllowDBNull = True Then
                        _ADOXColumn.Attributes = _ADOXColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
                    End If

                ' dtLong is stored as adDouble here, the same as dtDouble, not as an integer type.
                Case DataTypeEnum.dtDouble, DataTypeEnum.dtLong
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adDouble
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
                    If edbFieldAllowDBNull = True Then
                        _ADOXColumn.Attributes = _ADOXColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
                    End If

                Case DataTypeEnum.dtDecimal
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adCurrency
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
                    If edbFieldAllowDBNull = True Then
                        _ADOXColumn.Attributes = _ADOXColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
                    End If

                Case DataTypeEnum.dtDate, DataTypeEnum.dtTime
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adDate
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
                    If edbFieldAllowDBNull = True Then
                        _ADOXColumn.Attributes = _ADOXColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
                    End If

                ' Boolean columns get only adColFixed; edbFieldAllowDBNull is not applied to them.
                Case DataTypeEnum.dtBoolean
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adBoolean
                    _ADOXColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed

                ' For text, memo, GUID and binary columns nullability is not taken from
                ' edbFieldAllowDBNull; that flag is written to the Text Field Compression property
                ' instead.
                Case DataTypeEnum.dtText
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adVarWChar
                    _ADOXColumn.DefinedSize = edbFieldSize
                    _ADOXColumn.Properties("Jet OLEDB:Allow Zero Length").Value = True
                    _ADOXColumn.Properties("Jet OLEDB:Allow Null Values").Value = True
                    _ADOXColumn.Properties("Jet OLEDB:Text Field Compression").Value = edbFieldAllowDBNull

                Case DataTypeEnum.dtMemo
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adLongVarWChar
                    ' A DefinedSize of 0 leaves the long text column without a set length.
                    _ADOXColumn.DefinedSize = 0
                    _ADOXColumn.Properties("Jet OLEDB:Allow Zero Length").Value = True
                    _ADOXColumn.Properties("Jet OLEDB:Allow Null Values").Value = True
                    _ADOXColumn.Properties("Jet OLEDB:Text Field Compression").Value = edbFieldAllowDBNull

                Case DataTypeEnum.dtGuid
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adGUID
                    _ADOXColumn.Properties("Jet OLEDB:Text Field Compression").Value = edbFieldAllowDBNull

                Case DataTypeEnum.dtBinary
                    _ADOXColumn.Type = ADOX.DataTypeEnum.adLongVarBinary
                    _ADOXColumn.Properties("Jet OLEDB:Text Field Compression").Value = edbFieldAllowDBNull

                ' Any DataTypeEnum value not listed above aborts the add before anything is
                ' appended.
                Case Else
                    Throw New Exception("Incorrect Data Type for Field " & edbFieldName & ".")

            End Select
            ' The comparison is by reference against the DBNull singleton, so only DBNull.Value
            ' means no default.
            If edbDefaultValue IsNot DBNull.Value Then
                _ADOXColumn.Properties("Default").Value = edbDefaultValue
            End If
            ' When a Column object is passed, ADOX ignores the type and size arguments; they
            ' matter only when appending by name.
            _ADOXColumns.Append(_ADOXColumn, ADOX.DataTypeEnum.adVarWChar, 0)
            Return True

        Finally
            ' Each COM wrapper is released with FinalReleaseComObject, from the column back to the
            ' catalog, so no reference to the ADOX objects stays alive after the method ends.
            If _ADOXColumn IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_ADOXColumn)
                _ADOXColumn = Nothing
            End If
            If _ADOXColumns IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_ADOXColumns)
                _ADOXColumns = Nothing
            End If
            If _ADOXTable IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_ADOXTable)
                _ADOXTable = Nothing
            End If
            If _ADOXTables IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_ADOXTables)
                _ADOXTables = Nothing
            End If
            If _ADOXCatalog IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_ADOXCatalog)
                _ADOXCatalog = Nothing
            End If

        End Try

    End Function

End Class
End Namespace
