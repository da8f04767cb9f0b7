' Manages database users and views through the active driver's query templates, and clears a
' provider's connection pools. Each capability-gated method checks Supports first and throws when
' the feature is missing, then fills a ListDictionary of named values from the connection's stored
' names, passwords and connection string and substitutes them into templates taken from _driver. A
' template that both starts and ends with the packed marker strings is passed to CompileAndRun
' instead of being executed as SQL, so a driver can compute the result in code. For Access
' providers, user listing goes through an ADOX catalog, and each COM object it obtains is released
' in a Finally block. ClearAllPools is shared and works by reflection from a driver name alone.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Collections.Specialized
Imports ADOX
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports About

Imports Brarevia.NetData.DataShared

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable

    ''' <summary>
    ''' Runs each statement of the driver's password-change script in order and returns True only if
    ''' none of them fails. An empty new or old password is replaced by the driver's
    ''' UserPasswordChangeDefault before substitution, so passing an empty string means that default
    ''' rather than a blank password.
    ''' </summary>
    Public Function UserPasswordChange(ByVal UName As String, ByVal NewUPassword As String, ByVal OldUPassword As String) As Boolean
        Dim result As Boolean = False
        If Not Supports(SupportsEnum.Users) Then
            Throw New Exception(StringTable.ReadPackedString(97399))
        End If
        If Not Supports(SupportsEnum.UserPasswordChange) Then
            Throw New Exception(StringTable.ReadPackedString(97504))
        End If
        Dim newPassword As String = String.Empty
        If NewUPassword.Length = 0 Then
            newPassword = _driver.UserPasswordChangeDefault
        Else
            newPassword = NewUPassword
        End If
        Dim oldPassword As String = String.Empty
        If OldUPassword.Length = 0 Then
            oldPassword = _driver.UserPasswordChangeDefault
        Else
            oldPassword = OldUPassword
        End If
        ' The connection string is built from the current database, system database and database
        ' password, and is added below as a named value so the templates can embed it.
        Dim connectionString As String = BuildDriverConnectionString(_databaseName, _systemDatabaseName, _databasePassword, False)
        Dim parameters As New ListDictionary()
        parameters.Add(StringTable.ReadPackedString(97640), UName)
        parameters.Add(StringTable.ReadPackedString(88663), oldPassword)
        parameters.Add(StringTable.ReadPackedString(88636), newPassword)
        parameters.Add(StringTable.ReadPackedString(84322), _userName)
        parameters.Add(StringTable.ReadPackedString(84343), _userPassword)
        parameters.Add(StringTable.ReadPackedString(84301), _systemDatabaseName)
        parameters.Add(StringTable.ReadPackedString(87093), _databasePassword)
        parameters.Add(StringTable.ReadPackedString(84235), connectionString)
        Dim sql As String = String.Empty
        Dim statements As String() = _driver.UserPasswordChangeQueries
        For index As Integer = 0 To statements.Length - 1
            ' Formatting a statement to empty text ends the loop and skips the rest, yet the
            ' method still returns True; with statements {A, "", B}, A runs, the loop stops at the
            ' second, B never runs, and the result is True.
            sql = ApplyFormattedParameters(statements(index), parameters)
            If sql.Length <= 0 Then
                Exit For
            End If
            ' Only a statement wrapped by both markers is evaluated by CompileAndRun. Its value
            ' goes through CBool and is returned at once, so later statements never run, and a
            ' Nothing value gives False.
            If sql.StartsWith(StringTable.ReadPackedString(32722)) Then
                If sql.EndsWith(StringTable.ReadPackedString(32725)) Then
                    Dim value As Object = CompileAndRun(sql, parameters)
                    If value Is Nothing Then
                        Return result
                    End If
                    result = CBool(value)
                    Return result
                End If
            End If
            ' Only the first character is dropped when the text begins with this packed prefix;
            ' the rest is executed as SQL.
            If sql.StartsWith(StringTable.ReadPackedString(83876)) Then
                sql = sql.Substring(1)
            End If
            ' The first failing statement returns False, and statements that already ran are not
            ' undone by this method.
            If Not ExecuteSqlCommand(sql, True) Then
                Return result
            End If
            sql = String.Empty
        Next
        ' Reached when every statement ran, when the loop stopped at an empty statement, or when
        ' the script holds no statements at all.
        result = True
        Return result
    End Function

    ''' <summary>
    ''' An empty group name makes the other overload list every user rather than a group's members.
    ''' </summary>
    Public Function UsersList() As String()
        Return UsersList(String.Empty)
    End Function

    ''' <summary>
    ''' Returns the user names sorted, with duplicates removed without regard to case and with names
    ''' matching the driver's exclusion list left out. Every COM and disposable local is declared up
    ''' front so the Finally block can release whatever was acquired before any exception.
    ''' </summary>
    Public Function UsersList(ByVal sGroupName As String) As String()
        Dim result As String()
        Dim sql As String = String.Empty
        Dim groupColumn As String = String.Empty
        Dim userColumn As String = String.Empty
        Dim cmd As Command = Nothing
        Dim table As System.Data.DataTable = Nothing
        Dim catalog As ADOX.Catalog = Nothing
        Dim adoConnection As ADODB.Connection = Nothing
        Dim users As ADOX.Users = Nothing
        Dim user As ADOX.User = Nothing
        Dim groups As ADOX.Groups = Nothing
        Dim group As ADOX.Group = Nothing
        Dim value As Object = Nothing
        Dim name As String = String.Empty
        Dim connectionString As String = String.Empty
        Dim lastIndex As Integer = -1
        Dim names As String() = New String() {}
        Dim excluded As String() = New String() {}
        Dim index As Integer = 0
        ' Starting from an empty array means an early return, such as CompileAndRun yielding
        ' Nothing, gives an empty list rather than Nothing.
        result = names
        Try
            If Not Supports(SupportsEnum.Users) Then
                Throw New Exception(StringTable.ReadPackedString(97663))
            End If
            ' Group support is only required when a group name is given.
            If sGroupName.Length > 0 Then
                If Not Supports(SupportsEnum.Groups) Then
                    Throw New Exception(StringTable.ReadPackedString(97750))
                End If
                If Not Supports(SupportsEnum.GroupUsers) Then
                    Throw New Exception(StringTable.ReadPackedString(97839))
                End If
            End If
            ' The driver's exclusion setting is split on a packed separator, and each name is
            ' tested against the parts with DataShared.IndexOfLike.
            excluded = Split(_driver.UsersListExcludes, StringTable.ReadPackedString(2381))
            ' Access providers read users from an ADOX catalog; every other provider falls through
            ' to the query path further down.
            If ProviderType = ProviderTypeEnum.Access Then
                catalog = New ADOX.Catalog()
                If ProviderType = ProviderTypeEnum.Access Then
                    ' The catalog borrows the connection returned by GetAdodbConnection, so
                    ' adoConnection stays Nothing and the Finally block does not close it.
                    catalog.ActiveConnection = GetAdodbConnection()
                Else
                    adoConnection = New ADODB.Connection()
                    adoConnection.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    adoConnection.Open(BuildDriverConnectionString(_databaseName, _systemDatabaseName, _databasePassword, False), "", "", -1)
                    catalog.ActiveConnection = adoConnection
                End If
                If sGroupName.Length > 0 Then
                    groups = catalog.Groups
                    group = groups(sGroupName)
                    users = group.Users
                    For index = 0 To users.Count - 1
                        user = users(index)
                        name = user.Name
                        ' A name is kept only if it matches no exclusion and is not already
                        ' present ignoring case, so for "Admin" then "admin" only "Admin" is kept.
                        If DataShared.IndexOfLike(excluded, name) = -1 Then
                            If DataShared.IndexOfIgnoreCase(names, name) = -1 Then
                                lastIndex = lastIndex + 1
                                ' lastIndex starts at -1, so the first accepted name lands at
                                ' index 0 and each later one grows the array by exactly one slot.
                                ReDim Preserve names(lastIndex)
                                names(lastIndex) = name
                            End If
                        End If
                        If user IsNot Nothing Then
                            ' Each User is released inside the loop and the variable cleared, so
                            ' the Finally block never releases the same object twice.
                            Marshal.FinalReleaseComObject(user)
                            user = Nothing
                        End If
                    Next
                Else
                    users = catalog.Users
                    For index = 0 To users.Count - 1
                        user = users(index)
                        name = user.Name
                        If DataShared.IndexOfLike(excluded, name) = -1 AndAlso DataShared.IndexOfIgnoreCase(names, name) = -1 Then
                            lastIndex = lastIndex + 1
                            ReDim Preserve names(lastIndex)
                            names(lastIndex) = name
                        End If
                        If user IsNot Nothing Then
                            Marshal.FinalReleaseComObject(user)
                            user = Nothing
                        End If
                    Next
                End If
                ' Returning from inside Try still runs the Finally block, which releases users,
                ' group, groups and catalog after the sorted names are chosen.
                Array.Sort(names)
                result = names
                Return result
            End If
            ' On the query path the connection string is built with an empty database password,
            ' while the real database password is still supplied separately as a named value.
            connectionString = BuildDriverConnectionString(_databaseName, _systemDatabaseName, String.Empty, False)
            Dim parameters As New ListDictionary()
            parameters.Add(StringTable.ReadPackedString(88864), sGroupName)
            parameters.Add(StringTable.ReadPackedString(84322), _userName)
            parameters.Add(StringTable.ReadPackedString(84343), _userPassword)
            parameters.Add(StringTable.ReadPackedString(84301), _systemDatabaseName)
            parameters.Add(StringTable.ReadPackedString(87093), _databasePassword)
            parameters.Add(StringTable.ReadPackedString(84235), connectionString)
            ' A named group uses the group-users template with both a group and a user column;
            ' otherwise the users template is used and only a user column matters.
            If sGroupName.Length > 0 Then
                sql = ApplyFormattedParameters(_driver.GroupUsersListQuery, parameters)
                groupColumn = _driver.GroupUsersGroupColumn
                userColumn = _driver.GroupUsersUserColumn
            Else
                sql = ApplyFormattedParameters(_driver.UsersListQuery, parameters)
                groupColumn = String.Empty
                userColumn = _driver.UsersListUserColumn
            End If
            ' Names from a compiled script must come back as a String array or CType throws, and
            ' they skip the exclusion and duplicate checks, being only sorted below.
            If sql.StartsWith(StringTable.ReadPackedString(32722)) AndAlso sql.EndsWith(StringTable.ReadPackedString(32725)) Then
                value = CompileAndRun(sql, parameters)
                If value Is Nothing Then
                    Return result
                End If
                names = CType(value, String())
            Else
                cmd = CreateCommand(sql, True)
                table = DataTable(cmd)
                For Each row As DataRow In table.Rows
                    If sGroupName.Length > 0 Then
                        ' Rows are filtered again by the group column, comparing upper-cased text,
                        ' so "admins" matches a row whose group reads "ADMINS" even if the query
                        ' returned every membership.
                        If DataShared.ToStringOrEmpty(row(groupColumn)).ToUpper() = sGroupName.ToUpper() Then
                            name = DataShared.ToStringOrEmpty(row(userColumn))
                            If DataShared.IndexOfLike(excluded, name) = -1 Then
                                If DataShared.IndexOfIgnoreCase(names, name) = -1 Then
                                    lastIndex = lastIndex + 1
                                    ReDim Preserve names(lastIndex)
                                    names(lastIndex) = name
                                End If
                            End If
                        End If
                    Else
                        name = DataShared.ToStringOrEmpty(row(userColumn))
                        If DataShared.IndexOfLike(excluded, name) = -1 Then
                            If DataShared.IndexOfIgnoreCase(names, name) = -1 Then
                                lastIndex = lastIndex + 1
                                ReDim Preserve names(lastIndex)
                                names(lastIndex) = name
                            End If
                        End If
                    End If
                Next
            End If
            ' Both query paths share this sort, so the caller always receives ordered names when
            ' no exception occurs.
            Array.Sort(names)
            result = names
        Finally
            ' The Finally block closes and releases the ADODB connection first, then the remaining
            ' ADOX objects, then disposes the table and command.
            If adoConnection IsNot Nothing Then
                adoConnection.Close()
                Marshal.FinalReleaseComObject(adoConnection)
                adoConnection = Nothing
            End If
            If user IsNot Nothing Then
                Marshal.FinalReleaseComObject(user)
                user = Nothing
            End If
            If users IsNot Nothing Then
                Marshal.FinalReleaseComObject(users)
                users = Nothing
            End If
            If group IsNot Nothing Then
                Marshal.FinalReleaseComObject(group)
                group = Nothing
            End If
            If groups IsNot Nothing Then
                Marshal.FinalReleaseComObject(groups)
                groups = Nothing
            End If
            If catalog IsNot Nothing Then
                Marshal.FinalReleaseComObject(catalog)
                catalog = Nothing
            End If
            If table IsNot Nothing Then
                table.Dispose()
                table = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds one view-creation statement from three driver templates: a head carrying the view
    ''' name, an optional parameter clause, and a body carrying the flattened view SQL. The result
    ''' is whatever ExecuteSqlCommand reports.
    ''' </summary>
    Public Function ViewCreate(ByVal ViewName As String, ByVal ViewParameters As String, ByVal SQLText As String) As Boolean
        If Not Supports(SupportsEnum.Views) Then
            Throw New Exception(StringTable.ReadPackedString(97938))
        End If
        Dim parameters As New ListDictionary()
        parameters.Add(StringTable.ReadPackedString(98027), ViewName)
        parameters.Add(StringTable.ReadPackedString(25576), ViewParameters)
        ' The head goes through ApplyParameterList, while the parameter clause and body go through
        ' ApplyParameters.
        Dim sql As String = ApplyParameterList(_driver.ViewCreateQuery, parameters)
        Dim parameterText As String = ApplyParameters(_driver.ViewCreateParameters, parameters)
        ' When the parameter text neither starts with one packed marker nor ends with the other,
        ' it is wrapped between packed strings; otherwise it is appended after a separator exactly
        ' as given. Empty parameter text adds nothing.
        If parameterText.Length > 0 Then
            If Not (parameterText.StartsWith(StringTable.ReadPackedString(83846)) Or parameterText.EndsWith(StringTable.ReadPackedString(1562))) Then
                sql = sql & StringTable.ReadPackedString(82789) & parameterText & StringTable.ReadPackedString(1562)
            Else
                sql = sql & StringTable.ReadPackedString(87661) & parameterText
            End If
        End If
        Dim viewText As String = SQLText
        ' The view text is flattened to one line: tabs become spaces, a packed sequence becomes
        ' the separator, then any remaining LF and CR characters become spaces, so "SELECT
        ' a<tab>FROM t" becomes "SELECT a FROM t".
        viewText = viewText.Replace(ControlChars.Tab, " "c)
        viewText = viewText.Replace(StringTable.ReadPackedString(87130), StringTable.ReadPackedString(87661))
        viewText = viewText.Replace(ControlChars.Lf, " "c)
        viewText = viewText.Replace(ControlChars.Cr, " "c)
        ' The view text is only added after the head and parameter clause are built, so only the
        ' body template can receive it.
        parameters.Add(StringTable.ReadPackedString(45153), viewText)
        sql = sql & StringTable.ReadPackedString(87661) & ApplyParameters(_driver.ViewCreateBody, parameters)
        Return ExecuteSqlCommand(sql, True)
    End Function

    ''' <summary>
    ''' Deletes a view with one statement from the driver's delete template and returns the
    ''' ExecuteSqlCommand result.
    ''' </summary>
    Public Function ViewDelete(ByVal ViewName As String) As Boolean
        If Not Supports(SupportsEnum.Views) Then
            Throw New Exception(StringTable.ReadPackedString(98048))
        End If
        Dim parameters As New ListDictionary()
        parameters.Add(StringTable.ReadPackedString(98027), ViewName)
        Dim sql As String = ApplyParameterList(_driver.ViewDeleteQuery, parameters)
        Return ExecuteSqlCommand(sql, True)
    End Function

    ''' <summary>
    ''' An empty schema name lets ParseTwoPartName supply the qualifier and owner the other overload
    ''' uses.
    ''' </summary>
    Public Function ViewExist(ByVal ViewName As String) As Boolean
        Return ViewExist(ViewName, String.Empty)
    End Function

    ''' <summary>
    ''' Lists views exactly as ViewsList does and reports whether ViewName is among them, ignoring
    ''' case. A driver with an empty ViewsListQuery makes this throw instead of returning False.
    ''' </summary>
    Public Function ViewExist(ByVal ViewName As String, ByVal SchemaName As String) As Boolean
        Dim result As Boolean
        Dim cmd As Command = Nothing
        Dim table As System.Data.DataTable = Nothing
        Dim qualifier As String = String.Empty
        Dim owner As String = String.Empty
        Dim names As String() = New String() {}
        Dim columnName As String = String.Empty
        Dim filterText As String = String.Empty
        Dim query As String = String.Empty
        result = False
        Try
            query = _driver.ViewsListQuery
            If query.Length > 0 Then
                ' ParseTwoPartName splits the schema text into a qualifier and an owner, which
                ' become the named values for the column name, filter and query.
                ParseTwoPartName(SchemaName, qualifier, owner)
                Dim parameters As New ListDictionary()
                parameters.Add(StringTable.ReadPackedString(84272), qualifier)
                parameters.Add(StringTable.ReadPackedString(87820), owner)
                columnName = ApplyParameters(_driver.ViewsNameColumn, parameters)
                filterText = ApplyOptionalParameters(_driver.ViewsCatalogColumn, parameters)
                ' A query starting with this packed prefix names a schema table instead of SQL:
                ' after its first character is dropped and the rest split, part 0 is passed to
                ' OpenSchemaTable and part 1 becomes restriction values after named substitution.
                ' The split must yield at least two parts or reading parts(1) throws.
                If query.StartsWith(StringTable.ReadPackedString(83876)) Then
                    Dim parts As String() = Split(query.Substring(1), StringTable.ReadPackedString(86124))
                    Dim restrictions As Object() = New Object() {}
                    Dim restrictionText As String = ReplaceNamedValues(parts(1), parameters)
                    ParseRecord(restrictionText, restrictions)
                    table = OpenSchemaTable(parts(0), restrictions)
                    names = GetColumnValues(table, owner, columnName, filterText, Nothing)
                Else
                    query = ApplyParameterList(query, parameters)
                    cmd = CreateCommand(query, True)
                    table = DataTable(cmd)
                    names = GetColumnValues(table, owner, columnName, filterText, Nothing)
                End If
                ' IndexOfIgnoreCase returns -1 for an absent name, so any other index means the
                ' view exists.
                result = Not (DataShared.IndexOfIgnoreCase(names, ViewName) = -1)
            Else
                Throw New Exception(StringTable.ReadPackedString(98141))
            End If
        Finally
            ' The table and command are disposed whether the lookup succeeded or threw.
            If table IsNot Nothing Then
                table.Dispose()
                table = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
        Return result
    End Function

    Public Function ViewsList() As String()
        Return ViewsList(String.Empty)
    End Function

    ''' <summary>
    ''' Returns the view names in the order GetColumnValues gives them, with no sorting here, and
    ''' throws when the driver has no views query.
    ''' </summary>
    Public Function ViewsList(ByVal SchemaName As String) As String()
        Dim result As String()
        Dim cmd As Command = Nothing
        Dim table As System.Data.DataTable = Nothing
        Dim qualifier As String = String.Empty
        Dim owner As String = String.Empty
        Dim names As String() = New String() {}
        Dim columnName As String = String.Empty
        Dim filterText As String = String.Empty
        Dim query As String = String.Empty
        result = names
        Try
            query = _driver.ViewsListQuery
            If query.Length > 0 Then
                ParseTwoPartName(SchemaName, qualifier, owner)
                Dim parameters As New ListDictionary()
                parameters.Add(StringTable.ReadPackedString(84272), qualifier)
                parameters.Add(StringTable.ReadPackedString(87820), owner)
                columnName = ApplyParameters(_driver.ViewsNameColumn, parameters)
                filterText = ApplyOptionalParameters(_driver.ViewsCatalogColumn, parameters)
                ' Same schema-table form as in ViewExist, with the same need for at least two
                ' parts after the split.
                If query.StartsWith(StringTable.ReadPackedString(83876)) Then
                    Dim parts As String() = Split(query.Substring(1), StringTable.ReadPackedString(86124))
                    Dim restrictions As Object() = New Object() {}
                    Dim restrictionText As String = ReplaceNamedValues(parts(1), parameters)
                    ParseRecord(restrictionText, restrictions)
                    table = OpenSchemaTable(parts(0), restrictions)
                    names = GetColumnValues(table, owner, columnName, filterText, Nothing)
                Else
                    query = ApplyParameterList(query, parameters)
                    cmd = CreateCommand(query, True)
                    table = DataTable(cmd)
                    names = GetColumnValues(table, owner, columnName, filterText, Nothing)
                End If
                result = names
            Else
                Throw New Exception(StringTable.ReadPackedString(98141))
            End If
        Finally
            If table IsNot Nothing Then
                table.Dispose()
                table = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Turns a driver name into its settings class, selects the driver, and if it is pooled finds
    ''' the provider's connection class by reflection and invokes a packed-name public static method
    ''' on it. Each other outcome throws with the driver name in the message, including a driver
    ''' that is not pooled.
    ''' </summary>
    Public Shared Sub ClearAllPools(ByVal sDriverName As String)
        Dim className As String = DataShared.FindProviderClassName(sDriverName)
        If className.Length = 0 Then
            Throw New Exception(StringTable.ReadPackedString(98232) & sDriverName & StringTable.ReadPackedString(1562))
        End If
        ' The settings class is looked up in the executing assembly by the name DataShared found
        ' for this driver.
        Dim settings As IConnectionSettings = CType(System.Reflection.Assembly.GetExecutingAssembly().CreateInstance(className), IConnectionSettings)
        settings.SelectDriver(sDriverName, False)
        If settings.IsPooled Then
            ' The settings indexer, keyed by ProviderName, supplies the provider assembly; Nothing
            ' here throws at once.
            Dim providerAssembly As System.Reflection.Assembly = settings(settings.ProviderName)
            If providerAssembly Is Nothing Then
                Throw New Exception(StringTable.ReadPackedString(98380) & sDriverName & StringTable.ReadPackedString(1562))
            End If
            ' Passing False, False means a missing type yields Nothing rather than an exception
            ' and the class name must match case exactly.
            Dim factoryType As Type = providerAssembly.GetType(settings.ConnectionClassName, False, False)
            If factoryType IsNot Nothing Then
                Dim method As System.Reflection.MethodInfo = factoryType.GetMethod(StringTable.ReadPackedString(98501))
                If method IsNot Nothing Then
                    If method.IsPublic Then
                        If method.IsStatic Then
                            ' The method is invoked with no arguments and only after being
                            ' confirmed public and static; the Return then skips the throws below.
                            factoryType.InvokeMember(StringTable.ReadPackedString(98501), System.Reflection.BindingFlags.InvokeMethod, Type.DefaultBinder, String.Empty, Nothing)
                            Return
                        End If
                    End If
                End If
                ' Reached when the method is missing, not public, or not static.
                Throw New Exception(StringTable.ReadPackedString(98528) & sDriverName & StringTable.ReadPackedString(1562))
            End If
            Throw New Exception(StringTable.ReadPackedString(98639) & sDriverName & StringTable.ReadPackedString(1562))
        End If
        ' Reached for any driver whose settings report it is not pooled.
        Throw New Exception(StringTable.ReadPackedString(98748) & sDriverName & StringTable.ReadPackedString(1562))
    End Sub
End Class
End Namespace
