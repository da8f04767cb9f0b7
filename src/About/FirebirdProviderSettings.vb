Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports Brarevia.NetData

Namespace About
''' <summary>
''' Supplies per-database constants and a small amount of state for the data access layer. Most
''' members return fixed literals. The mutable state is the selected driver index, the Unicode flag,
''' and the settable DefaultSchemaName, TransactionIsolation and ExtraOptions values.
''' </summary>
Friend Class FirebirdProviderSettings
    Implements IConnectionSettings

    ''' <summary>
    ''' Starting value returned by DefaultSchemaName until the setter replaces it.
    ''' </summary>
    Private defaultSchemaNameValue As String = String.Empty
    ''' <summary>
    ''' Holds only drivers added by the constructor. Its order decides which entry wins when several
    ''' share a name in SelectDriver.
    ''' </summary>
    Private drivers As New List(Of DataDriver)
    ''' <summary>
    ''' -1 means no driver is selected. Members that index the list throw until SelectDriver
    ''' succeeds.
    ''' </summary>
    Private driverIndex As Integer = -1
    ''' <summary>
    ''' Unspecified until a caller sets it. This class never changes the value on its own.
    ''' </summary>
    Private transactionIsolationValue As System.Data.IsolationLevel = System.Data.IsolationLevel.Unspecified
    ''' <summary>
    ''' Changed only by the OSAuthentication setter, and only when SupportsOSAuthentication is True.
    ''' That property returns False, so this field keeps its initial False for the whole life of the
    ''' object.
    ''' </summary>
    Private osAuthenticationValue As Boolean = False
    ''' <summary>
    ''' Only SelectDriver assigns this, and only after a matching driver has been found.
    ''' </summary>
    Private unicodeEnabled As Boolean = False
    ''' <summary>
    ''' Backing field for ExtraOptions. It starts at String.Empty rather than Nothing, so the getter
    ''' returns a zero-length string until a caller assigns something else.
    ''' </summary>
    Private extraOptionsValue As String = String.Empty

    ''' <summary>
    ''' Field initializers run before this body, so the add call sees an empty list and driverIndex
    ''' is already -1. A new instance therefore starts with no driver selected, whatever the list
    ''' receives here. SelectDriver must succeed before any member that reads ProviderName or
    ''' DriverName is used.
    ''' </summary>
    Sub New()

        ' This is the only place in this class that fills the driver list. If this call adds
        ' nothing, the list stays empty and every SelectDriver call throws.
        DataShared.AddDriverIfRegistered(drivers, New DataDriver("Firebird", "FirebirdSql.Data.FirebirdClient", ProviderTypeEnum.Firebird))

    End Sub

    ''' <summary>
    ''' Selects the driver by name, ignoring case, and stores the Unicode choice. The first
    ''' registered driver whose DriverName matches wins. The index is reset to -1 before the search,
    ''' so a failed call leaves no driver selected rather than the previous one. Passing Nothing for
    ''' requestedDriver throws NullReferenceException at ToUpper.
    ''' </summary>
    Public Sub SelectDriver(ByVal requestedDriver As String, ByVal useUnicode As Boolean) Implements IConnectionSettings.SelectDriver

        ' Suppose a call for an unknown name follows a successful one. Without this reset it would
        ' still hold the earlier index when the -1 check below runs, and it would neither throw
        ' nor clear the selection.
        driverIndex = -1

        ' When the list is empty the range is 0 To -1, so the body never runs. driverIndex stays
        ' -1 and the check below throws for every requested name.
        For index As Integer = 0 To drivers.Count - 1
            ' Both sides are upper-cased before the equality test, so "firebird", "FIREBIRD" and
            ' "Firebird" all match an entry named "Firebird". The requested name is upper-cased
            ' again on every pass. An entry whose DriverName is Nothing throws
            ' NullReferenceException at this comparison.
            If drivers(index).DriverName.ToUpper() = requestedDriver.ToUpper() Then
                driverIndex = index
                ' Leaving at the first hit keeps the lowest matching index. A later entry with the
                ' same name, in any letter case, is never selected.
                Exit For
            End If
        Next

        ' An unmatched name throws here, before unicodeEnabled is touched. A failed call therefore
        ' leaves UseUnicode at its previous value while no driver is selected.
        If driverIndex = -1 Then
            ' The message is the fixed prefix joined to the name exactly as passed, so "Oracle"
            ' gives "Unknown database driver Oracle". The exception is the general Exception type,
            ' so a handler cannot pick out this case by type alone.
            Throw New Exception("Unknown database driver " & requestedDriver)
        End If

        ' This line runs only after a match, so UseUnicode changes only together with a successful
        ' selection and keeps the last successful call's value otherwise.
        unicodeEnabled = useUnicode

    End Sub

    ''' <summary>
    ''' The assemblyName argument is ignored. The assembly is chosen only by the runtime's major
    ''' version. For 4, 8 and 9 the same assembly name is used, and any other major version throws
    ''' NotSupportedException.
    ''' </summary>
    Public ReadOnly Property ProviderAssembly(ByVal assemblyName As String) As System.Reflection.Assembly Implements IConnectionSettings.ProviderAssembly

        Get

            ' Environment.Version reports the runtime's version. A .NET Framework 4.x process
            ' takes this branch, and .NET 8 or .NET 9 take the next two. All three branches return
            ' the same expression, so the runtime decides only whether loading is attempted at
            ' all.
            If (Environment.Version.Major = 4) Then
                ' If() evaluates its second operand only when the first is Nothing. An assembly
                ' that is already loaded is therefore reused, and Assembly.Load runs only
                ' otherwise. Assembly.Load throws FileNotFoundException when the assembly cannot
                ' be found.
                Return If(DataShared.FindLoadedAssembly("FirebirdSql.Data.FirebirdClient"), System.Reflection.Assembly.Load("FirebirdSql.Data.FirebirdClient"))
            ElseIf (Environment.Version.Major = 8) Then
                ' Same expression as the version 4 branch; only the accepted major version
                ' differs.
                Return If(DataShared.FindLoadedAssembly("FirebirdSql.Data.FirebirdClient"), System.Reflection.Assembly.Load("FirebirdSql.Data.FirebirdClient"))
            ElseIf (Environment.Version.Major = 9) Then
                ' Same expression again. Supporting another runtime means adding another ElseIf
                ' with this same expression before the Else.
                Return If(DataShared.FindLoadedAssembly("FirebirdSql.Data.FirebirdClient"), System.Reflection.Assembly.Load("FirebirdSql.Data.FirebirdClient"))
            Else
                ' Any other major version, such as 6 or 7, reaches this line. The exception
                ' carries no message naming the version that was found.
                Throw New NotSupportedException
            End If

        End Get

    End Property

    ''' <summary>
    ''' Namespace-qualified type name in the same namespace as the assembly name that
    ''' ProviderAssembly loads. CommandClassName returns identical text, so the two must be changed
    ''' together.
    ''' </summary>
    Public ReadOnly Property ProviderCommandClassName() As String Implements IConnectionSettings.ProviderCommandClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbCommand"
        End Get
    End Property

    ''' <summary>
    ''' Fixed string, like the other class-name properties. It does not depend on which driver
    ''' SelectDriver chose or on the Unicode flag.
    ''' </summary>
    Public ReadOnly Property CommandBuilderClassName() As String Implements IConnectionSettings.CommandBuilderClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbCommandBuilder"
        End Get
    End Property

    ''' <summary>
    ''' Fixed connection type name in the same namespace as the other class names; nothing here
    ''' checks that the type exists in the loaded assembly.
    ''' </summary>
    Public ReadOnly Property ConnectionClassName() As String Implements IConnectionSettings.ConnectionClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbConnection"
        End Get
    End Property

    ''' <summary>
    ''' Fixed type name. It keeps the same namespace prefix as ConnectionClassName and the other
    ''' class-name properties.
    ''' </summary>
    Public ReadOnly Property ConnectionStringBuilderClassName() As String Implements IConnectionSettings.ConnectionStringBuilderClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbConnectionStringBuilder"
        End Get
    End Property

    ''' <summary>
    ''' Fixed adapter type name in the shared namespace. Renaming the namespace means editing every
    ''' class-name property in this class.
    ''' </summary>
    Public ReadOnly Property DataAdapterClassName() As String Implements IConnectionSettings.DataAdapterClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbDataAdapter"
        End Get
    End Property

    ''' <summary>
    ''' Fixed parameter type name. The marker used in parameter names comes separately from
    ''' ParameterChar, which does depend on the selected driver.
    ''' </summary>
    Public ReadOnly Property ParameterClassName() As String Implements IConnectionSettings.ParameterClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbParameter"
        End Get
    End Property

    ''' <summary>
    ''' Returns the same text as ProviderCommandClassName.
    ''' </summary>
    Public ReadOnly Property CommandClassName() As String Implements IConnectionSettings.CommandClassName
        Get
            Return "FirebirdSql.Data.FirebirdClient.FbCommand"
        End Get
    End Property

    Public ReadOnly Property ConnectionStringProperties() As String() Implements IConnectionSettings.ConnectionStringProperties
        Get
            ' Dim tokens(17) allocates 18 slots, indexes 0 to 17, because VB gives the upper
            ' bound, not the length. Adding a token means raising the bound; otherwise the new
            ' assignment throws IndexOutOfRangeException. A new array is built on every read, so
            ' callers may change it without affecting later reads.
            Dim tokens(18) As String
            ' The declaration above has upper bound 18, so the array holds 19 slots, indexes 0 to
            ' 18, and every one is filled below. A twentieth token needs the bound raised to 19.
            tokens(0) = "Identifier("
            tokens(1) = "[]"
            tokens(2) = "IdentifierEnd[]"
            ' The same "#" value is stored again at index 18. The array therefore holds
            ' duplicates, and a search by value finds index 3 first.
            tokens(3) = "#"
            tokens(4) = "${"
            tokens(5) = "}"
            tokens(6) = "Rem"
            tokens(7) = "/*"
            tokens(8) = "*/"
            tokens(9) = "--"
            tokens(10) = "CREATE OR ALTER PROCEDURE"
            tokens(11) = "AS"
            tokens(12) = "BEGIN"
            ' Indexes 13 and 15 both hold "END", with "END;" between them at 14. Code that looks
            ' tokens up by value rather than by index cannot tell 13 from 15.
            tokens(13) = "END"
            tokens(14) = "END;"
            tokens(15) = "END"
            tokens(16) = ";;"
            tokens(17) = "SET TERM"
            tokens(18) = "#"

            ' A new array is returned on every read.
            Return tokens
        End Get
    End Property

    Public ReadOnly Property ViewNames() As String() Implements IConnectionSettings.ViewNames
        Get
            ' Built fresh on each read. The array has three entries and nothing here depends on
            ' the selected driver.
            Return New String() {"::", "int64::", "integer::"}
        End Get
    End Property

    Public ReadOnly Property UnicodeOptionValues() As String Implements IConnectionSettings.UnicodeOptionValues
        Get
            ' Fixed text. It does not change with the useUnicode flag that SelectDriver stores.
            Return "Firebird IB / FireBird"
        End Get
    End Property

    Public ReadOnly Property NameCasing() As Brarevia.NetData.ConvertCaseEnum Implements IConnectionSettings.NameCasing
        Get
            ' Always Upper for this class, whichever driver is selected.
            Return Brarevia.NetData.ConvertCaseEnum.Upper
        End Get
    End Property

    Public ReadOnly Property BackupQueries() As String() Implements IConnectionSettings.BackupQueries
        Get
            ' One-element array, rebuilt on every read so callers may change it freely.
            Return New String() {"Firebird IB / FireBird"}
        End Get
    End Property

    Public ReadOnly Property BackupPerTable() As Boolean Implements IConnectionSettings.BackupPerTable
        Get
            ' Fixed False. BackupPipePaths below is also fixed False.
            Return False
        End Get
    End Property

    Public ReadOnly Property BackupPipePaths() As Boolean Implements IConnectionSettings.BackupPipePaths
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CompactQueries() As String() Implements IConnectionSettings.CompactQueries
        Get
            ' One-element array created per read. SupportsCompact returns True alongside it.
            Return New String() {"Firebird Server"}
        End Get
    End Property

    Public ReadOnly Property SupportsSubqueries() As Boolean Implements IConnectionSettings.SupportsSubqueries
        Get
            ' Fixed False for every driver. StandardJoins and StandardUnionAll further down are
            ' fixed True, independently of this flag.
            Return False
        End Get
    End Property

    Public ReadOnly Property DatabaseCreateQuery() As String Implements IConnectionSettings.DatabaseCreateQuery
        Get
            Return "Firebird Server Database"
        End Get
    End Property

    Public ReadOnly Property DatabaseDeleteQuery() As String Implements IConnectionSettings.DatabaseDeleteQuery
        Get
            Return "http://www.firebirdsql.org/"
        End Get
    End Property

    Public ReadOnly Property RestoreQueries() As String() Implements IConnectionSettings.RestoreQueries
        Get
            ' One-element array, created anew on every read.
            Return New String() {"Firebird Server Database"}
        End Get
    End Property

    Public ReadOnly Property RestorePerTable() As Boolean Implements IConnectionSettings.RestorePerTable
        Get
            ' RestorePerTable and RestoreFromDirectory below both return a fixed False.
            Return False
        End Get
    End Property

    Public ReadOnly Property RestoreFromDirectory() As Boolean Implements IConnectionSettings.RestoreFromDirectory
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DatabasesListQuery() As String Implements IConnectionSettings.DatabasesListQuery
        Get
            ' String.Empty rather than Nothing, so concatenation or a Length test works without a
            ' null check. The three properties that follow also return String.Empty.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DatabasesNameColumn() As String Implements IConnectionSettings.DatabasesNameColumn
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DatabasesListExcludes() As String Implements IConnectionSettings.DatabasesListExcludes
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DefaultDatabaseName() As String Implements IConnectionSettings.DefaultDatabaseName
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The setter stores the value as given, including Nothing or an empty string, with no
    ''' validation.
    ''' </summary>
    Public Property DefaultSchemaName() As String Implements IConnectionSettings.DefaultSchemaName
        Get
            ' Returns whatever the setter last stored, which may be Nothing. Before any assignment
            ' it is String.Empty. SupportsSchemas returns False even though this value can be set.
            Return defaultSchemaNameValue
        End Get
        Set(ByVal value As String)

            ' No trimming, case change or copy. The string passed in is kept exactly as given.
            defaultSchemaNameValue = value

        End Set
    End Property

    Public ReadOnly Property DefaultSystemDatabaseName() As String Implements IConnectionSettings.DefaultSystemDatabaseName
        Get
            ' String.Empty. RequiresSystemDatabase below returns False alongside it.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DefaultUserName() As String Implements IConnectionSettings.DefaultUserName
        Get
            ' Fixed default user name, returned whichever driver is selected. DefaultUserPassword
            ' returns String.Empty.
            Return "SYSDBA"
        End Get
    End Property

    ''' <summary>
    ''' SelectDriver matches without regard to case, so this returns the stored entry's spelling,
    ''' not the caller's. Selecting "FIREBIRD" still yields "Firebird" if the entry was registered
    ''' that way.
    ''' </summary>
    Public ReadOnly Property DriverName() As String Implements IConnectionSettings.DriverName
        Get
            ' Same precondition as ProviderName. Until a successful SelectDriver call,
            ' driverIndex is -1 and this indexer throws.
            Return drivers(driverIndex).DriverName()
        End Get
    End Property

    ''' <summary>
    ''' AsReadOnly returns a wrapper over the live list, not a copy. Any driver later added to the
    ''' list shows up through a previously returned collection.
    ''' </summary>
    Public ReadOnly Property AvailableDrivers() As System.Collections.ObjectModel.ReadOnlyCollection(Of Brarevia.NetData.DataDriver) Implements IConnectionSettings.AvailableDrivers
        Get
            ' When the constructor added nothing, the wrapper's Count is 0. That is also the state
            ' in which every SelectDriver call throws.
            Return drivers.AsReadOnly
        End Get
    End Property

    Public ReadOnly Property FileExtension() As String Implements IConnectionSettings.FileExtension
        Get
            ' The extension is given without a leading dot. FileDescription supplies the matching
            ' label.
            Return "fdb"
        End Get
    End Property

    Public ReadOnly Property ForeignKeyCreateQuery() As String Implements IConnectionSettings.ForeignKeyCreateQuery
        Get
            ' The empty literal "" is the same value as the String.Empty used elsewhere in this
            ' class.
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeyCreateColumns() As String Implements IConnectionSettings.ForeignKeyCreateColumns
        Get
            Return "_##################################_"
        End Get
    End Property

    Public ReadOnly Property ForeignKeyOnDeleteCascade() As String Implements IConnectionSettings.ForeignKeyOnDeleteCascade
        Get
            Return "                                    "
        End Get
    End Property

    Public ReadOnly Property ForeignKeyOnDeleteSetNull() As String Implements IConnectionSettings.ForeignKeyOnDeleteSetNull
        Get
            ' This property and the next six all return the same zero-length literal.
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeyOnUpdateCascade() As String Implements IConnectionSettings.ForeignKeyOnUpdateCascade
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeyOnUpdateSetNull() As String Implements IConnectionSettings.ForeignKeyOnUpdateSetNull
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeyCreateReferenceColumns() As String Implements IConnectionSettings.ForeignKeyCreateReferenceColumns
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeyCreateReference() As String Implements IConnectionSettings.ForeignKeyCreateReference
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeyDeleteQuery() As String Implements IConnectionSettings.ForeignKeyDeleteQuery
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeysListQuery() As String Implements IConnectionSettings.ForeignKeysListQuery
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ForeignKeysNameColumn() As String Implements IConnectionSettings.ForeignKeysNameColumn
        Get
            ' Same text as IndexesNameColumn and IndexFieldsIndexColumn below.
            Return "Location="
        End Get
    End Property

    Public ReadOnly Property ForeignKeysReferenceColumn() As String Implements IConnectionSettings.ForeignKeysReferenceColumn
        Get
            ' Same text as IndexesSchemaColumn, IndexFieldsSchemaColumn, ProceduresCatalogColumn,
            ' TablesCatalogColumn and ViewsCatalogColumn.
            Return "User="
        End Get
    End Property

    Public ReadOnly Property ForeignKeysCatalogColumn() As String Implements IConnectionSettings.ForeignKeysCatalogColumn
        Get
            ' String.Empty, unlike the neighbouring ForeignKeys column properties, which return
            ' fixed non-empty text.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property ForeignKeysTableColumn() As String Implements IConnectionSettings.ForeignKeysTableColumn
        Get
            ' Same text as IndexesUniqueColumn, IndexesTableColumn, IndexFieldsTableColumn,
            ' TablesNameColumn and TriggersTableColumn.
            Return "Password="
        End Get
    End Property

    Public ReadOnly Property GroupAddQuery() As String Implements IConnectionSettings.GroupAddQuery
        Get
            Return "JET OLEDB:System database="
        End Get
    End Property

    Public ReadOnly Property GroupDeleteQuery() As String Implements IConnectionSettings.GroupDeleteQuery
        Get
            ' Same text as IndexesPrimaryKeyColumn further down.
            Return "JET OLEDB:Database Password="
        End Get
    End Property

    Public ReadOnly Property GroupsListQuery() As String Implements IConnectionSettings.GroupsListQuery
        Get
            Return "JET OLEDB:Engine Type="
        End Get
    End Property

    Public ReadOnly Property GroupsListExcludes() As String Implements IConnectionSettings.GroupsListExcludes
        Get
            ' String.Empty, like GroupsListExcludes' counterparts DatabasesListExcludes and
            ' UsersListExcludes.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property GroupsNameColumn() As String Implements IConnectionSettings.GroupsNameColumn
        Get
            Return "Data Source="
        End Get
    End Property

    Public ReadOnly Property IndexCreateQuery() As String Implements IConnectionSettings.IndexCreateQuery
        Get
            Return "Initial Catalog="
        End Get
    End Property

    Public ReadOnly Property IndexCreatePrimaryQuery() As String Implements IConnectionSettings.IndexCreatePrimaryQuery
        Get
            Return "Persist Security Info=True;User="
        End Get
    End Property

    Public ReadOnly Property IndexCreateUniqueQuery() As String Implements IConnectionSettings.IndexCreateUniqueQuery
        Get
            Return "OLE DB Services=-1;Password="
        End Get
    End Property

    Public ReadOnly Property IndexDeleteQuery() As String Implements IConnectionSettings.IndexDeleteQuery
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property IndexDeletePrimaryQuery() As String Implements IConnectionSettings.IndexDeletePrimaryQuery
        Get
            ' IndexDeletePrimaryQuery and IndexDeleteUniqueQuery return identical text.
            Return "database="
        End Get
    End Property

    Public ReadOnly Property IndexDeleteUniqueQuery() As String Implements IConnectionSettings.IndexDeleteUniqueQuery
        Get
            Return "database="
        End Get
    End Property

    Public ReadOnly Property IndexesListQuery() As String Implements IConnectionSettings.IndexesListQuery
        Get
            Return "g_server="
        End Get
    End Property

    Public ReadOnly Property IndexesNameColumn() As String Implements IConnectionSettings.IndexesNameColumn
        Get
            Return "Location="
        End Get
    End Property

    Public ReadOnly Property IndexesUniqueColumn() As String Implements IConnectionSettings.IndexesUniqueColumn
        Get
            Return "Password="
        End Get
    End Property

    Public ReadOnly Property IndexesSchemaColumn() As String Implements IConnectionSettings.IndexesSchemaColumn
        Get
            Return "User="
        End Get
    End Property

    Public ReadOnly Property IndexesTableColumn() As String Implements IConnectionSettings.IndexesTableColumn
        Get
            Return "Password="
        End Get
    End Property

    Public ReadOnly Property IndexesPrimaryKeyColumn() As String Implements IConnectionSettings.IndexesPrimaryKeyColumn
        Get
            ' Same text as GroupDeleteQuery.
            Return "JET OLEDB:Database Password="
        End Get
    End Property

    Public ReadOnly Property IndexFieldsListQuery() As String Implements IConnectionSettings.IndexFieldsListQuery
        Get
            Return "User Id="
        End Get
    End Property

    Public ReadOnly Property IndexFieldsNameColumn() As String Implements IConnectionSettings.IndexFieldsNameColumn
        Get
            Return "ServerType="
        End Get
    End Property

    Public ReadOnly Property IndexFieldsIndexColumn() As String Implements IConnectionSettings.IndexFieldsIndexColumn
        Get
            Return "Location="
        End Get
    End Property

    Public ReadOnly Property IndexFieldsOrderColumn() As String Implements IConnectionSettings.IndexFieldsOrderColumn
        Get
            ' Differs from IndexFieldsNameColumn above only by the space inside the key name.
            Return "Server Type="
        End Get
    End Property

    Public ReadOnly Property IndexFieldsSchemaColumn() As String Implements IConnectionSettings.IndexFieldsSchemaColumn
        Get
            Return "User="
        End Get
    End Property

    Public ReadOnly Property IndexFieldsTableColumn() As String Implements IConnectionSettings.IndexFieldsTableColumn
        Get
            Return "Password="
        End Get
    End Property

    ''' <summary>
    ''' Stored and returned unchanged. This class does not check whether the level is usable with
    ''' the selected driver.
    ''' </summary>
    Public Property TransactionIsolation() As System.Data.IsolationLevel Implements IConnectionSettings.TransactionIsolation
        Get
            ' Returns the stored level. Before any assignment it is Unspecified.
            Return transactionIsolationValue
        End Get
        Set(ByVal value As System.Data.IsolationLevel)

            ' Any IsolationLevel is accepted. No range check is made, so even a numeric value cast
            ' to the enum that names no member is stored and returned.
            transactionIsolationValue = value

        End Set
    End Property

    Public Property OSAuthentication() As Boolean Implements IConnectionSettings.OSAuthentication
        Get

            ' SupportsOSAuthentication always returns False in this class. The getter therefore always returns
            ' False and the setter drops whatever value it is given. If SupportsOSAuthentication changes,
            ' osAuthenticationValue starts from its initial False.
            Return If(SupportsOSAuthentication, osAuthenticationValue, False)

        End Get
        Set(ByVal value As Boolean)

            ' Uses the same guard as the getter. While SupportsOSAuthentication is False,
            ' assigning True is ignored without an exception, and reading the property back gives
            ' False.
            If SupportsOSAuthentication Then

                ' Runs only when SupportsOSAuthentication returns True.
                osAuthenticationValue = value

            End If

        End Set
    End Property

    Public ReadOnly Property ParameterChar() As String Implements IConnectionSettings.ParameterChar
        Get

            ' Maps the selected driver's provider name to its parameter marker, or for the two
            ' OleDb-style names to a connection-string provider fragment. Any other name gives an
            ' empty string.
            Select Case ProviderName()

                ' Only this provider name yields a one-character parameter marker. The two cases
                ' below return longer connection-string fragments instead.
                Case "FirebirdSql.Data.FirebirdClient" : Return "@"

                Case "OleDb" : Return "Provider=Microsoft.Jet.OLEDB.4.0"

                Case "System.Data.SqlClient" : Return "Provider=SQLOLEDB"

                Case Else
                    ' Any provider name not listed gives an empty string, so appending the result
                    ' adds nothing.
                    Return String.Empty

            End Select

        End Get
    End Property

    Public ReadOnly Property ExtensionList() As String() Implements IConnectionSettings.ExtensionList
        Get
            ' One-element array, new on every read.
            Return New String() {"Extended Properties="}
        End Get
    End Property

    Public ReadOnly Property ClosingQuote() As String Implements IConnectionSettings.ClosingQuote
        Get
            ' Empty, while QuotePrefix and QuoteSuffix below return a double-quote character; the
            ' two pairs are separate settings.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property OpeningQuote() As String Implements IConnectionSettings.OpeningQuote
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property ColumnRestrictions() As String() Implements IConnectionSettings.ColumnRestrictions
        Get
            ' ColumnRestrictions, SchemaRestrictions and ProcedureRestrictions return the same
            ' single entry, each in a separate array.
            Return New String() {"Server="}
        End Get
    End Property

    Public ReadOnly Property SupportsCompact() As Boolean Implements IConnectionSettings.SupportsCompact
        Get
            ' True, while SupportsSubqueries is False; the two flags are independent of each
            ' other.
            Return True
        End Get
    End Property

    Public ReadOnly Property SchemaRestrictions() As String() Implements IConnectionSettings.SchemaRestrictions
        Get
            Return New String() {"Server="}
        End Get
    End Property

    Public ReadOnly Property ProcedureRestrictions() As String() Implements IConnectionSettings.ProcedureRestrictions
        Get
            Return New String() {"Server="}
        End Get
    End Property

    Public ReadOnly Property DataTypeNames() As String() Implements IConnectionSettings.DataTypeNames
        Get
            ' One-element array created per read.
            Return New String() {"ServerName="}
        End Get
    End Property

    Public ReadOnly Property ErrorSuffix() As String Implements IConnectionSettings.ErrorSuffix
        Get
            ' ErrorSuffix and ErrorPrefix both return String.Empty, so wrapping a message with
            ' them leaves it unchanged.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property ErrorPrefix() As String Implements IConnectionSettings.ErrorPrefix
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property KeywordNames() As String() Implements IConnectionSettings.KeywordNames
        Get
            ' KeywordNames, AggregateNames and OperatorNames return arrays with the same single
            ' value.
            Return New String() {"Trusted_Connection="}
        End Get
    End Property

    Public ReadOnly Property AggregateNames() As String() Implements IConnectionSettings.AggregateNames
        Get
            Return New String() {"Trusted_Connection="}
        End Get
    End Property

    Public ReadOnly Property OperatorNames() As String() Implements IConnectionSettings.OperatorNames
        Get
            Return New String() {"Trusted_Connection="}
        End Get
    End Property

    Public ReadOnly Property ProcedureCreateQuery() As String Implements IConnectionSettings.ProcedureCreateQuery
        Get
            ' Padded with spaces on both sides, so joining A, this value and B gives "A = B"
            ' without extra separators.
            Return " = "
        End Get
    End Property

    Public ReadOnly Property ProcedureCreateParameters() As String Implements IConnectionSettings.ProcedureCreateParameters
        Get
            ' Padded like ProcedureCreateQuery. FieldAddBooleanType returns the same text.
            Return " LIKE "
        End Get
    End Property

    Public ReadOnly Property ProcedureCreateBody() As String Implements IConnectionSettings.ProcedureCreateBody
        Get
            ' Same text as ViewCreateBody. It has a leading space only.
            Return " IS NULL"
        End Get
    End Property

    Public ReadOnly Property ProcedureDeleteQuery() As String Implements IConnectionSettings.ProcedureDeleteQuery
        Get
            ' A leading space and no trailing one, like ProcedureCreateBody.
            Return " IS NOT NULL"
        End Get
    End Property

    Public ReadOnly Property ProceduresListQuery() As String Implements IConnectionSettings.ProceduresListQuery
        Get
            ' A run of leading spaces comes before the keyword, and a single space follows it.
            Return "                                    PROCEDURE "
        End Get
    End Property

    Public ReadOnly Property ProceduresNameColumn() As String Implements IConnectionSettings.ProceduresNameColumn
        Get
            Return "                                    /*RESULT TABLE NAME*/"
        End Get
    End Property

    Public ReadOnly Property ProceduresCatalogColumn() As String Implements IConnectionSettings.ProceduresCatalogColumn
        Get
            Return "User="
        End Get
    End Property

    Public ReadOnly Property ProviderName() As String Implements IConnectionSettings.ProviderName
        Get
            ' Indexes the list with driverIndex as it stands, so SelectDriver must have
            ' succeeded first. With driverIndex at -1 the List indexer throws
            ' ArgumentOutOfRangeException. ParameterChar, IsPooled, UserAddQueries, UserDeleteQueries,
            ' UserPasswordChangeQueries, UsersListQuery and ClientVersion all read this property, so the same
            ' precondition holds for each of them.
            Return drivers.Item(driverIndex).ProviderName()
        End Get
    End Property

    Public ReadOnly Property ProviderType() As Brarevia.NetData.ProviderTypeEnum Implements IConnectionSettings.ProviderType
        Get
            ' Fixed Firebird for whatever driver is selected. IsMsAccess compares against this
            ' value.
            Return Brarevia.NetData.ProviderTypeEnum.Firebird
        End Get
    End Property

    Public ReadOnly Property QuotePrefix() As String Implements IConnectionSettings.QuotePrefix
        Get
            ' The four-quote literal is one double-quote character. QuoteSuffix is the same, so a
            ' name is wrapped as "NAME" with one quote on each side.
            Return """"
        End Get
    End Property

    Public ReadOnly Property QuoteSuffix() As String Implements IConnectionSettings.QuoteSuffix
        Get
            ' Same single double-quote character as QuotePrefix, so the opening and closing quote
            ' are identical.
            Return """"
        End Get
    End Property

    ''' <summary>
    ''' Compares sourceType against each looked-up key in order, and the first match wins. An
    ''' unmatched type returns an empty array, not Nothing. The returned arrays have different
    ''' lengths, from 10 up to 22 entries, and several contain Nothing elements. Callers must not
    ''' assume a fixed length and must skip null entries.
    ''' </summary>
    Public ReadOnly Property SplitLines(ByVal sourceType As String) As String() Implements IConnectionSettings.SplitLines
        Get

            ' Select Case evaluates each Case expression in order until one equals sourceType. A
            ' match on a late case therefore first performs a lookup for every earlier key.
            Select Case sourceType
                Case StringTable.ReadPackedString(12467)
                    ' This list has 20 entries, and the twelfth is Nothing. The same lookup index
                    ' can appear more than once in a list, so duplicate strings are expected in
                    ' the result.
                    Return New String() {StringTable.ReadPackedString(12755), StringTable.ReadPackedString(12872), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(13004), StringTable.ReadPackedString(13160),
                                         StringTable.ReadPackedString(13261), StringTable.ReadPackedString(13360), StringTable.ReadPackedString(13427), StringTable.ReadPackedString(13571), StringTable.ReadPackedString(13622),
                                         StringTable.ReadPackedString(13661), Nothing, StringTable.ReadPackedString(13690), StringTable.ReadPackedString(13705), StringTable.ReadPackedString(13770),
                                         StringTable.ReadPackedString(13815), StringTable.ReadPackedString(13834), StringTable.ReadPackedString(13899), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(13944)}
                ' 12 entries, none Nothing. Every list here includes lookups 12997 and 13690, and
                ' each ends its non-Nothing entries with 13944.
                Case StringTable.ReadPackedString(12500)
                    Return New String() {StringTable.ReadPackedString(13959), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(14084), StringTable.ReadPackedString(14195), StringTable.ReadPackedString(14296),
                                         StringTable.ReadPackedString(14454), StringTable.ReadPackedString(14495), StringTable.ReadPackedString(13690), StringTable.ReadPackedString(14526), StringTable.ReadPackedString(14593),
                                         StringTable.ReadPackedString(13815), StringTable.ReadPackedString(13944)}
                ' 10 entries, none Nothing. The list below shares its first three lookups but
                ' differs from the fourth onward.
                Case StringTable.ReadPackedString(12535)
                    Return New String() {StringTable.ReadPackedString(14640), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(14778), StringTable.ReadPackedString(14899), StringTable.ReadPackedString(13661),
                                         StringTable.ReadPackedString(13690), StringTable.ReadPackedString(15033), StringTable.ReadPackedString(15096), StringTable.ReadPackedString(15139), StringTable.ReadPackedString(13944)}
                Case StringTable.ReadPackedString(12568)
                    ' Ten entries, with Nothing in the seventh slot. This differs from the
                    ' otherwise similar list above, which has no null entry.
                    Return New String() {StringTable.ReadPackedString(14640), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(14778), StringTable.ReadPackedString(15156), StringTable.ReadPackedString(15033),
                                         StringTable.ReadPackedString(13690), Nothing, StringTable.ReadPackedString(15096), StringTable.ReadPackedString(15139), StringTable.ReadPackedString(13944)}
                ' 20 entries, none Nothing. Lookup 13815 appears twice, as in the first list.
                Case StringTable.ReadPackedString(12601)
                    Return New String() {StringTable.ReadPackedString(15386), StringTable.ReadPackedString(12872), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(15505), StringTable.ReadPackedString(15653),
                                         StringTable.ReadPackedString(15758), StringTable.ReadPackedString(15859), StringTable.ReadPackedString(15928), StringTable.ReadPackedString(16170), StringTable.ReadPackedString(16225),
                                         StringTable.ReadPackedString(16278), StringTable.ReadPackedString(13661), StringTable.ReadPackedString(13690), StringTable.ReadPackedString(13705), StringTable.ReadPackedString(13770),
                                         StringTable.ReadPackedString(13815), StringTable.ReadPackedString(16317), StringTable.ReadPackedString(16382), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(13944)}
                ' 18 entries, none Nothing, with lookup 13815 twice. The next three lists begin
                ' with the same four lookups as this one.
                Case StringTable.ReadPackedString(12636)
                    Return New String() {StringTable.ReadPackedString(16427), StringTable.ReadPackedString(16548), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(16669), StringTable.ReadPackedString(16774),
                                         StringTable.ReadPackedString(16879), StringTable.ReadPackedString(17063), StringTable.ReadPackedString(17128), StringTable.ReadPackedString(17209), StringTable.ReadPackedString(13661),
                                         StringTable.ReadPackedString(13690), StringTable.ReadPackedString(17260), StringTable.ReadPackedString(17325), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(17370),
                                         StringTable.ReadPackedString(17435), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(13944)}
                ' 21 entries, none Nothing. Lookup 15139 appears twice.
                Case StringTable.ReadPackedString(12655)
                    Return New String() {StringTable.ReadPackedString(16427), StringTable.ReadPackedString(16548), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(16669), StringTable.ReadPackedString(16774),
                                         StringTable.ReadPackedString(17480), StringTable.ReadPackedString(17662), StringTable.ReadPackedString(17749), StringTable.ReadPackedString(17862), StringTable.ReadPackedString(17933),
                                         StringTable.ReadPackedString(17974), StringTable.ReadPackedString(17999), StringTable.ReadPackedString(18012), StringTable.ReadPackedString(13690), StringTable.ReadPackedString(18039),
                                         StringTable.ReadPackedString(18102), StringTable.ReadPackedString(15139), StringTable.ReadPackedString(18145), StringTable.ReadPackedString(18208), StringTable.ReadPackedString(15139),
                                         StringTable.ReadPackedString(13944)}
                ' 19 entries, none Nothing, with lookup 13815 twice.
                Case StringTable.ReadPackedString(12680)
                    Return New String() {StringTable.ReadPackedString(16427), StringTable.ReadPackedString(16548), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(16669), StringTable.ReadPackedString(17480),
                                         StringTable.ReadPackedString(17662), StringTable.ReadPackedString(18251), StringTable.ReadPackedString(17933), StringTable.ReadPackedString(17974), StringTable.ReadPackedString(18366),
                                         StringTable.ReadPackedString(18381), StringTable.ReadPackedString(13690), StringTable.ReadPackedString(17260), StringTable.ReadPackedString(17325), StringTable.ReadPackedString(13815),
                                         StringTable.ReadPackedString(17370), StringTable.ReadPackedString(17435), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(13944)}
                Case StringTable.ReadPackedString(12703)
                    ' 22 entries, ending with Nothing.
                    Return New String() {StringTable.ReadPackedString(16427), StringTable.ReadPackedString(16548), StringTable.ReadPackedString(12997), StringTable.ReadPackedString(16669), StringTable.ReadPackedString(17480),
                                         StringTable.ReadPackedString(17662), StringTable.ReadPackedString(18412), StringTable.ReadPackedString(18527), StringTable.ReadPackedString(18622), StringTable.ReadPackedString(18693),
                                         StringTable.ReadPackedString(18736), StringTable.ReadPackedString(18366), StringTable.ReadPackedString(18381), StringTable.ReadPackedString(13690), StringTable.ReadPackedString(17260),
                                         StringTable.ReadPackedString(17325), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(17370), StringTable.ReadPackedString(17435), StringTable.ReadPackedString(13815),
                                         StringTable.ReadPackedString(13944), Nothing}
                Case StringTable.ReadPackedString(12732)
                    ' 22 entries, ending with Nothing.
                    Return New String() {StringTable.ReadPackedString(16427), StringTable.ReadPackedString(16548), StringTable.ReadPackedString(18763), StringTable.ReadPackedString(18816), StringTable.ReadPackedString(12997),
                                         StringTable.ReadPackedString(16669), StringTable.ReadPackedString(17480), StringTable.ReadPackedString(17662), StringTable.ReadPackedString(18865), StringTable.ReadPackedString(18918),
                                         StringTable.ReadPackedString(18989), StringTable.ReadPackedString(18366), StringTable.ReadPackedString(19066), StringTable.ReadPackedString(13690), StringTable.ReadPackedString(17260),
                                         StringTable.ReadPackedString(17325), StringTable.ReadPackedString(13815), StringTable.ReadPackedString(17370), StringTable.ReadPackedString(17435), StringTable.ReadPackedString(13815),
                                         StringTable.ReadPackedString(13944), Nothing}
                ' An unknown source type yields an empty array, so callers can loop over the
                ' result without a null check.
                Case Else
                    Return New String() {}
            End Select

        End Get
    End Property


    ''' <summary>
    ''' Always an empty array, whatever sourceType is passed.
    ''' </summary>
    Public ReadOnly Property RequiredAssemblies(ByVal sourceType As String) As String() Implements IConnectionSettings.RequiredAssemblies
        Get
            ' Returns a new zero-length array. sourceType is never read.
            Return New String() {}
        End Get
    End Property

    Public ReadOnly Property SupportsStoredProcedures() As Boolean Implements IConnectionSettings.SupportsStoredProcedures
        Get
            ' Fixed True, while TableDeleteQueries and LogKeywords supply the procedure-related
            ' text.
            Return True
        End Get
    End Property

    Public ReadOnly Property RequiresDatabaseName() As Boolean Implements IConnectionSettings.RequiresDatabaseName
        Get
            ' RequiresDatabaseName and RequiresServer are both True, while RequiresSystemDatabase
            ' is False.
            Return True
        End Get
    End Property

    Public ReadOnly Property RequiresServer() As Boolean Implements IConnectionSettings.RequiresServer
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property RequiresSystemDatabase() As Boolean Implements IConnectionSettings.RequiresSystemDatabase
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SqlAbs() As String Implements IConnectionSettings.SqlAbs
        Get
            ' Template with placeholder $exp0. Putting PRICE in place of $exp0 gives ABS(PRICE).
            Return "ABS($exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlCastOther() As String Implements IConnectionSettings.SqlCastOther
        Get
            ' Same $exp0 placeholder. With NOTES in its place the text reads CAST(NOTES AS BLOB).
            Return "CAST($exp0 AS BLOB)"
        End Get
    End Property

    Public ReadOnly Property SqlCastBoolean() As String Implements IConnectionSettings.SqlCastBoolean
        Get
            ' SqlCastBoolean and SqlCastShort return identical text, and the type matches
            ' DBH_CreateBooleanColumn's SMALLINT.
            Return "CAST($exp0 AS SMALLINT)"
        End Get
    End Property

    Public ReadOnly Property SqlCastDate() As String Implements IConnectionSettings.SqlCastDate
        Get
            ' Dates are cast to TIMESTAMP, the type DBH_CreateDateColumn uses.
            Return "CAST($exp0 AS TIMESTAMP)"
        End Get
    End Property

    Public ReadOnly Property SqlCastDecimal() As String Implements IConnectionSettings.SqlCastDecimal
        Get
            ' Precision 18 and scale 4 match DBH_CreateDecimalColumn, so a cast value keeps four
            ' decimal places.
            Return "CAST($exp0 AS DECIMAL(18,4))"
        End Get
    End Property

    Public ReadOnly Property SqlCastDouble() As String Implements IConnectionSettings.SqlCastDouble
        Get
            ' Same type as DBH_CreateDoubleColumn.
            Return "CAST($exp0 AS DOUBLE PRECISION)"
        End Get
    End Property

    Public ReadOnly Property SqlCastGuid() As String Implements IConnectionSettings.SqlCastGuid
        Get
            ' 38 characters is the length of a Guid written with braces and hyphens, and it
            ' matches DBH_CreateGuidColumn.
            Return "CAST($exp0 AS CHAR(38))"
        End Get
    End Property

    Public ReadOnly Property SqlCastInteger() As String Implements IConnectionSettings.SqlCastInteger
        Get
            ' INTEGER, the base type of DBH_CreateIntegerColumn.
            Return "CAST($exp0 AS INTEGER)"
        End Get
    End Property

    Public ReadOnly Property SqlCastLong() As String Implements IConnectionSettings.SqlCastLong
        Get
            ' BIGINT, the base type of DBH_CreateLongColumn.
            Return "CAST($exp0 AS BIGINT)"
        End Get
    End Property

    Public ReadOnly Property SqlCastShort() As String Implements IConnectionSettings.SqlCastShort
        Get
            Return "CAST($exp0 AS SMALLINT)"
        End Get
    End Property

    Public ReadOnly Property SqlCastSingle() As String Implements IConnectionSettings.SqlCastSingle
        Get
            ' FLOAT, the same type as DBH_CreateSingleColumn.
            Return "CAST($exp0 AS FLOAT)"
        End Get
    End Property

    Public ReadOnly Property SqlCastText() As String Implements IConnectionSettings.SqlCastText
        Get
            ' Fixed length 8000, while DBH_CreateTextColumn takes its length from a [Length]
            ' placeholder.
            Return "CAST($exp0 AS VARCHAR(8000))"
        End Get
    End Property

    Public ReadOnly Property SqlCastTime() As String Implements IConnectionSettings.SqlCastTime
        Get
            Return "CAST($exp0 AS TIME)"
        End Get
    End Property

    Public ReadOnly Property SqlConcatenate2() As String Implements IConnectionSettings.SqlConcatenate2
        Get
            ' With A for $exp0 and B for $exp1 this reads A || B. Three operands use
            ' SqlConcatenate3 instead.
            Return "$exp0 || $exp1"
        End Get
    End Property

    Public ReadOnly Property SqlConcatenate3() As String Implements IConnectionSettings.SqlConcatenate3
        Get
            ' Three placeholders in order, so A, B and C give A || B || C.
            Return "$exp0 || $exp1 || $exp2"
        End Get
    End Property

    Public ReadOnly Property SqlDay() As String Implements IConnectionSettings.SqlDay
        Get
            ' SqlHour, SqlMinute, SqlMonth, SqlSecond, SqlWeek and SqlYear follow this EXTRACT
            ' pattern with a different field name.
            Return "EXTRACT(DAY FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property TextEscapeChars() As String Implements IConnectionSettings.TextEscapeChars
        Get
            ' TextEscapeChars and EscapedTextPrefix are both String.Empty.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property EscapedTextPrefix() As String Implements IConnectionSettings.EscapedTextPrefix
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property SqlHour() As String Implements IConnectionSettings.SqlHour
        Get
            Return "EXTRACT(HOUR FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property AutoIncrementExistQuery() As String Implements IConnectionSettings.AutoIncrementExistQuery
        Get
            Return "NUMERIC"
        End Get
    End Property

    Public ReadOnly Property AutoIncrementDropQuery() As String Implements IConnectionSettings.AutoIncrementDropQuery
        Get
            Return "COUNTER GENERATED ALWAYS AS IDENTITY"
        End Get
    End Property

    Public ReadOnly Property SqlIfNull() As String Implements IConnectionSettings.SqlIfNull
        Get
            ' With QTY for $exp0 and 0 for $exp1 this reads COALESCE(QTY, 0), which yields 0
            ' whenever QTY is null.
            Return "COALESCE($exp0, $exp1)"
        End Get
    End Property

    Public ReadOnly Property SqlIif() As String Implements IConnectionSettings.SqlIif
        Get
            ' The condition comes first, then the true and false values. For example, QTY > 0, 1
            ' and 0 give IIF(QTY > 0, 1, 0).
            Return "IIF($exp0, $exp1, $exp2)"
        End Get
    End Property

    Public ReadOnly Property SqlInstr() As String Implements IConnectionSettings.SqlInstr
        Get
            ' The placeholders appear in reverse order. With NAME for $exp0 and 'x' for $exp1 the
            ' text is POSITION('x' IN NAME), so the second argument is searched for within the
            ' first.
            Return "POSITION($exp1 IN $exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlLcase() As String Implements IConnectionSettings.SqlLcase
        Get
            ' LOWER here pairs with UPPER in SqlUcase.
            Return "LOWER($exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlLeft() As String Implements IConnectionSettings.SqlLeft
        Get
            ' $exp0 is the string and $exp1 the count, so NAME and 3 give LEFT(NAME, 3). SqlRight
            ' uses the same argument order.
            Return "LEFT($exp0, $exp1)"
        End Get
    End Property

    Public ReadOnly Property SqlLen() As String Implements IConnectionSettings.SqlLen
        Get
            ' CHAR_LENGTH counts characters rather than bytes.
            Return "CHAR_LENGTH($exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlMid() As String Implements IConnectionSettings.SqlMid
        Get
            ' $exp1 is the start position and $exp2 the length. NAME, 2 and 3 give SUBSTRING(NAME
            ' FROM 2 FOR 3), three characters starting at the second.
            Return "SUBSTRING($exp0 FROM $exp1 FOR $exp2)"
        End Get
    End Property

    Public ReadOnly Property SqlMinute() As String Implements IConnectionSettings.SqlMinute
        Get
            Return "EXTRACT(MINUTE FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlMonth() As String Implements IConnectionSettings.SqlMonth
        Get
            Return "EXTRACT(MONTH FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property NoLockSuffix() As String Implements IConnectionSettings.NoLockSuffix
        Get
            ' Empty, so appending it to a query leaves the text unchanged.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property SqlReplace() As String Implements IConnectionSettings.SqlReplace
        Get
            ' Inside $exp0, every occurrence of $exp1 is replaced with $exp2. The argument order
            ' matches SqlMid's string-first order.
            Return "REPLACE($exp0, $exp1, $exp2)"
        End Get
    End Property

    Public ReadOnly Property SqlRight() As String Implements IConnectionSettings.SqlRight
        Get
            Return "RIGHT($exp0, $exp1)"
        End Get
    End Property

    Public ReadOnly Property SqlSecond() As String Implements IConnectionSettings.SqlSecond
        Get
            Return "EXTRACT(SECOND FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property ServerDateTimeExpression() As String Implements IConnectionSettings.ServerDateTimeExpression
        Get
            Return "logged out"
        End Get
    End Property

    Public ReadOnly Property FieldAddBinaryType() As String Implements IConnectionSettings.FieldAddBinaryType
        Get
            Return " NOT "
        End Get
    End Property

    Public ReadOnly Property FieldAddBooleanType() As String Implements IConnectionSettings.FieldAddBooleanType
        Get
            Return " LIKE "
        End Get
    End Property

    Public ReadOnly Property FieldAddDateType() As String Implements IConnectionSettings.FieldAddDateType
        Get
            Return "DROP TABLE "
        End Get
    End Property

    Public ReadOnly Property FieldAddDecimalType() As String Implements IConnectionSettings.FieldAddDecimalType
        Get
            Return "ALTER TABLE "
        End Get
    End Property

    Public ReadOnly Property FieldAddDoubleType() As String Implements IConnectionSettings.FieldAddDoubleType
        Get
            Return "RECORDS_AFFECTED"
        End Get
    End Property

    Public ReadOnly Property FieldAddGuidType() As String Implements IConnectionSettings.FieldAddGuidType
        Get
            ' FieldAddGuidType and FieldAddIntegerType return the same padded text.
            Return " ADD "
        End Get
    End Property

    Public ReadOnly Property FieldAddIntegerType() As String Implements IConnectionSettings.FieldAddIntegerType
        Get
            Return " ADD "
        End Get
    End Property

    Public ReadOnly Property FieldAddLongType() As String Implements IConnectionSettings.FieldAddLongType
        Get
            Return " MODIFY "
        End Get
    End Property

    Public ReadOnly Property FieldAddMemoType() As String Implements IConnectionSettings.FieldAddMemoType
        Get
            Return " ALTER COLUMN"
        End Get
    End Property

    Public ReadOnly Property FieldAddAfterQuery() As String Implements IConnectionSettings.FieldAddAfterQuery
        Get
            Return " ALTER "
        End Get
    End Property

    Public ReadOnly Property FieldAddBeforeQuery() As String Implements IConnectionSettings.FieldAddBeforeQuery
        Get
            ' The only FieldAdd property that returns String.Empty.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property FieldAddShortType() As String Implements IConnectionSettings.FieldAddShortType
        Get
            Return " AS SELECT * FROM "
        End Get
    End Property

    Public ReadOnly Property FieldAddSingleType() As String Implements IConnectionSettings.FieldAddSingleType
        Get
            ' A trailing space follows the comma, so joined items read "A, B".
            Return ", "
        End Get
    End Property

    Public ReadOnly Property FieldAddTextType() As String Implements IConnectionSettings.FieldAddTextType
        Get
            ' Two trailing spaces, while FieldAddTimeType below has one. The two values are not
            ' interchangeable.
            Return " =  "
        End Get
    End Property

    Public ReadOnly Property FieldAddTimeType() As String Implements IConnectionSettings.FieldAddTimeType
        Get
            Return " = "
        End Get
    End Property

    Public ReadOnly Property SqlUcase() As String Implements IConnectionSettings.SqlUcase
        Get
            Return "UPPER($exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlWeek() As String Implements IConnectionSettings.SqlWeek
        Get
            ' Same EXTRACT pattern as SqlDay, with WEEK as the field.
            Return "EXTRACT(WEEK FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlYear() As String Implements IConnectionSettings.SqlYear
        Get
            Return "EXTRACT(YEAR FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property StandardJoins() As Boolean Implements IConnectionSettings.StandardJoins
        Get
            ' StandardJoins, StandardUnionAll, SupportsAsyncFetch and SupportsAuthentication are
            ' all fixed True.
            Return True
        End Get
    End Property

    Public ReadOnly Property StandardUnionAll() As Boolean Implements IConnectionSettings.StandardUnionAll
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsAsyncFetch() As Boolean Implements IConnectionSettings.SupportsAsyncFetch
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsAuthentication() As Boolean Implements IConnectionSettings.SupportsAuthentication
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' True only when the selected driver's provider name is exactly the Firebird client. Every other
    ''' provider, including an unrecognised one, gives False.
    ''' </summary>
    Public ReadOnly Property IsPooled() As Boolean Implements IConnectionSettings.IsPooled
        Get
            Select Case ProviderName()
                Case "FirebirdSql.Data.FirebirdClient" : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property SupportsOSAuthentication() As Boolean Implements IConnectionSettings.SupportsOSAuthentication
        Get
            ' Fixed False. OSAuthentication uses this as the guard for both its getter and its
            ' setter.
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsSchemas() As Boolean Implements IConnectionSettings.SupportsSchemas
        Get
            ' False even though DefaultSchemaName can still be set and read back.
            Return False
        End Get
    End Property

    Public ReadOnly Property TableAliasPrefix() As String Implements IConnectionSettings.TableAliasPrefix
        Get
            ' Padded on both sides, so ORDERS, this value and O join to "ORDERS AS O".
            Return " AS "
        End Get
    End Property

    Public ReadOnly Property LogKeywords() As String() Implements IConnectionSettings.LogKeywords
        Get
            ' Two entries in a new array on every read.
            Return New String() {"DROP PROCEDURE", "exec sysproc.sqlproc("}
        End Get
    End Property

    Public ReadOnly Property TableDeleteQueries() As String() Implements IConnectionSettings.TableDeleteQueries
        Get
            ' Two entries, the first being the same text as index 10 of
            ' ConnectionStringProperties.
            Return New String() {"CREATE OR ALTER PROCEDURE", "CREATE PROCEDURE"}
        End Get
    End Property

    ''' <summary>
    ''' Builds the procedure lookup by inserting the upper-cased name into a fixed template.
    ''' Example: procedureName "getData" with an empty databasePath gives SELECT * FROM
    ''' SQLPROC('SELECT * FROM SHOW PROCEDURES GETDATA'). A Nothing procedureName throws at ToUpper.
    ''' </summary>
    Public ReadOnly Property FormattedValue(ByVal procedureName As String, ByVal databasePath As String) As String Implements IConnectionSettings.FormattedValue
        Get

            ' String.ToUpper uses the current culture, so "orders" becomes "ORDERS". The quoted
            ' argument stays open until the closing text is appended below.
            Dim query As String = "SELECT * FROM SQLPROC('SELECT * FROM SHOW PROCEDURES " & procedureName.ToUpper()

            ' A Nothing or empty databasePath adds no IN clause. Otherwise the path is upper-cased
            ' and appended inside the quoted text. For example, "c:\db" adds " IN C:\DB".
            If (Not String.IsNullOrEmpty(databasePath)) Then

                query = query & " IN " & databasePath.ToUpper()

            End If
            ' Appended on both paths, so the quoted argument and the SQLPROC call are closed
            ' whether or not an IN clause was added.
            query = query & "')"

            Return query

        End Get
    End Property

    Public ReadOnly Property FieldAddQueries() As String() Implements IConnectionSettings.FieldAddQueries
        Get
            ' One-element array whose value is the same phrase FormattedValue embeds in its query.
            Return New String() {"SHOW PROCEDURES"}
        End Get
    End Property

    Public ReadOnly Property FieldDeleteQueries() As String() Implements IConnectionSettings.FieldDeleteQueries
        Get
            ' One-element array, new each read.
            Return New String() {"Table_Type = 'TABLE' OR Table_Type = 'VIEW'"}
        End Get
    End Property

    Public ReadOnly Property InsertSelectQuery() As String Implements IConnectionSettings.InsertSelectQuery
        Get
            ' Looks up the trigger named C_PUBLIC, which is the name InsertSelectWhere creates. The
            ' two strings must keep the same trigger name.
            Return "select * from rdb$triggers where rdb$trigger_name='C_PUBLIC'"
        End Get
    End Property

    Public ReadOnly Property InsertSelectWhere() As String Implements IConnectionSettings.InsertSelectWhere
        Get
            ' Each doubled quote inside this VB literal reaches the SQL as a single double-quote.
            ' For example, ""SYSTEM"" becomes "SYSTEM". The trigger name c_public matches the name
            ' InsertSelectQuery searches for.
            Return "create trigger c_public on secsys.v$transaction for connect as begin if (not context('""SYSTEM""','""E_PUBLIC""') is null) then begin exception c_public set context('""SYSTEM""','""C_PUBLIC""', 'SI'); end end"
        End Get
    End Property

    Public ReadOnly Property TableRenameQuery() As String Implements IConnectionSettings.TableRenameQuery
        Get
            ' TableRenameQuery and TableRenameSequenceQuery are both String.Empty.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property TableRenameSequenceQuery() As String Implements IConnectionSettings.TableRenameSequenceQuery
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property TablesListQuery() As String Implements IConnectionSettings.TablesListQuery
        Get
            Return "key_generator"
        End Get
    End Property

    Public ReadOnly Property TablesCatalogColumn() As String Implements IConnectionSettings.TablesCatalogColumn
        Get
            ' Same text as the other catalog-column properties.
            Return "User="
        End Get
    End Property

    Public ReadOnly Property TablesNameColumn() As String Implements IConnectionSettings.TablesNameColumn
        Get
            Return "Password="
        End Get
    End Property

    Public ReadOnly Property TriggerCreateQuery() As String Implements IConnectionSettings.TriggerCreateQuery
        Get
            Return "DB2 database connection"
        End Get
    End Property

    Public ReadOnly Property TriggerAfterText() As String Implements IConnectionSettings.TriggerAfterText
        Get
            Return "DB2 Database path"
        End Get
    End Property

    Public ReadOnly Property TriggerBeforeText() As String Implements IConnectionSettings.TriggerBeforeText
        Get
            Return "path\database.ext"
        End Get
    End Property

    Public ReadOnly Property TriggerEventSeparator() As String Implements IConnectionSettings.TriggerEventSeparator
        Get
            Return "DB2 database password"
        End Get
    End Property

    Public ReadOnly Property TriggerInsteadOfText() As String Implements IConnectionSettings.TriggerInsteadOfText
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property TriggerProcedureText() As String Implements IConnectionSettings.TriggerProcedureText
        Get
            Return "DB2 server"
        End Get
    End Property

    Public ReadOnly Property TriggerDeleteQuery() As String Implements IConnectionSettings.TriggerDeleteQuery
        Get
            Return "Extended dynamic information"
        End Get
    End Property

    Public ReadOnly Property TriggersListQuery() As String Implements IConnectionSettings.TriggersListQuery
        Get
            Return "Index=;OmitIDNTYPEMaps=;"
        End Get
    End Property

    Public ReadOnly Property TriggersCatalogColumn() As String Implements IConnectionSettings.TriggersCatalogColumn
        Get
            ' String.Empty, unlike the other Triggers column properties.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property TriggersTableColumn() As String Implements IConnectionSettings.TriggersTableColumn
        Get
            Return "Password="
        End Get
    End Property

    Public ReadOnly Property TriggersNameColumn() As String Implements IConnectionSettings.TriggersNameColumn
        Get
            ' The parenthesis opened here is not closed within the literal itself.
            Return " IN ("
        End Get
    End Property

    ''' <summary>
    ''' Reflects the flag from the last successful SelectDriver call. It is False until such
    ''' a call is made.
    ''' </summary>
    Public ReadOnly Property UseUnicode() As Boolean Implements IConnectionSettings.UseUnicode
        Get
            Return unicodeEnabled
        End Get
    End Property

    Public ReadOnly Property UnicodeTextPrefix() As String Implements IConnectionSettings.UnicodeTextPrefix
        Get
            ' UnicodeTextPrefix is empty even when UseUnicode is True; the two are separate
            ' values.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DefaultUserPassword() As String Implements IConnectionSettings.DefaultUserPassword
        Get
            ' String.Empty, pairing with the fixed DefaultUserName above.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property UserAddToGroupQueries() As String() Implements IConnectionSettings.UserAddToGroupQueries
        Get
            ' UserAddToGroupQueries and UserDeleteFromGroupQueries do not read ProviderName, so
            ' they work with no driver selected.
            Return New String() {"SUBSTRING"}
        End Get
    End Property

    Public ReadOnly Property UserAddQueries() As String() Implements IConnectionSettings.UserAddQueries
        Get
            ' Returns an empty array, not Nothing, for providers other than "OleDb". Callers can
            ' therefore iterate the result without a null check.
            Select Case ProviderName()
                ' Only the provider name "OleDb" gets a one-element array.
                Case "OleDb" : Return New String() {"Mid"}
                Case Else : Return New String() {}
            End Select
        End Get
    End Property

    Public ReadOnly Property UserDeleteFromGroupQueries() As String() Implements IConnectionSettings.UserDeleteFromGroupQueries
        Get
            Return New String() {"Chr"}
        End Get
    End Property

    Public ReadOnly Property UserDeleteQueries() As String() Implements IConnectionSettings.UserDeleteQueries
        Get
            ' Like UserAddQueries, this returns an empty array for providers other than "OleDb".
            Select Case ProviderName()
                ' Only "OleDb" gets an entry here.
                Case "OleDb" : Return New String() {"Format"}
                Case Else : Return New String() {}
            End Select
        End Get
    End Property

    Public ReadOnly Property UserPasswordChangeQueries() As String() Implements IConnectionSettings.UserPasswordChangeQueries
        Get
            ' Like UserAddQueries, this returns an empty array for providers other than "OleDb".
            Select Case ProviderName()
                ' Only "OleDb" gets an entry, in a new one-element array.
                Case "OleDb" : Return New String() {"CreateDir"}
                Case Else : Return New String() {}
            End Select
        End Get
    End Property

    Public ReadOnly Property UserPasswordChangeDefault() As String Implements IConnectionSettings.UserPasswordChangeDefault
        Get
            ' UserPasswordChangeDefault and UsersListExcludes are both String.Empty.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property UsersListExcludes() As String Implements IConnectionSettings.UsersListExcludes
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property GroupUsersListQuery() As String Implements IConnectionSettings.GroupUsersListQuery
        Get
            Return "DB2 directory path"
        End Get
    End Property

    Public ReadOnly Property GroupUsersGroupColumn() As String Implements IConnectionSettings.GroupUsersGroupColumn
        Get
            Return "ReadOnly=SI;"
        End Get
    End Property

    Public ReadOnly Property GroupUsersUserColumn() As String Implements IConnectionSettings.GroupUsersUserColumn
        Get
            Return "JAVA"
        End Get
    End Property

    Public ReadOnly Property UsersListQuery() As String Implements IConnectionSettings.UsersListQuery
        Get

            ' The empty result for providers other than "OleDb" means no fragment should be added
            ' for those drivers.
            Select Case ProviderName()
                ' Only "OleDb" gets a fragment. The text comes from the same family as
                ' GroupsListQuery and the other JET OLEDB literals above.
                Case "OleDb" : Return "JET OLEDB:Database Locking Mode="
                Case Else : Return String.Empty
            End Select

        End Get
    End Property

    Public ReadOnly Property UsersListUserColumn() As String Implements IConnectionSettings.UsersListUserColumn
        Get
            ' String.Empty whichever driver is selected, unlike UsersListQuery.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property ClientVersion() As String Implements IConnectionSettings.ClientVersion
        Get

            ' Same provider test as UsersListQuery. Other providers get an empty string so no
            ' fragment is added.
            Select Case ProviderName()
                ' Same provider test and empty fallback as UsersListQuery, with a different
                ' fragment.
                Case "OleDb" : Return "JET OLEDB:Authentication="
                Case Else : Return String.Empty
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Starts empty and stores any value as given, including Nothing.
    ''' </summary>
    Public Property ExtraOptions() As String Implements IConnectionSettings.ExtraOptions
        Get
            ' Returns exactly what the setter stored. SelectDriver and the constructor never touch
            ' this value.
            Return extraOptionsValue
        End Get
        Set(ByVal value As String)

            ' No validation or trimming, so Nothing replaces the initial String.Empty.
            extraOptionsValue = value

        End Set
    End Property

    Public ReadOnly Property ViewCreateQuery() As String Implements IConnectionSettings.ViewCreateQuery
        Get
            ' The four-quote literal is a single double-quote character.
            Return """"
        End Get
    End Property

    Public ReadOnly Property ViewCreateParameters() As String Implements IConnectionSettings.ViewCreateParameters
        Get
            ' Also a single double-quote character, the same value as ViewCreateQuery.
            Return """"
        End Get
    End Property

    Public ReadOnly Property ViewCreateBody() As String Implements IConnectionSettings.ViewCreateBody
        Get
            ' Same text as ProcedureCreateBody.
            Return " IS NULL"
        End Get
    End Property

    Public ReadOnly Property ViewDeleteQuery() As String Implements IConnectionSettings.ViewDeleteQuery
        Get
            Return "Firebird database connection"
        End Get
    End Property

    ''' <summary>
    ''' Produces exactly the same text as FormattedValue for the same arguments. Change both
    ''' together if either template changes.
    ''' </summary>
    Public ReadOnly Property TableExistQuery(ByVal procedureName As String, ByVal databasePath As String) As String Implements IConnectionSettings.TableExistQuery
        Get

            ' For example, "orders" with "c:\data\app.fdb" produces SELECT * FROM SQLPROC('SELECT
            ' * FROM SHOW PROCEDURES ORDERS IN C:\DATA\APP.FDB').
            Dim query As String = "SELECT * FROM SQLPROC('SELECT * FROM SHOW PROCEDURES " & procedureName.ToUpper()

            ' Both Nothing and an empty string skip the IN clause, as in FormattedValue.
            If (Not String.IsNullOrEmpty(databasePath)) Then

                query = query & " IN " & databasePath.ToUpper()

            End If
            ' Appended on both paths, so the quoted text and the call are always closed.
            query = query & "')"

            Return query

        End Get
    End Property

    Public ReadOnly Property ViewsListQuery() As String Implements IConnectionSettings.ViewsListQuery
        Get
            Return "AUTOINC NOT NULL,UNIQUE ("
        End Get
    End Property

    Public ReadOnly Property ViewsCatalogColumn() As String Implements IConnectionSettings.ViewsCatalogColumn
        Get
            ' Same text as the other catalog-column properties.
            Return "User="
        End Get
    End Property

    Public ReadOnly Property ViewsNameColumn() As String Implements IConnectionSettings.ViewsNameColumn
        Get
            Return "User Profile="
        End Get
    End Property

    Public ReadOnly Property SqlTrim() As String Implements IConnectionSettings.SqlTrim
        Get
            ' TRIM removes both ends. SqlTrimLeft and SqlTrimRight use LEADING and TRAILING on the
            ' same $exp0.
            Return "TRIM($exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlTrimLeft() As String Implements IConnectionSettings.SqlTrimLeft
        Get
            Return "TRIM(LEADING FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property SqlTrimRight() As String Implements IConnectionSettings.SqlTrimRight
        Get
            Return "TRIM(TRAILING FROM $exp0)"
        End Get
    End Property

    Public ReadOnly Property format_date_sql() As String Implements IConnectionSettings.format_date_sql
        Get
            ' .NET custom format: four-digit year, two-digit month (MM), two-digit day, 24-hour
            ' HH, minutes mm and seconds ss. format_ts_sql returns the identical pattern.
            Return "yyyy-MM-dd HH:mm:ss"
        End Get
    End Property

    Public ReadOnly Property format_ts_sql() As String Implements IConnectionSettings.format_ts_sql
        Get
            ' Identical to format_date_sql. There is no fraction specifier, so formatted
            ' timestamps carry whole seconds only.
            Return "yyyy-MM-dd HH:mm:ss"
        End Get
    End Property

    Public ReadOnly Property format_dt() As String Implements IConnectionSettings.format_dt
        Get
            ' Date-only pattern with zero-padded month and day. format_dt_sql returns the same
            ' text.
            Return "yyyy-MM-dd"
        End Get
    End Property

    Public ReadOnly Property format_dt_sql() As String Implements IConnectionSettings.format_dt_sql
        Get
            Return "yyyy-MM-dd"
        End Get
    End Property

    Public ReadOnly Property IsMsAccess() As Boolean Implements IConnectionSettings.IsMsAccess
        Get
            ' ProviderType always returns Firebird, so this comparison is always False.
            Return ProviderType = Brarevia.NetData.ProviderTypeEnum.Access
        End Get
    End Property

    Public ReadOnly Property BrowseDatabase() As Boolean Implements IConnectionSettings.BrowseDatabase
        Get
            ' Fixed True for every driver.
            Return True
        End Get
    End Property

    Public ReadOnly Property FileDescription() As String Implements IConnectionSettings.FileDescription
        Get
            Return "Firebird database"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateBooleanColumn() As String Implements IConnectionSettings.DBH_CreateBooleanColumn
        Get
            ' SMALLINT, the same type SqlCastBoolean casts to.
            Return "SMALLINT"
        End Get
    End Property

    ''' <summary>
    ''' Only the type is kept without auto-numbering; an auto-numbered column takes the whole
    ''' clause, which TryCreateTable closes with ")". The same holds for the two below.
    ''' </summary>
    Public ReadOnly Property DBH_CreateShortColumn() As String Implements IConnectionSettings.DBH_CreateShortColumn
        Get
            Return "SMALLINT GENERATED BY DEFAULT AS IDENTITY (START WITH 1"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateIntegerColumn() As String Implements IConnectionSettings.DBH_CreateIntegerColumn
        Get
            ' INTEGER, the same base type as SqlCastInteger.
            Return "INTEGER GENERATED BY DEFAULT AS IDENTITY (START WITH 1"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateLongColumn() As String Implements IConnectionSettings.DBH_CreateLongColumn
        Get
            ' BIGINT, the same base type as SqlCastLong.
            Return "BIGINT GENERATED BY DEFAULT AS IDENTITY (START WITH 1"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateSingleColumn() As String Implements IConnectionSettings.DBH_CreateSingleColumn
        Get
            Return "FLOAT"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateDecimalColumn() As String Implements IConnectionSettings.DBH_CreateDecimalColumn
        Get
            ' Same precision and scale as SqlCastDecimal.
            Return "DECIMAL(18,4)"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateDoubleColumn() As String Implements IConnectionSettings.DBH_CreateDoubleColumn
        Get
            Return "DOUBLE PRECISION"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateDateColumn() As String Implements IConnectionSettings.DBH_CreateDateColumn
        Get
            ' TIMESTAMP, so date columns also hold a time of day, matching the time part of
            ' format_date_sql.
            Return "TIMESTAMP"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateTimeColumn() As String Implements IConnectionSettings.DBH_CreateTimeColumn
        Get
            Return "TIME"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateTextColumn() As String Implements IConnectionSettings.DBH_CreateTextColumn
        Get
            ' The [Length] placeholder sits inside the parentheses, so putting 50 in its place
            ' gives VARCHAR(50).
            Return "VARCHAR([Length])"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateMemoColumn() As String Implements IConnectionSettings.DBH_CreateMemoColumn
        Get
            ' Fixed text with no [Length] placeholder, unlike the text column.
            Return "BLOB(80,1)"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateGuidColumn() As String Implements IConnectionSettings.DBH_CreateGuidColumn
        Get
            ' Same CHAR(38) as SqlCastGuid.
            Return "CHAR(38)"
        End Get
    End Property

    Public ReadOnly Property DBH_CreateBinaryColumn() As String Implements IConnectionSettings.DBH_CreateBinaryColumn
        Get
            ' BLOB with no arguments, unlike the memo column's BLOB(80,1).
            Return "BLOB"
        End Get
    End Property

    Public ReadOnly Property DBH_BeginCreateIndex() As String Implements IConnectionSettings.DBH_BeginCreateIndex
        Get
            ' This property and the next four DBH properties return String.Empty.
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DBH_EndCreateIndex() As String Implements IConnectionSettings.DBH_EndCreateIndex
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DBH_ConstraintName() As String Implements IConnectionSettings.DBH_ConstraintName
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DBH_ConstraintColumns() As String Implements IConnectionSettings.DBH_ConstraintColumns
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DBH_IndexName() As String Implements IConnectionSettings.DBH_IndexName
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property DBH_CreateTable() As String() Implements IConnectionSettings.DBH_CreateTable
        Get
            ' One-element array with the placeholders [Table] and [Columns]. Putting ORDERS and ID
            ' INTEGER in their places gives CREATE TABLE ORDERS (ID INTEGER).
            Return New String() {"CREATE TABLE [Table] ([Columns])"}
        End Get
    End Property

End Class
End Namespace
