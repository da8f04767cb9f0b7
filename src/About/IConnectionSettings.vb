Imports System.Collections.ObjectModel
Imports Brarevia.NetData

Namespace About

 ''' <summary>
 ''' Friend, so only this assembly can implement or call it, and members can change without
 ''' affecting outside callers. Most members are read-only; only DefaultSchemaName,
 ''' TransactionIsolation, OSAuthentication and ExtraOptions can be set, besides SelectDriver.
 ''' </summary>
 Friend Interface IConnectionSettings

  ''' <summary>
  ''' Selects the driver by name and stores the Unicode choice.
  ''' </summary>
  Sub SelectDriver(ByVal driverName As String, ByVal useUnicode As Boolean)
  ''' <summary>
  ''' Read-only through this interface, so a caller can't assign a driver name directly;
  ''' SelectDriver is the one member here that takes a driver name as input.
  ''' </summary>
  ReadOnly Property DriverName As String
  ''' <summary>
  ''' This and the other class-name members down to CommandClassName return a class name as a
  ''' String, not a Type; ProviderAssembly is the member that returns an actual
  ''' System.Reflection.Assembly.
  ''' </summary>
  ReadOnly Property ProviderCommandClassName As String
  ReadOnly Property CommandBuilderClassName As String
  ReadOnly Property ConnectionClassName As String
  ReadOnly Property ConnectionStringBuilderClassName As String
  ReadOnly Property ParameterClassName As String
  ReadOnly Property DataAdapterClassName As String
  ReadOnly Property CommandClassName As String
  ''' <summary>
  ''' Typed by ConvertCaseEnum from the imported NetData namespace, so implementers are limited to
  ''' that enum's values rather than free text.
  ''' </summary>
  ReadOnly Property NameCasing As ConvertCaseEnum
  ReadOnly Property DefaultDatabaseName As String
  ''' <summary>
  ''' Declared as Property rather than ReadOnly Property, so every implementing class must supply
  ''' both a Get and a Set for it.
  ''' </summary>
  Property DefaultSchemaName As String
  ReadOnly Property DefaultSystemDatabaseName As String
  ReadOnly Property DefaultUserName As String
  ReadOnly Property FileExtension As String
  ''' <summary>
  ''' Settable together with OSAuthentication, so callers may change transaction behaviour after the
  ''' settings object is created.
  ''' </summary>
  Property TransactionIsolation As IsolationLevel
  ''' <summary>
  ''' Settable independently of the read-only SupportsOSAuthentication flag further down; the
  ''' contract itself declares no link between the two values.
  ''' </summary>
  Property OSAuthentication As Boolean
  ReadOnly Property ParameterChar As String
  ReadOnly Property ProviderName As String
  ''' <summary>
  ''' ProviderTypeEnum is the same enum that DataShared.GetConnectionString switches on.
  ''' </summary>
  ReadOnly Property ProviderType As ProviderTypeEnum
  ''' <summary>
  ''' One of two quote pairs in this interface, the other being OpeningQuote and ClosingQuote; the
  ''' contract declares no relation between the pairs, so an implementer may return different text
  ''' for each.
  ''' </summary>
  ReadOnly Property QuotePrefix As String
  ReadOnly Property QuoteSuffix As String
  ReadOnly Property StandardJoins As Boolean
  ReadOnly Property StandardUnionAll As Boolean
  ReadOnly Property RequiresServer As Boolean
  ReadOnly Property RequiresDatabaseName As Boolean
  ReadOnly Property SupportsStoredProcedures As Boolean
  ReadOnly Property RequiresSystemDatabase As Boolean
  ReadOnly Property TableAliasPrefix As String
  ''' <summary>
  ''' Read-only here; SelectDriver's useUnicode argument is the only Unicode input anywhere in this
  ''' interface.
  ''' </summary>
  ReadOnly Property UseUnicode As Boolean
  ReadOnly Property UnicodeTextPrefix As String
  ReadOnly Property ClientVersion As String
  ''' <summary>
  ''' A free-form settable String, unlike ConnectionStringProperties further down, which is a
  ''' read-only String() array.
  ''' </summary>
  Property ExtraOptions As String
  ''' <summary>
  ''' Keyed by code template. Neither this nor the other array members state whether a missing
  ''' item yields an empty array or Nothing, so callers should handle both.
  ''' </summary>
  ReadOnly Property SplitLines(ByVal sourceCode As String) As String()
  ''' <summary>
  ''' Parameterized like SplitLines: a caller passes sourceCode in parentheses as with a function
  ''' call, while an implementer writes a ReadOnly Property whose Get reads that argument.
  ''' </summary>
  ReadOnly Property RequiredAssemblies(ByVal sourceCode As String) As String()
  ReadOnly Property SupportsAsyncFetch As Boolean
  ReadOnly Property SupportsOSAuthentication As Boolean
  ReadOnly Property SupportsAuthentication As Boolean
  ReadOnly Property SupportsSchemas As Boolean
  ReadOnly Property IsPooled As Boolean
  ReadOnly Property ConnectionStringProperties As String()
  ReadOnly Property ViewNames As String()
  ''' <summary>
  ''' Returns one String, unlike the String() of ConnectionStringProperties and ViewNames.
  ''' </summary>
  ReadOnly Property UnicodeOptionValues As String
  ''' <summary>
  ''' The SqlCast group has twelve members, including Text, Date, Time, Other and Guid; adding a
  ''' target type means adding a member here, which every implementing class must then supply.
  ''' </summary>
  ReadOnly Property SqlCastBoolean As String
  ReadOnly Property SqlCastShort As String
  ReadOnly Property SqlCastInteger As String
  ReadOnly Property SqlCastLong As String
  ReadOnly Property SqlCastSingle As String
  ReadOnly Property SqlCastDecimal As String
  ReadOnly Property SqlCastDouble As String
  ReadOnly Property SqlCastText As String
  ReadOnly Property SqlCastDate As String
  ReadOnly Property SqlCastTime As String
  ReadOnly Property SqlCastOther As String
  ReadOnly Property SqlCastGuid As String
  ReadOnly Property SqlAbs As String
  ReadOnly Property SqlConcatenate2 As String
  ReadOnly Property SqlConcatenate3 As String
  ReadOnly Property TextEscapeChars As String
  ReadOnly Property EscapedTextPrefix As String
  ''' <summary>
  ''' AutoIncrementExistQuery and AutoIncrementDropQuery are plain Strings with no parameters,
  ''' unlike TableExistQuery, which takes tableName and ownerName.
  ''' </summary>
  ReadOnly Property AutoIncrementExistQuery As String
  ReadOnly Property AutoIncrementDropQuery As String
  ReadOnly Property SqlDay As String
  ReadOnly Property SqlWeek As String
  ReadOnly Property SqlMonth As String
  ReadOnly Property NoLockSuffix As String
  ReadOnly Property SqlYear As String
  ReadOnly Property SqlHour As String
  ReadOnly Property SqlMinute As String
  ReadOnly Property SqlSecond As String
  ReadOnly Property SqlIif As String
  ReadOnly Property SqlIfNull As String
  ReadOnly Property SqlInstr As String
  ReadOnly Property SqlLcase As String
  ReadOnly Property SqlUcase As String
  ReadOnly Property SqlLeft As String
  ReadOnly Property SqlLen As String
  ReadOnly Property SqlMid As String
  ReadOnly Property SqlReplace As String
  ReadOnly Property SqlRight As String
  ReadOnly Property SqlTrim As String
  ReadOnly Property SqlTrimLeft As String
  ReadOnly Property SqlTrimRight As String
  ReadOnly Property ServerDateTimeExpression As String
  ''' <summary>
  ''' The FieldAdd type group has thirteen members; compared with the SqlCast group it adds Memo and
  ''' Binary and has no Other, so a type in one group needn't have a counterpart in the other.
  ''' </summary>
  ReadOnly Property FieldAddBooleanType As String
  ReadOnly Property FieldAddShortType As String
  ReadOnly Property FieldAddIntegerType As String
  ReadOnly Property FieldAddLongType As String
  ReadOnly Property FieldAddSingleType As String
  ReadOnly Property FieldAddDecimalType As String
  ReadOnly Property FieldAddDoubleType As String
  ReadOnly Property FieldAddDateType As String
  ReadOnly Property FieldAddTimeType As String
  ReadOnly Property FieldAddTextType As String
  ReadOnly Property FieldAddMemoType As String
  ReadOnly Property FieldAddBinaryType As String
  ReadOnly Property FieldAddGuidType As String
  ''' <summary>
  ''' FieldAddAfterQuery and FieldAddBeforeQuery are single Strings, while FieldAddQueries further
  ''' down is a String() array.
  ''' </summary>
  ReadOnly Property FieldAddAfterQuery As String
  ReadOnly Property FieldAddBeforeQuery As String
  ''' <summary>
  ''' BackupPerTable and BackupPipePaths are Booleans beside the BackupQueries array;
  ''' RestorePerTable and RestoreFromDirectory sit beside RestoreQueries in the same way.
  ''' </summary>
  ReadOnly Property BackupPerTable As Boolean
  ReadOnly Property BackupPipePaths As Boolean
  ReadOnly Property BackupQueries As String()
  ReadOnly Property SupportsSubqueries As Boolean
  ''' <summary>
  ''' An array like BackupQueries; the Boolean SupportsCompact is declared separately further down.
  ''' </summary>
  ReadOnly Property CompactQueries As String()
  ReadOnly Property DatabaseCreateQuery As String
  ReadOnly Property DatabaseDeleteQuery As String
  ReadOnly Property DatabasesListQuery As String
  ReadOnly Property DatabasesNameColumn As String
  ReadOnly Property DatabasesListExcludes As String
  ReadOnly Property RestorePerTable As Boolean
  ReadOnly Property RestoreFromDirectory As Boolean
  ReadOnly Property RestoreQueries As String()
  ''' <summary>
  ''' Foreign-key creation is spread over several Strings: the create query, its column and
  ''' reference parts, and four update and delete variants, cascade and set-null for each.
  ''' </summary>
  ReadOnly Property ForeignKeyCreateQuery As String
  ReadOnly Property ForeignKeyCreateColumns As String
  ReadOnly Property ForeignKeyCreateReference As String
  ReadOnly Property ForeignKeyCreateReferenceColumns As String
  ReadOnly Property ForeignKeyOnUpdateCascade As String
  ReadOnly Property ForeignKeyOnUpdateSetNull As String
  ReadOnly Property ForeignKeyOnDeleteCascade As String
  ReadOnly Property ForeignKeyOnDeleteSetNull As String
  ReadOnly Property ForeignKeyDeleteQuery As String
  ''' <summary>
  ''' The list query comes with four column-name members, for table, reference, name and catalog,
  ''' one String each.
  ''' </summary>
  ReadOnly Property ForeignKeysListQuery As String
  ReadOnly Property ForeignKeysTableColumn As String
  ReadOnly Property ForeignKeysReferenceColumn As String
  ReadOnly Property ForeignKeysNameColumn As String
  ReadOnly Property ForeignKeysCatalogColumn As String
  ReadOnly Property GroupAddQuery As String
  ReadOnly Property GroupDeleteQuery As String
  ReadOnly Property GroupsListQuery As String
  ReadOnly Property GroupsNameColumn As String
  ReadOnly Property GroupsListExcludes As String
  ''' <summary>
  ''' Index creation and deletion each come in primary, unique and plain forms, six Strings in all.
  ''' </summary>
  ReadOnly Property IndexCreatePrimaryQuery As String
  ReadOnly Property IndexCreateUniqueQuery As String
  ReadOnly Property IndexCreateQuery As String
  ReadOnly Property IndexDeletePrimaryQuery As String
  ReadOnly Property IndexDeleteUniqueQuery As String
  ReadOnly Property IndexDeleteQuery As String
  ''' <summary>
  ''' Read together with the five column-name members that follow it; IndexFieldsListQuery below has
  ''' its own set of five.
  ''' </summary>
  ReadOnly Property IndexesListQuery As String
  ReadOnly Property IndexesTableColumn As String
  ReadOnly Property IndexesSchemaColumn As String
  ReadOnly Property IndexesNameColumn As String
  ReadOnly Property IndexesUniqueColumn As String
  ReadOnly Property IndexesPrimaryKeyColumn As String
  ReadOnly Property IndexFieldsListQuery As String
  ReadOnly Property IndexFieldsSchemaColumn As String
  ReadOnly Property IndexFieldsTableColumn As String
  ReadOnly Property IndexFieldsIndexColumn As String
  ReadOnly Property IndexFieldsOrderColumn As String
  ReadOnly Property IndexFieldsNameColumn As String
  ReadOnly Property SupportsCompact As Boolean
  ''' <summary>
  ''' An array, whereas FileExtension above is a single String.
  ''' </summary>
  ReadOnly Property ExtensionList As String()
  ''' <summary>
  ''' The three restriction members are String() arrays; the interface fixes neither their length
  ''' nor their order.
  ''' </summary>
  ReadOnly Property SchemaRestrictions As String()
  ReadOnly Property ProcedureRestrictions As String()
  ReadOnly Property ColumnRestrictions As String()
  ''' <summary>
  ''' Kept separate so a provider can quote with different opening and closing characters.
  ''' </summary>
  ReadOnly Property OpeningQuote As String
  ReadOnly Property ClosingQuote As String
  ''' <summary>
  ''' Four name arrays of the same String() shape; the contract sets no order or size for any of
  ''' them.
  ''' </summary>
  ReadOnly Property DataTypeNames As String()
  ReadOnly Property AggregateNames As String()
  ReadOnly Property OperatorNames As String()
  ReadOnly Property KeywordNames As String()
  ReadOnly Property ErrorPrefix As String
  ReadOnly Property ErrorSuffix As String
  ''' <summary>
  ''' Procedure creation is split into query, parameters and body Strings, the same three-part shape
  ''' ViewCreateQuery, ViewCreateParameters and ViewCreateBody use further down.
  ''' </summary>
  ReadOnly Property ProcedureCreateQuery As String
  ReadOnly Property ProcedureCreateParameters As String
  ReadOnly Property ProcedureCreateBody As String
  ReadOnly Property ProcedureDeleteQuery As String
  ReadOnly Property ProceduresListQuery As String
  ReadOnly Property ProceduresNameColumn As String
  ReadOnly Property ProceduresCatalogColumn As String
  ReadOnly Property LogKeywords As String()
  ReadOnly Property TableDeleteQueries As String()
  ''' <summary>
  ''' Takes a procedure name and a database path and returns text; the path format is not fixed by
  ''' this contract.
  ''' </summary>
  ReadOnly Property FormattedValue(ByVal procedureName As String, ByVal databasePath As String) As String
  ReadOnly Property InsertSelectQuery As String
  ReadOnly Property InsertSelectWhere As String
  ''' <summary>
  ''' Both field queries are arrays, unlike the single-String FieldAddAfterQuery and
  ''' FieldAddBeforeQuery.
  ''' </summary>
  ReadOnly Property FieldAddQueries As String()
  ReadOnly Property FieldDeleteQueries As String()
  ReadOnly Property TablesListQuery As String
  ReadOnly Property TablesNameColumn As String
  ReadOnly Property TablesCatalogColumn As String
  ReadOnly Property TableRenameQuery As String
  ReadOnly Property TableRenameSequenceQuery As String
  ''' <summary>
  ''' The trigger members are all single Strings: a create query, text for before, after, instead-of
  ''' and procedure, an event separator, a delete query and a list query with three column names.
  ''' </summary>
  ReadOnly Property TriggerCreateQuery As String
  ReadOnly Property TriggerBeforeText As String
  ReadOnly Property TriggerAfterText As String
  ReadOnly Property TriggerInsteadOfText As String
  ReadOnly Property TriggerProcedureText As String
  ReadOnly Property TriggerEventSeparator As String
  ReadOnly Property TriggerDeleteQuery As String
  ReadOnly Property TriggersListQuery As String
  ReadOnly Property TriggersTableColumn As String
  ReadOnly Property TriggersNameColumn As String
  ReadOnly Property TriggersCatalogColumn As String
  ReadOnly Property ViewCreateQuery As String
  ReadOnly Property ViewCreateParameters As String
  ReadOnly Property ViewCreateBody As String
  ''' <summary>
  ''' Counterpart of FormattedValue for TableExist, taking the table name and the owner name.
  ''' </summary>
  ReadOnly Property TableExistQuery(ByVal tableName As String, ByVal ownerName As String) As String
  ReadOnly Property ViewDeleteQuery As String
  ReadOnly Property ViewsListQuery As String
  ReadOnly Property ViewsNameColumn As String
  ReadOnly Property ViewsCatalogColumn As String
  ''' <summary>
  ''' The user-management queries are String() arrays, while DefaultUserPassword and
  ''' UserPasswordChangeDefault are single Strings.
  ''' </summary>
  ReadOnly Property UserAddToGroupQueries As String()
  ReadOnly Property UserAddQueries As String()
  ''' <summary>
  ''' Read-only, so callers can read this value through the interface but can't replace it.
  ''' </summary>
  ReadOnly Property DefaultUserPassword As String
  ReadOnly Property UserDeleteFromGroupQueries As String()
  ReadOnly Property UserDeleteQueries As String()
  ReadOnly Property UserPasswordChangeQueries As String()
  ReadOnly Property UserPasswordChangeDefault As String
  ReadOnly Property GroupUsersListQuery As String
  ReadOnly Property GroupUsersGroupColumn As String
  ReadOnly Property GroupUsersUserColumn As String
  ReadOnly Property UsersListQuery As String
  ReadOnly Property UsersListUserColumn As String
  ReadOnly Property UsersListExcludes As String
  ''' <summary>
  ''' Read-only collection, so callers can enumerate the drivers but not add or remove them through
  ''' this property.
  ''' </summary>
  ReadOnly Property AvailableDrivers As ReadOnlyCollection(Of DataDriver)
  ''' <summary>
  ''' Default lets callers index the settings object directly, so settings(name) reads
  ''' ProviderAssembly(name); Visual Basic allows Default only on a property that takes at least one
  ''' parameter, which assemblyName supplies.
  ''' </summary>
  Default ReadOnly Property ProviderAssembly(ByVal assemblyName As String) As System.Reflection.Assembly
  ''' <summary>
  ''' Read-only Strings like format_ts_sql, format_dt and format_dt_sql below, each returned without
  ''' arguments.
  ''' </summary>
  ReadOnly Property format_date_sql As String
  ReadOnly Property format_ts_sql As String
  ReadOnly Property format_dt As String
  ReadOnly Property format_dt_sql As String
  ReadOnly Property IsMsAccess As Boolean
  ReadOnly Property BrowseDatabase As Boolean
  ReadOnly Property FileDescription As String
  ''' <summary>
  ''' Column type templates for TryCreateTable, with [Length], [Table] and [Column] placeholders.
  ''' </summary>
  ReadOnly Property DBH_CreateBooleanColumn As String
  ''' <summary>
  ''' The DBH column templates cover the same thirteen types as the FieldAdd group, Boolean through
  ''' Binary, with Memo and no Other.
  ''' </summary>
  ReadOnly Property DBH_CreateShortColumn As String
  ReadOnly Property DBH_CreateIntegerColumn As String
  ReadOnly Property DBH_CreateLongColumn As String
  ReadOnly Property DBH_CreateSingleColumn As String
  ReadOnly Property DBH_CreateDecimalColumn As String
  ReadOnly Property DBH_CreateDoubleColumn As String
  ReadOnly Property DBH_CreateDateColumn As String
  ReadOnly Property DBH_CreateTimeColumn As String
  ReadOnly Property DBH_CreateTextColumn As String
  ReadOnly Property DBH_CreateMemoColumn As String
  ReadOnly Property DBH_CreateGuidColumn As String
  ReadOnly Property DBH_CreateBinaryColumn As String
  ''' <summary>
  ''' DBH_BeginCreateIndex and DBH_EndCreateIndex are a separate pair of Strings, with
  ''' DBH_ConstraintName, DBH_ConstraintColumns and DBH_IndexName declared after them.
  ''' </summary>
  ReadOnly Property DBH_BeginCreateIndex As String
  ReadOnly Property DBH_EndCreateIndex As String
  ReadOnly Property DBH_ConstraintName As String
  ReadOnly Property DBH_ConstraintColumns As String
  ReadOnly Property DBH_IndexName As String
  ''' <summary>
  ''' The only DBH_ member typed String() rather than String, so an implementer returns several
  ''' texts here instead of one.
  ''' </summary>
  ReadOnly Property DBH_CreateTable As String()

 End Interface

End Namespace
