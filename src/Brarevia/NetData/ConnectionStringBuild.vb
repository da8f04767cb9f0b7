' Holds the settings for one database connection, loads a provider driver by name, and turns the
' settings into two kinds of text. The first is a neutral name-value string that
' FromConnectionString can parse back. The second is a provider-specific string built from the
' driver's property templates. Loading a driver, in the constructor or in FromConnectionString,
' fills the property list and the driver defaults; the name and open-mode setters then adjust
' values to that driver, so a driver should be loaded before those are set. ConnectionStringDriver
' asks ToText to resolve each template against the current fields and skips any that resolve to
' empty, while RemoveParameter works on any neutral-format string without an instance.
Imports About

Namespace Brarevia.NetData
Public NotInheritable Class ConnectionStringBuild
    ''' <summary>
    ''' Both timeouts start at -1, which marks them unset. ToText writes the command timeout for any
    ''' value other than -1, so -5 is written as "-5", but writes the connection timeout only when
    ''' it is 0 or more.
    ''' </summary>
    Private iCommandTimeout As Int16
    Private iConnectionTimeout As Int16
    Private sDatabaseName As String
    Private sDatabasePassword As String
    Private sDataSource As String
    ''' <summary>
    ''' Stays Nothing until LoadDriver succeeds. ConnectionString, ToText and ConnectionStringDriver
    ''' read the provider type and names from it, and IsDriverLoaded reports whether it is set.
    ''' </summary>
    Private oDriver As IConnectionSettings
    Private sDriverName As String
    ''' <summary>
    ''' Only Access drivers keep any open mode and SQLite keeps only Read; the OpenMode setter
    ''' enforces this, and FromConnectionString goes through that setter.
    ''' </summary>
    Private eOpenMode As OpenModeEnum
    Private bOSAuthentication As Boolean
    Private sPassword As String
    ''' <summary>
    ''' Defaults to True. When False, ConnectionString leaves out the user name and both passwords,
    ''' and ConnectionStringDriver adds no persist entry.
    ''' </summary>
    Private bPersistSecurityInfo As Boolean
    ''' <summary>
    ''' Rebuilt by each LoadDriver from the driver's property templates; each entry pairs a provider
    ''' key with a value template that ToText resolves.
    ''' </summary>
    Private listProperties As List(Of ConnectionStringProperty)
    Private sSystemDatabaseName As String
    Private bUnicode As Boolean
    Private bUseADO As Boolean
    Private sUserName As String


    ''' <summary>
    ''' Creates a builder with no driver: the empty name makes the main constructor stop right after
    ''' setting the defaults.
    ''' </summary>
    Public Sub New()

        Me.New(String.Empty, False)

    End Sub

    ''' <summary>
    ''' Sets every field to its default, then, for a non-empty name, loads the driver and copies its
    ''' default database, system database, user name and OS authentication flag. An empty name
    ''' returns with no driver loaded, and a name LoadDriver cannot resolve throws. The parameters
    ''' shadow the fields, so Me. is needed to reach the fields.
    ''' </summary>
    Public Sub New(ByVal sDriverName As String, ByVal bUnicode As Boolean)

        iCommandTimeout = -1
        iConnectionTimeout = -1
        sDatabaseName = String.Empty
        sDatabasePassword = String.Empty
        sDataSource = String.Empty
        oDriver = Nothing
        Me.sDriverName = String.Empty
        eOpenMode = OpenModeEnum.Unspecified
        bOSAuthentication = False
        sPassword = String.Empty
        bPersistSecurityInfo = True
        listProperties = New List(Of ConnectionStringProperty)
        sSystemDatabaseName = String.Empty
        ' The field takes the argument only inside LoadDriver, so with no driver it stays False.
        Me.bUnicode = False
        bUseADO = False
        sUserName = String.Empty
        If sDriverName.Length <= 0 Then
            Exit Sub
        End If
        If Me.LoadDriver(sDriverName, bUnicode) Then
            ' These defaults go straight into the fields, so the casing rules in the DatabaseName
            ' and SystemDatabaseName setters are not applied to them.
            sDatabaseName = oDriver.DefaultDatabaseName
            bOSAuthentication = oDriver.OSAuthentication
            sSystemDatabaseName = oDriver.DefaultSystemDatabaseName
            sUserName = oDriver.DefaultUserName
        Else
            Throw New System.Exception(StringTable.ReadPackedString(2387) & sDriverName & StringTable.ReadPackedString(1562))
        End If

    End Sub

    ''' <summary>
    ''' Loads the driver first, so the DatabaseName and SystemDatabaseName setters below see it and
    ''' apply its casing rule. The given names replace the driver defaults copied by the main
    ''' constructor. Unicode is set again because LoadDriver is skipped for an empty driver name,
    ''' which would otherwise leave the flag False.
    ''' </summary>
    Public Sub New(ByVal sDriverName As String, ByVal bUnicode As Boolean, ByVal sDataSource As String, ByVal sDatabaseName As String, ByVal sSystemDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String)

        Me.New(sDriverName, bUnicode)
        Me.DataSource = sDataSource
        Me.DatabaseName = sDatabaseName
        Me.SystemDatabaseName = sSystemDatabaseName
        Me.UserName = sUserName
        Me.Password = sPassword
        Me.Unicode = bUnicode

    End Sub

    ''' <summary>
    ''' Same as the seven-argument form, plus the UseADO flag, with the same ordering.
    ''' </summary>
    Public Sub New(ByVal sDriverName As String, ByVal bUnicode As Boolean, ByVal sDataSource As String, ByVal sDatabaseName As String, ByVal sSystemDatabaseName As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bUseADO As Boolean)

        Me.New(sDriverName, bUnicode)
        Me.DataSource = sDataSource
        Me.DatabaseName = sDatabaseName
        Me.SystemDatabaseName = sSystemDatabaseName
        Me.UserName = sUserName
        Me.Password = sPassword
        Me.UseADO = bUseADO
        Me.Unicode = bUnicode

    End Sub

    ''' <summary>
    ''' Writes the settings in the neutral name-value form that FromConnectionString parses, adding
    ''' each pair followed by the pair terminator and leaving out empty text fields and false flags.
    ''' The function name serves as the accumulator. The provider-type check near the end reads the
    ''' loaded driver, so a driver must be loaded before this is called.
    ''' </summary>
    Public Function ConnectionString() As String

        ConnectionString = StringTable.ReadPackedString(56) & sDriverName & StringTable.ReadPackedString(79)
        ' Written under the name FromConnectionString reads, so a reload loads the driver the same way.
        If (bUnicode) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(978) & StringTable.ReadPackedString(899) & True.ToString & StringTable.ReadPackedString(79)
        End If
        If (sDataSource.Length > 0) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(82) & sDataSource & StringTable.ReadPackedString(79)
        End If
        If (sDatabaseName.Length > 0) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(105) & sDatabaseName & StringTable.ReadPackedString(79)
        End If
        If (sSystemDatabaseName.Length > 0) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(132) & sSystemDatabaseName & StringTable.ReadPackedString(79)
        End If
        ' The user name and both passwords are written only under the persist flag, after a fixed
        ' marker text; the marker is written even when all three values are empty.
        If (bPersistSecurityInfo) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(171)
            If (sUserName.Length > 0) Then
                ConnectionString = ConnectionString & StringTable.ReadPackedString(222) & sUserName & StringTable.ReadPackedString(79)
            End If
            If (sPassword.Length > 0) Then
                ConnectionString = ConnectionString & StringTable.ReadPackedString(241) & sPassword & StringTable.ReadPackedString(79)
            End If
            If (sDatabasePassword.Length > 0) Then
                ConnectionString = ConnectionString & StringTable.ReadPackedString(260) & sDatabasePassword & StringTable.ReadPackedString(79)
            End If
        End If
        ' OS authentication and UseADO are each appended as one fixed table text, only when their
        ' flag is on.
        If (bOSAuthentication) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(295)
        End If
        If (bUseADO) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(340)
        End If
        ' Open mode is written only where the OpenMode setter could have kept it: any mode for
        ' Access, and only Read for SQLite, which reuses the Access Read text. Unspecified adds
        ' nothing.
        If (Me.oDriver.ProviderType = ProviderTypeEnum.Access) Then
            Select Case eOpenMode
                Case OpenModeEnum.Read
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(365)
                Case OpenModeEnum.Write
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(386)
                Case OpenModeEnum.ReadWrite
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(409)
                Case OpenModeEnum.DenyRead
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(442)
                Case OpenModeEnum.DenyWrite
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(487)
                Case OpenModeEnum.DenyNone
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(534)
                Case OpenModeEnum.Exclusive
                    ConnectionString = ConnectionString & StringTable.ReadPackedString(579)
            End Select
        ElseIf (Me.oDriver.ProviderType = ProviderTypeEnum.SQLite AndAlso eOpenMode = OpenModeEnum.Read) Then
            ConnectionString = ConnectionString & StringTable.ReadPackedString(365)
        End If
        Return ConnectionString
    End Function

    ''' <summary>
    ''' Builds the provider-specific string from the driver's property list and throws when no
    ''' driver is loaded. A non-empty driver ConnectionStringBuilderClassName is used as a type name to create a
    ''' DbConnectionStringBuilder. Without one, the pairs are joined by hand using the same
    ''' conversion rules.
    ''' </summary>
    Public Function ConnectionStringDriver() As String

        Dim oConnectionBuildString As System.Data.Common.DbConnectionStringBuilder = Nothing
        Dim sValue As String = String.Empty
        Dim sConnectionString As String = String.Empty
        Dim index As Integer = 0
        If (oDriver Is Nothing) Then
            Throw New System.Exception(StringTable.ReadPackedString(610))
        End If
        If (oDriver.ConnectionStringBuilderClassName.Length > 0) Then
            ' The object the driver returns for its ProviderName creates the builder from the
            ' class name. A Nothing result throws with the class name appended.
            oConnectionBuildString = CType(oDriver(oDriver.ProviderName).CreateInstance(oDriver.ConnectionStringBuilderClassName), System.Data.Common.DbConnectionStringBuilder)
            If (oConnectionBuildString Is Nothing) Then
                Throw New System.Exception(StringTable.ReadPackedString(689) & oDriver.ConnectionStringBuilderClassName)
            End If
            ' Each template is resolved by ToText; an empty result leaves the key out entirely
            ' rather than adding it with an empty value.
            For index = 0 To listProperties.Count - 1
                sValue = Me.ToText(listProperties(index))
                If (sValue.Length > 0) Then
                    Select Case listProperties(index).ValueType
                        Case ConnectionStringValueTypeEnum.Boolean
                            ' Two fixed texts, compared lowercased, give True and False. Any other
                            ' text goes through Val, so "0" or "abc" gives False and "1" or "-2"
                            ' gives True.
                            If (sValue.ToLower = StringTable.ReadPackedString(814)) Then
                                oConnectionBuildString.Add(listProperties(index).Key, True.ToString)
                            ElseIf (sValue.ToLower = StringTable.ReadPackedString(823)) Then
                                oConnectionBuildString.Add(listProperties(index).Key, False.ToString)
                            Else
                                oConnectionBuildString.Add(listProperties(index).Key, (Val(sValue) <> 0).ToString)
                            End If
                        Case ConnectionStringValueTypeEnum.[Integer]
                            ' CInt(Val()) turns "30" into 30 and rounds "2.7" to 3. Non-numeric
                            ' text gives 0, which is still added because the resolved text was not
                            ' empty.
                            oConnectionBuildString.Add(listProperties(index).Key, CInt(Val(sValue)))
                        Case ConnectionStringValueTypeEnum.[String]
                            oConnectionBuildString.Add(listProperties(index).Key, sValue)
                    End Select
                End If
            Next
            ' The extra entry is added for every driver except the one whose ProviderName equals the
            ' compared value.
            If (bPersistSecurityInfo) Then
                If (oDriver.ProviderName <> StringTable.ReadPackedString(834)) Then
                    oConnectionBuildString.Add(StringTable.ReadPackedString(847), StringTable.ReadPackedString(890))
                End If
            End If
            ' The builder's own ConnectionString joins the added pairs and quotes values where
            ' needed.
            sConnectionString = oConnectionBuildString.ConnectionString
        Else
            ' Each written pair is key, pair separator, value, then the item separator, so every
            ' pair ends with that separator.
            For index = 0 To listProperties.Count - 1
                sValue = Me.ToText(listProperties(index))
                If (sValue.Length > 0) Then
                    Select Case listProperties(index).ValueType
                        Case ConnectionStringValueTypeEnum.Boolean
                            If (sValue.ToLower = StringTable.ReadPackedString(814)) Then
                                ' Boolean and integer pairs need no quoting because their text can
                                ' only be True, False or digits with an optional sign.
                                sConnectionString = sConnectionString & listProperties(index).Key & StringTable.ReadPackedString(899) & True.ToString & StringTable.ReadPackedString(79)
                            ElseIf (sValue.ToLower = StringTable.ReadPackedString(823)) Then
                                sConnectionString = sConnectionString & listProperties(index).Key & StringTable.ReadPackedString(899) & False.ToString & StringTable.ReadPackedString(79)
                            Else
                                sConnectionString = sConnectionString & listProperties(index).Key & StringTable.ReadPackedString(899) & (Val(sValue) <> 0).ToString & StringTable.ReadPackedString(79)
                            End If
                        Case ConnectionStringValueTypeEnum.[Integer]
                            sConnectionString = sConnectionString & listProperties(index).Key & StringTable.ReadPackedString(899) & CInt(Val(sValue)).ToString & StringTable.ReadPackedString(79)
                        Case ConnectionStringValueTypeEnum.[String]
                            ' The builder quotes a value that holds separators or quotes, so a
                            ' user name or password cannot end the pair or add keys.
                            Dim sbPair As New System.Text.StringBuilder
                            System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(sbPair, listProperties(index).Key, sValue)
                            sConnectionString = sConnectionString & sbPair.ToString & StringTable.ReadPackedString(79)
                    End Select
                End If
            Next
            ' Unlike the builder path, this fixed persist text is appended for every provider.
            If (bPersistSecurityInfo) Then
                sConnectionString = sConnectionString & StringTable.ReadPackedString(902)
            End If
        End If
        Return sConnectionString
    End Function

    ''' <summary>
    ''' Parses a neutral string back into this builder. Names are matched case-insensitively, and a
    ''' later duplicate overwrites an earlier one. Unknown names are ignored, as are pieces without
    ''' the pair separator, pieces with more than one, and pairs with an empty name or value.
    ''' Returns True on success; an empty input, a missing driver name or a driver that cannot be
    ''' loaded throws instead.
    ''' </summary>
    Public Function FromConnectionString(ByVal sConnectionString As String) As Boolean

        Dim bResult As Boolean = False
        If (sConnectionString.Length > 0) Then
            Dim sParameters As String() = Strings.Split(sConnectionString, StringTable.ReadPackedString(79), -1, CompareMethod.Binary)
            Dim sDriver As String = String.Empty
            Dim sSource As String = String.Empty
            Dim bUnicodeValue As Boolean = False
            Dim sDatabase As String = String.Empty
            Dim sDbPassword As String = String.Empty
            Dim sSystemDatabase As String = String.Empty
            ' Defaults mirror the constructor: persist is on and every other flag is off unless a
            ' pair says otherwise.
            Dim bPersist As Boolean = True
            Dim bOSAuth As Boolean = False
            Dim sUser As String = String.Empty
            Dim sPwd As String = String.Empty
            Dim bAdo As Boolean = False
            Dim eMode As OpenModeEnum = OpenModeEnum.Unspecified
            For i As Integer = 0 To sParameters.Length - 1
                If (sParameters(i).Contains(StringTable.ReadPackedString(899))) Then
                    Dim sPair As String() = Strings.Split(sParameters(i), StringTable.ReadPackedString(899), -1, CompareMethod.Binary)
                    If (sPair.Length = 2) Then
                        If (sPair(0).Length > 0 AndAlso sPair(1).Length > 0) Then
                            Dim sName As String = sPair(0).ToUpper
                            Select Case sName
                                Case StringTable.ReadPackedString(957)
                                    sDriver = sPair(1)
                                Case StringTable.ReadPackedString(978)
                                    ' CBool throws on text it cannot convert, so one malformed
                                    ' flag value aborts the whole parse.
                                    bUnicodeValue = CBool(sPair(1))
                                Case StringTable.ReadPackedString(1005)
                                    sSource = sPair(1)
                                Case StringTable.ReadPackedString(1026)
                                    sDatabase = sPair(1)
                                Case StringTable.ReadPackedString(1051)
                                    sSystemDatabase = sPair(1)
                                Case StringTable.ReadPackedString(1088)
                                    bOSAuth = CBool(sPair(1))
                                Case StringTable.ReadPackedString(1121)
                                    bPersist = CBool(sPair(1))
                                Case StringTable.ReadPackedString(1160)
                                    sUser = sPair(1)
                                Case StringTable.ReadPackedString(1177)
                                    sPwd = sPair(1)
                                Case StringTable.ReadPackedString(1194)
                                    sDbPassword = sPair(1)
                                Case StringTable.ReadPackedString(1227)
                                    bAdo = CBool(sPair(1))
                                Case StringTable.ReadPackedString(1240)
                                    ' The mode value is compared lowercased; an unrecognised mode
                                    ' leaves the mode Unspecified.
                                    Select Case sPair(1).ToLower
                                        Case StringTable.ReadPackedString(1249)
                                            eMode = OpenModeEnum.Read
                                        Case StringTable.ReadPackedString(1258)
                                            eMode = OpenModeEnum.Write
                                        Case StringTable.ReadPackedString(1269)
                                            eMode = OpenModeEnum.ReadWrite
                                        Case StringTable.ReadPackedString(1290)
                                            eMode = OpenModeEnum.DenyRead
                                        Case StringTable.ReadPackedString(1323)
                                            eMode = OpenModeEnum.DenyWrite
                                        Case StringTable.ReadPackedString(1358)
                                            eMode = OpenModeEnum.Exclusive
                                        Case StringTable.ReadPackedString(1389)
                                            eMode = OpenModeEnum.DenyNone
                                    End Select
                            End Select
                        End If
                    End If
                End If
            Next
            ' The driver is loaded before any field is set, so the casing rules and the OpenMode
            ' filter apply to the new driver. A failed lookup throws before anything changes.
            ' Unlike the constructor, this does not copy the driver's default names, and each
            ' field listed here is overwritten, so a name absent from the text ends up empty.
            If (sDriver.Length <= 0) Then
                Throw New System.Exception(StringTable.ReadPackedString(1565))
            ElseIf (Me.LoadDriver(sDriver, bUnicodeValue)) Then
                Me.DataSource = sSource
                Me.DatabaseName = sDatabase
                Me.SystemDatabaseName = sSystemDatabase
                Me.PersistSecurityInfo = bPersist
                Me.UserName = sUser
                Me.Password = sPwd
                Me.DatabasePassword = sDbPassword
                Me.OSAuthentication = bOSAuth
                Me.UseADO = bAdo
                Me.OpenMode = eMode
                bResult = True
            Else
                Throw New System.Exception(StringTable.ReadPackedString(1422) & sDriver & StringTable.ReadPackedString(1562))
            End If
        Else
            Throw New System.Exception(StringTable.ReadPackedString(1672))
        End If
        Return bResult

    End Function

    ''' <summary>
    ''' Finds the provider class for the name, creates it from the running assembly and selects the
    ''' driver and Unicode mode on it. It then records the name and flag and rebuilds the property
    ''' list. Returns False, changing nothing, when no class name is found.
    ''' </summary>
    Private Function LoadDriver(ByVal sDriverName As String, ByVal bUnicode As Boolean) As Boolean

        Dim bLoaded As Boolean
        Dim sClassName As String = DataShared.FindProviderClassName(sDriverName)
        If (sClassName.Length <= 0) Then
            bLoaded = False
        Else
            oDriver = CType(System.Reflection.Assembly.GetExecutingAssembly.CreateInstance(sClassName), IConnectionSettings)
            oDriver.SelectDriver(sDriverName, bUnicode)
            Me.sDriverName = sDriverName
            Me.bUnicode = bUnicode
            ' Cleared first so a reload replaces the previous driver's templates instead of adding
            ' to them.
            listProperties.Clear()
            For Each sDriverProperty As String In oDriver.ConnectionStringProperties
                ' Each template is split into key, value template and a numeric value-type code
                ' read with Val. A template with fewer than three parts throws
                ' IndexOutOfRangeException.
                Dim sStrings As String() = Strings.Split(sDriverProperty, StringTable.ReadPackedString(2381), -1, CompareMethod.Binary)
                listProperties.Add(New ConnectionStringProperty(sStrings(0), sStrings(1), CType(CInt(Val(sStrings(2))), ConnectionStringValueTypeEnum)))
            Next
            bLoaded = True
        End If
        Return bLoaded
    End Function

    ''' <summary>
    ''' Resolves one property's value. Two keys get provider-specific handling tied to
    ''' OSAuthentication. Otherwise the uppercased value template is matched against fixed tokens
    ''' that stand for this builder's fields, and any other value is returned as written. An empty
    ''' result makes ConnectionStringDriver leave the key out.
    ''' </summary>
    Private Function ToText(ByVal oCsp As ConnectionStringProperty) As String

        Dim sValue As String = String.Empty
        Dim sKey As String = oCsp.Key.ToUpper
        ' For MSSQL and PostgreSql this key depends only on OSAuthentication and returns empty
        ' when it is off, which drops the pair. Other providers fall through to the template
        ' value.
        If (sKey = StringTable.ReadPackedString(1791)) Then
            If (Me.oDriver.ProviderType = ProviderTypeEnum.MSSQL) Then
                If (bOSAuthentication) Then
                    sValue = StringTable.ReadPackedString(1867)
                Else
                    sValue = String.Empty
                End If
                Return sValue
            ElseIf (Me.oDriver.ProviderType = ProviderTypeEnum.PostgreSql) Then
                If (bOSAuthentication) Then
                    sValue = StringTable.ReadPackedString(814)
                Else
                    sValue = String.Empty
                End If
                Return sValue
            End If
        ElseIf (sKey = StringTable.ReadPackedString(1830)) Then
            If (Me.oDriver.ProviderType = ProviderTypeEnum.MSSQL) Then
                If (bOSAuthentication) Then
                    sValue = StringTable.ReadPackedString(1876)
                Else
                    sValue = StringTable.ReadPackedString(1883)
                End If
                Return sValue
            End If
        End If
        ' An empty or missing template resolves to empty, so the key is skipped.
        If Not String.IsNullOrEmpty(oCsp.Value) Then
            Select Case oCsp.Value.ToUpper
                Case StringTable.ReadPackedString(1888)
                    If (iCommandTimeout <> -1) Then
                        sValue = iCommandTimeout.ToString
                    Else
                        sValue = String.Empty
                    End If
                Case StringTable.ReadPackedString(1921)
                    If (iConnectionTimeout > -1) Then
                        sValue = iConnectionTimeout.ToString
                    End If
                Case StringTable.ReadPackedString(1960)
                    sValue = oDriver.ProviderName
                Case StringTable.ReadPackedString(1981)
                    sValue = sDataSource
                Case StringTable.ReadPackedString(2006)
                    sValue = sDatabaseName
                Case StringTable.ReadPackedString(2035)
                    sValue = sDatabasePassword
                Case StringTable.ReadPackedString(2072)
                    sValue = sUserName
                Case StringTable.ReadPackedString(2085)
                    sValue = sPassword
                Case StringTable.ReadPackedString(2106)
                    sValue = sSystemDatabaseName
                Case StringTable.ReadPackedString(2127)
                    ' Uses the current application domain's friendly name.
                    sValue = AppDomain.CurrentDomain.FriendlyName
                Case StringTable.ReadPackedString(2146)
                    ' This token resolves only for Access, for any mode, and for SQLite when the
                    ' key matches one fixed name and the mode is Read. Every other case leaves it
                    ' empty, so the pair is skipped.
                    If (Me.oDriver.ProviderType = ProviderTypeEnum.Access) Then
                        Select Case eOpenMode
                            Case OpenModeEnum.Read
                                sValue = StringTable.ReadPackedString(2186)
                            Case OpenModeEnum.Write
                                sValue = StringTable.ReadPackedString(2195)
                            Case OpenModeEnum.ReadWrite
                                sValue = StringTable.ReadPackedString(2206)
                            Case OpenModeEnum.DenyRead
                                sValue = StringTable.ReadPackedString(2227)
                            Case OpenModeEnum.DenyWrite
                                sValue = StringTable.ReadPackedString(2260)
                            Case OpenModeEnum.Exclusive
                                sValue = StringTable.ReadPackedString(2295)
                            Case OpenModeEnum.DenyNone
                                sValue = StringTable.ReadPackedString(2326)
                        End Select
                    ElseIf (Me.oDriver.ProviderType = ProviderTypeEnum.SQLite) Then
                        If (oCsp.Key.ToUpper = StringTable.ReadPackedString(2359) AndAlso eOpenMode = OpenModeEnum.Read) Then
                            sValue = StringTable.ReadPackedString(890)
                        End If
                    End If
                ' UnicodeOptionValues holds two parts. Part 1 is used when Unicode is on and part 0
                ' when it is off. If the text has no separator, Unicode mode throws
                ' IndexOutOfRangeException.
                Case StringTable.ReadPackedString(2167)
                    ' When UnicodeOptionValues is empty, one of two fixed texts is used instead,
                    ' chosen by the Unicode flag.
                    If (bUnicode) Then
                        If (Me.oDriver.UnicodeOptionValues.Length = 0) Then
                            sValue = StringTable.ReadPackedString(2378)
                        Else
                            sValue = Strings.Split(Me.oDriver.UnicodeOptionValues, StringTable.ReadPackedString(2381), -1, CompareMethod.Binary)(1)
                        End If
                    ElseIf (Me.oDriver.UnicodeOptionValues.Length = 0) Then
                        sValue = StringTable.ReadPackedString(2384)
                    Else
                        sValue = Strings.Split(Me.oDriver.UnicodeOptionValues, StringTable.ReadPackedString(2381), -1, CompareMethod.Binary)(0)
                    End If
                Case Else
                    sValue = oCsp.Value
            End Select
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' No range check is made; -1 is the unset value that ToText skips.
    ''' </summary>
    Public Property CommandTimeout() As Int16
        Get
            Return iCommandTimeout
        End Get
        Set(ByVal value As Int16)
            iCommandTimeout = value
        End Set
    End Property

    Public Property ConnectionTimeout() As Int16
        Get
            Return iConnectionTimeout
        End Get
        Set(ByVal value As Int16)
            iConnectionTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' With a driver whose NameCasing is Lower the value is lowercased. Any other rule, Upper
    ''' included, stores it unchanged, unlike SystemDatabaseName.
    ''' </summary>
    Public Property DatabaseName() As String
        Get
            Return sDatabaseName
        End Get
        Set(ByVal value As String)
            If (oDriver Is Nothing) Then
                sDatabaseName = value
            ElseIf (oDriver.NameCasing = ConvertCaseEnum.Lower) Then
                sDatabaseName = value.ToLower
            Else
                sDatabaseName = value
            End If
        End Set
    End Property

    Public Property DataSource As String
        Get
            Return sDataSource
        End Get
        Set(ByVal value As String)
            sDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Written only by LoadDriver, so it stays empty until a driver is loaded.
    ''' </summary>
    Public ReadOnly Property DriverName() As String
        Get
            Return (sDriverName)
        End Get
    End Property

    Public ReadOnly Property IsDriverLoaded() As Boolean
        Get
            Return (IsNothing(oDriver) = False)
        End Get
    End Property

    ''' <summary>
    ''' Changing this alters how ToText resolves the two authentication keys for MSSQL and
    ''' PostgreSql.
    ''' </summary>
    Public Property OSAuthentication() As Boolean
        Get
            Return bOSAuthentication
        End Get
        Set(ByVal value As Boolean)
            bOSAuthentication = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return sPassword
        End Get
        Set(ByVal value As String)
            sPassword = value
        End Set
    End Property

    Public Property PersistSecurityInfo() As Boolean
        Get
            Return bPersistSecurityInfo
        End Get
        Set(ByVal value As Boolean)
            bPersistSecurityInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy. Changes made through it show up in ConnectionStringDriver
    ''' until the next LoadDriver clears the list.
    ''' </summary>
    Public ReadOnly Property Properties() As List(Of ConnectionStringProperty)
        Get
            Return listProperties
        End Get
    End Property

    ''' <summary>
    ''' Applies the driver's NameCasing rule, Lower or Upper; with no driver the value is kept as
    ''' given.
    ''' </summary>
    Public Property SystemDatabaseName() As String
        Get
            Return sSystemDatabaseName
        End Get
        Set(ByVal value As String)
            If (oDriver Is Nothing) Then
                sSystemDatabaseName = value
            ElseIf (oDriver.NameCasing = ConvertCaseEnum.Lower) Then
                sSystemDatabaseName = value.ToLower
            ElseIf (oDriver.NameCasing = ConvertCaseEnum.Upper) Then
                sSystemDatabaseName = value.ToUpper
            Else
                sSystemDatabaseName = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only changes the flag read by ConnectionString and ToText; the driver keeps the Unicode mode
    ''' it was selected with in LoadDriver.
    ''' </summary>
    Public Property Unicode() As Boolean
        Get
            Return bUnicode
        End Get
        Set(ByVal value As Boolean)
            bUnicode = value
        End Set
    End Property

    Public Property UseADO() As Boolean
        Get
            Return bUseADO
        End Get
        Set(ByVal value As Boolean)
            bUseADO = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return sUserName
        End Get
        Set(ByVal value As String)
            sUserName = value
        End Set
    End Property

    Public Property DatabasePassword As String
        Get
            Return sDatabasePassword
        End Get
        Set(ByVal value As String)
            sDatabasePassword = value
        End Set
    End Property

    Public Property OpenMode As OpenModeEnum
        Get
            Return eOpenMode
        End Get
        Set(ByVal value As OpenModeEnum)
            ' Reset to Unspecified before checking, so a mode the driver does not accept, or any
            ' mode with no driver, is stored as Unspecified. For example, Write on SQLite becomes
            ' Unspecified.
            eOpenMode = OpenModeEnum.Unspecified
            If (Me.oDriver IsNot Nothing) Then
                If (Me.oDriver.ProviderType = ProviderTypeEnum.Access) Then
                    eOpenMode = value
                ElseIf (Me.oDriver.ProviderType = ProviderTypeEnum.SQLite AndAlso value = OpenModeEnum.Read) Then
                    eOpenMode = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes every pair whose name matches, ignoring case, and rejoins the rest with the same
    ''' separator. Pieces without a pair separator or with more than one are always kept, and so are
    ''' empty pieces, so a trailing separator survives the rejoin. Removing the only pair gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function RemoveParameter(ByVal sConnectionString As String, ByVal sParameterName As String) As String

        Dim sReturn As String = sConnectionString
        Dim sParameters As String() = Strings.Split(sConnectionString, StringTable.ReadPackedString(79), -1, CompareMethod.Binary)
        Dim listParameters As New List(Of String)
        For Each sParameter As String In sParameters
            Dim bAdd As Boolean = True
            If sParameter.Contains(StringTable.ReadPackedString(899)) Then
                Dim sPars As String() = Strings.Split(sParameter, StringTable.ReadPackedString(899), -1, CompareMethod.Binary)
                If sPars.Length = 2 Then
                    If (sPars(0).ToUpper = sParameterName.ToUpper) Then
                        bAdd = False
                    End If
                End If
            End If
            If bAdd Then
                listParameters.Add(sParameter)
            End If
        Next
        If listParameters.Count > 0 Then
            sReturn = String.Join(StringTable.ReadPackedString(79), listParameters.ToArray)
        Else
            sReturn = String.Empty
        End If
        Return sReturn
    End Function

End Class

End Namespace
