Imports System.Data.Common
Imports System.Reflection
Imports About

Namespace Brarevia.NetData
Partial Public Class DataShared

    '*********************************************************************************
    '  STRUTTURA DATABASE
    '*********************************************************************************

    ''' <summary>
    ''' Funzione in grado di stabilire se il sistema operativo e' a 32 bit 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Non-Public: obfuscated in production version, visible for automated testing.
    ''' </remarks>
    Friend Shared Function Is32Bit() As Boolean

        ' IntPtr.Size reflects the running process, so a 32-bit process on a 64-bit OS returns
        ' True here.
        Return (IntPtr.Size = 4)

    End Function

    ''' <summary>
    ''' Funzione in grado di stabilire se il sistema operativo e' a 64 bit 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Non-Public: obfuscated in production version, visible for automated testing.
    ''' </remarks>
    Friend Shared Function Is64Bit() As Boolean

        '  .NET 4.0  o superiore

        Return (IntPtr.Size = 8)

    End Function


    '*********************************************************************************
    ' Routine di utillity
    '*********************************************************************************

    ''' <summary>
    ''' Restituisce DataType da .NET Type
    ''' </summary>
    ''' <param name="oType">Type definita in .NET</param>
    ''' <returns>DataType</returns>
    ''' <remarks>
    ''' --- [Obfuscation: Exclude] ---
    ''' La funzione e' utilizzata da altri assembly
    ''' </remarks>
    Public Shared Function GetDataType(ByVal oType As System.Type) As DataTypeEnum

        ' Matching is done on the short Name only, so the namespace is ignored. Nullable(Of Int32)
        ' has the Name Nullable`1 and falls to dtBinary, as do Byte, UInt32 and any other unlisted
        ' type.
        Select Case oType.Name

            Case "Boolean"
                Return DataTypeEnum.dtBoolean

            Case "String"

                If oType.ToString().Length >= 0 AndAlso
                    oType.ToString().Length <= 255 Then

                    Return DataTypeEnum.dtText

                Else

                    Return DataTypeEnum.dtMemo

                End If

            Case "DateTime"
                Return DataTypeEnum.dtDate

            Case "Decimal"
                Return DataTypeEnum.dtDecimal

            Case "Double"
                Return DataTypeEnum.dtDouble

            Case "Int32"
                Return DataTypeEnum.dtInteger

            Case "Int64"
                Return DataTypeEnum.dtLong

            Case "Int16"
                Return DataTypeEnum.dtShort

            Case "Single"
                Return DataTypeEnum.dtSingle

            Case "TimeSpan"
                Return DataTypeEnum.dtTime

            Case "Guid"
                Return DataTypeEnum.dtGuid

            ' Every type not listed above maps to dtBinary rather than raising an error.
            Case Else
                Return DataTypeEnum.dtBinary

        End Select

    End Function

    ''' <summary>
    ''' Converte uno schema DbDataReader in DataTable
    ''' </summary>
    ''' <param name="oDataReader">DataReader aperto</param>
    ''' <returns>DataTable contenente lo schema</returns>
    ''' <remarks></remarks>
    Friend Shared Function ReaderSchemaTable(ByVal oDataReader As DbDataReader) As DataTable

        Return oDataReader.GetSchemaTable()

    End Function

    ''' <summary>
    ''' Converte uno schema Recordset in DataTable
    ''' </summary>
    ''' <param name="oDataDrv">IConnectionSettings utilizzato per la lettura</param>
    ''' <param name="oRecordset">Recordset aperto</param>
    ''' <returns>DataTable contenente lo schema</returns>
    ''' <remarks></remarks>
    Friend Shared Function RecordsetSchemaTable(ByVal oDataDrv As IConnectionSettings, ByVal oRecordset As ADODB.Recordset) As DataTable

        Dim oDestTable As DataTable

        Dim iFields As Integer
        Dim iField As Integer

        Dim oDestColumn As DataColumn 'as DataColumn

        Dim oFieldValues As Object()

        Dim bBaseColumnName As Boolean
        Dim bBaseTableName As Boolean
        Dim bDataDefault As Boolean
        Dim bColumnExpression As Boolean
        Dim bAutoIncrement As Boolean
        Dim bOptional As Boolean

        Dim oADOProperties As ADODB.Properties
        Dim iProperty As Integer
        Dim sProperty As String

        oDestTable = New DataTable

        ' iFields is the last field index, so a recordset with no fields gives -1. In that case
        ' the table is returned with its columns but no rows.
        iFields = oRecordset.Fields.Count - 1

        '-----------------------------------------------------------------------------------
        '   Dichiarazione colonne per DataTable destinazione, sulla base delle colonne
        '   provenienti da DataReader del provider.
        '   E' necessario dichiarare preventivamente i datatype, che saranno utilizzati
        '   dallo stesso DataTable. Per questo motivo si utilizza un ciclo preliminare.
        '-----------------------------------------------------------------------------------
        oDestColumn = oDestTable.Columns.Add("AllowDBNull", GetType(Boolean))                       'AllowDBNull: COLUMN_FLAGS
        oDestColumn = oDestTable.Columns.Add("BaseColumnName", GetType(String))                     '
        oDestColumn = oDestTable.Columns.Add("BaseTableName", GetType(String))                      '
        oDestColumn = oDestTable.Columns.Add("Data_Default", GetType(String))                       'Data_Default
        oDestColumn = oDestTable.Columns.Add("Expression", GetType(String))                         '
        oDestColumn = oDestTable.Columns.Add("ColumnName", GetType(String))                         'Name
        oDestColumn = oDestTable.Columns.Add("ColumnSize", GetType(Int64))                          'ColumnSize: DEFINED_SIZE
        oDestColumn = oDestTable.Columns.Add("DataType", GetType(Type))                             'DataType: COLUMN_OLEDBTYPE
        oDestColumn = oDestTable.Columns.Add("IsAutoIncrement", GetType(Boolean))                   'IsAutoIncrement
        oDestColumn = oDestTable.Columns.Add("IsHidden", GetType(Boolean))                          'IsHidden
        oDestColumn = oDestTable.Columns.Add("IsLong", GetType(Boolean))                            'IsLong
        oDestColumn = oDestTable.Columns.Add("IsReadOnly", GetType(Boolean))                        'IsReadOnly
        oDestColumn = oDestTable.Columns.Add("NumericScale", GetType(Short))                        'NumericScale
        oDestColumn = oDestTable.Columns.Add("Precision", GetType(Short))                           'Precision
        oDestColumn = oDestTable.Columns.Add("SystemType", GetType(Int32))                          '-------------------------------------------------------------------

        ' There are 15 slots, indices 0 to 14, which match the 15 columns declared above in the
        ' same order. Adding, removing or reordering a column means updating both this array and
        ' the index assignments.
        oFieldValues = New Object(14) {}

        If iFields > -1 Then

            '-----------------------------------------------------------------------------------------
            '  Identifica i DataTypeEnum corretti, in funzione delle informazioni tornate dal driver
            '-----------------------------------------------------------------------------------------
            bBaseColumnName = False
            bBaseTableName = False
            bDataDefault = False
            bColumnExpression = False
            bAutoIncrement = False
            bOptional = False

            oADOProperties = oRecordset.Fields.Item(0).Properties

            ' Each flag records whether the first field exposes the named provider property. Later
            ' reads of .Properties.Item are done only when the matching flag is set, so a provider
            ' without that property yields DBNull or False.
            For iProperty = 0 To oADOProperties.Count - 1

                ' Property names are compared upper-cased, so provider casing does not matter.
                sProperty = oADOProperties.Item(iProperty).Name.ToUpper

                Select Case sProperty
                    Case "BASECOLUMNNAME"
                        bBaseColumnName = True
                    Case "BASETABLENAME"
                        bBaseTableName = True
                    Case "DATA_DEFAULT"
                        bDataDefault = True
                    Case "ISAUTOINCREMENT"
                        bAutoIncrement = True
                    Case "OPTIONAL"
                        bOptional = True
                End Select

            Next

            ' Every field is checked against the property set of field 0, so this assumes all
            ' fields of one recordset expose the same ADO properties.
            For iField = 0 To iFields

                With oRecordset.Fields.Item(iField)

                    '  COLUMN_FLAGS
                    '  COLUMN_FLAGSENUM
                    '  DB_COLUMNFLAGS_ISBOOKMARK = 0x1
                    '  DB_COLUMNFLAGS_MAYDEFER = 0x2
                    '  DB_COLUMNFLAGS_WRITE = 0x4
                    '  DB_COLUMNFLAGS_WRITEUNKNOWN = 0x8
                    '  DB_COLUMNFLAGS_ISFIXEDLENGTH = 0x10
                    '  DB_COLUMNFLAGS_ISNULLABLE = 0x20
                    '  DB_COLUMNFLAGS_MAYBENULL = 0x40
                    '  DB_COLUMNFLAGS_ISLONG = 0x80
                    '  DB_COLUMNFLAGS_ISROWID = 0x100
                    '  DB_COLUMNFLAGS_ISROWVER = 0x200
                    '  DB_COLUMNFLAGS_CACHEDEFERRED = 0x1000

                    Dim iFlags As Integer = .Attributes

                    ' Provider type 0 always takes nullability from the COLUMN_FLAGS bit 0x20
                    ' (ISNULLABLE). Other providers use the OPTIONAL property when it exists.
                    If oDataDrv.ProviderType = ProviderTypeEnum.Access Then
                        oFieldValues(0) = (iFlags And 32) <> 0                      'coll.1  AllowDBNull
                    Else
                        If bOptional Then
                            oFieldValues(0) = ToBooleanOrFalse(.Properties.Item("OPTIONAL").Value) 'coll.1  AllowDBNull
                        Else
                            oFieldValues(0) = (iFlags And 32) <> 0                              'coll.1  AllowDBNull
                        End If
                    End If

                    If bBaseColumnName Then
                        oFieldValues(1) = ToStringOrEmpty(.Properties.Item("BASECOLUMNNAME").Value) 'coll.2  BaseColumnName
                    Else
                        oFieldValues(1) = DBNull.Value
                    End If

                    If bBaseTableName Then
                        oFieldValues(2) = ToStringOrEmpty(.Properties.Item("BASETABLENAME").Value)  'coll.3  BaseTableName
                    Else
                        oFieldValues(2) = DBNull.Value
                    End If

                    If bDataDefault Then
                        oFieldValues(3) = ToStringOrEmpty(.Properties.Item("DATA_DEFAULT").Value) 'coll.4  Data_Default
                    Else
                        oFieldValues(3) = DBNull.Value
                    End If

                    If bColumnExpression Then
                        oFieldValues(4) = ToStringOrEmpty(.Properties.Item("ISAUTOINCREMENT").Value) 'coll.5  Expression
                    Else
                        oFieldValues(4) = DBNull.Value
                    End If

                    oFieldValues(5) = .Name                                         'coll.6  Name
                    oFieldValues(6) = .DefinedSize                                  'coll.7  DefinedSize
                    ' The result is stored as a Type, matching the DataType column declared as
                    ' GetType(Type).
                    oFieldValues(7) = ToClrType(ToDataType(oDataDrv, CInt(.Type), .DefinedSize, .Precision, .NumericScale)) 'coll.8  Type
                    ' AndAlso skips the ISAUTOINCREMENT lookup when the first field did not expose
                    ' that property.
                    oFieldValues(8) = bAutoIncrement AndAlso ToBooleanOrFalse(.Properties.Item("ISAUTOINCREMENT").Value)   'coll.9  IsAutoIncrement
                    oFieldValues(9) = (iFlags And 32768) <> 0                                  'coll.10 Hidden
                    oFieldValues(10) = (iFlags And 128) <> 0                                   'coll.11 IsLong

                    ' Row-id (0x100) and row-version (0x200) columns are reported as read-only.
                    oFieldValues(11) = (iFlags And 256) <> 0 OrElse
                                        (iFlags And 512) <> 0                                  'coll.12 IsReadOnly
                    oFieldValues(12) = CInt(.NumericScale)                                  'coll.13 NumericScale
                    oFieldValues(13) = CInt(.Precision)                                     'coll.14 Precision
                    ' The raw ADO type code goes into the SystemType column as Int32, alongside
                    ' the mapped CLR type.
                    oFieldValues(14) = CInt(.Type)                                          'coll.15 DataType

                End With

                '-----------------------------------------------------------------------------------
                '   Trasferisce informazioni campo su oDestTable:
                '-----------------------------------------------------------------------------------
                oDestTable.Rows.Add(oFieldValues)

            Next

        End If

        Return oDestTable

    End Function


    ''' <summary>
    ''' Il metodo consente di conoscere il nome dell'assembly e della relative classe 
    ''' che gestisce un dato provider
    ''' </summary>
    ''' <param name="sDriverName">Identificativo del driver utilizzato</param>
    ''' <returns>Stringa con assembly e classe che gestisce il provider</returns>
    ''' <remarks></remarks>
    Friend Shared Function FindProviderClassName(ByVal sDriverName As String) As String

        Dim sProvider As String = String.Empty

        '---------------------------------------------------
        ' Il metodo deve essere compatibile con .Net Compact Framework 2.0
        '---------------------------------------------------
        Dim oAssembly As [Assembly]
        Dim oObjectTypes() As Type
        Dim oObjectType As Type
        Dim oObject As IConnectionSettings
        '---------------------------------------------------
        Dim i As Integer

        '---------------------------------------------------

        ' Cerco la classe che gestisce il driver specificato:

        oAssembly = [Assembly].GetExecutingAssembly()

        ' Every class in this assembly that implements IConnectionSettings is instantiated. Each
        ' one therefore needs a public parameterless constructor, and abstract classes here would
        ' make CreateInstance throw.
        oObjectTypes = oAssembly.GetTypes()

        For Each oObjectType In oObjectTypes

            If oObjectType.IsClass Then

                If Not IsNothing(oObjectType.GetInterface(GetType(IConnectionSettings).FullName)) Then

                    oObject = CType(oAssembly.CreateInstance(oObjectType.FullName), IConnectionSettings)

                    For i = 0 To oObject.AvailableDrivers.Count - 1

                        ' Driver names are compared upper-cased, so matching is case-insensitive.
                        ' sDriverName must not be Nothing.
                        If oObject.AvailableDrivers(i).DriverName.ToUpper = sDriverName.ToUpper Then

                            sProvider = oObjectType.FullName

                            Exit For

                        End If

                    Next

                    ' The first matching class in GetTypes order wins. If no class matches, an
                    ' empty string is returned.
                    If sProvider.Length > 0 Then
                        Exit For
                    End If


                End If
            End If

        Next

        Return sProvider

    End Function

    ''' <summary>
    ''' Test per segnalare se un valore corrisponda ad un "Null value" di database
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsNullOrDbNull(ByVal oValue As Object) As Boolean

        ' Both a VB Nothing and DBNull.Value count as a database null.
        Return (IsNothing(oValue) OrElse IsDBNull(oValue))

    End Function

    ''' <summary>
    ''' Test per segnalare se un valore corrisponda ad un "Empty value" di database
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsNullOrEmptyValue(ByVal oValue As Object) As Boolean

        If IsDBNull(oValue) Then
            Return True
        Else
            ' Nothing also ends up as True here, because String.IsNullOrEmpty accepts both Nothing
            ' and an empty string. A value that CStr cannot convert throws InvalidCastException.
            Return String.IsNullOrEmpty(CStr(oValue))
        End If

    End Function

    ''' <summary>
    ''' Stabilisce se il valore e' una data MySQL
    ''' </summary>
    ''' <param name="oConnection">connessione utilizzata</param>
    ''' <param name="oValue">valore da verificare</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsValueMySqlDateTime(ByVal oConnection As Connection, ByVal oValue As Object) As Boolean

        Dim bResult As Boolean

        ' A Nothing connection is treated like a MySQL connection, so the type-name test still
        ' runs.
        If oConnection Is Nothing OrElse oConnection.ProviderType = ProviderTypeEnum.MySQL Then
            ' The test compares TypeName of the value, which is its runtime class name. DBNull is
            ' excluded before that.
            bResult = Not IsDBNull(oValue) AndAlso TypeName(oValue) = StringTable.ReadPackedString(102976)
        Else
            bResult = False
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Stabilisce se la data corrisponde al valore minimo
    ''' </summary>
    ''' <param name="oDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsMinValueDate(ByVal oDate As DateTime) As Boolean

        ' DateTime.Equals compares ticks only, so a MinValue of any DateTimeKind returns True.
        Return oDate.Equals(DateTime.MinValue)

    End Function

    ''' <summary>
    ''' Riduce un valore Long all'intervallo di un Integer
    ''' </summary>
    ''' <param name="lValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ClampToInt(ByVal lValue As Long) As Integer

        Dim iResult As Integer

        ' Negative input clamps to 0 rather than Integer.MinValue. For example, -5 gives 0 and
        ' 3000000000 gives 2147483647.
        If lValue < 0L Then
            iResult = 0
        ElseIf lValue > Integer.MaxValue Then
            iResult = Integer.MaxValue
        Else
            iResult = CInt(lValue)
        End If

        Return iResult

    End Function

    ''' <summary>
    ''' Converte un valore in stringa, stringa vuota se DBNull
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ToStringOrEmpty(ByVal oValue As Object) As String

        Dim sResult As String

        ' DBNull becomes an empty string. Any other value goes through CStr, which throws for
        ' types it cannot convert.
        If IsDBNull(oValue) Then
            sResult = String.Empty
        Else
            sResult = CStr(oValue)
        End If

        Return sResult

    End Function

    ''' <summary>
    ''' Applica il limite di righe all'istruzione sql in funzione del provider
    ''' </summary>
    ''' <param name="sQuery">istruzione sql</param>
    ''' <param name="ProviderType">provider utilizzato</param>
    ''' <param name="iMaxRows">numero massimo di righe</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ApplyRowLimit(ByVal sQuery As String, ByVal ProviderType As ProviderTypeEnum, ByVal iMaxRows As Integer) As String

        Dim sResult As String = sQuery

        ' When iMaxRows is zero or negative, the query is returned unchanged.
        If iMaxRows > 0 Then

            Dim sLeft As String = String.Empty
            Dim sRight As String = String.Empty
            Dim iPos As Integer = 0
            Dim iPosFrom As Integer = 0

            ' The query must be at least six characters long, or Substring throws. The row-limit
            ' keyword goes in after the first six characters, so for Access, MSSQL and Firebird
            ' the query is expected to start with a six-letter keyword.
            sLeft = sResult.Substring(0, 6)
            sRight = sResult.Substring(6)

            If ProviderType = ProviderTypeEnum.Access Or ProviderType = ProviderTypeEnum.MSSQL Then
                sResult = sLeft & StringTable.ReadPackedString(108777) & iMaxRows.ToString() & sRight
            ElseIf ProviderType = ProviderTypeEnum.Firebird Then
                sResult = sLeft & StringTable.ReadPackedString(108788) & iMaxRows.ToString() & sRight
            End If

            ' The search runs on an upper-cased copy. Because ToUpper keeps the string length, the
            ' positions found still apply to sResult.
            iPos = sResult.ToUpper().IndexOf(StringTable.ReadPackedString(83577))

            ' When the marker is found, the seven characters starting at iPos are replaced with
            ' the same marker text.
            If iPos > -1 Then
                sLeft = sResult.Substring(0, iPos)
                sRight = sResult.Substring(iPos + 7)
                sResult = sLeft & StringTable.ReadPackedString(83577)
                sResult &= sRight
            Else
                iPosFrom = sResult.ToUpper().IndexOf(StringTable.ReadPackedString(107132))

                If iPosFrom = -1 Then
                    iPosFrom = sResult.ToUpper().IndexOf(StringTable.ReadPackedString(107153))

                    If iPosFrom = -1 Then
                        iPosFrom = sResult.ToUpper().IndexOf(StringTable.ReadPackedString(91245))
                    End If
                End If

                If iPosFrom > -1 Then
                    sLeft = sResult.Substring(0, iPosFrom)
                    sRight = sResult.Substring(iPosFrom)
                    sResult = sLeft & sRight
                End If
            End If

            ' MySQL, PostgreSQL and SQLite take the limit as a trailing clause instead. Any
            ' provider not named in either branch gets no row limit from this method.
            If ProviderType = ProviderTypeEnum.MySQL OrElse ProviderType = ProviderTypeEnum.PostgreSql OrElse ProviderType = ProviderTypeEnum.SQLite Then
                sResult = sResult & StringTable.ReadPackedString(108803) & iMaxRows.ToString()
            End If

        End If

        Return sResult

    End Function

    ''' <summary>
    ''' Stabilisce se il Recordset e' valido
    ''' </summary>
    ''' <param name="oRecordset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RecValid(ByVal oRecordset As Recordset) As Boolean

        Dim bResult As Boolean

        ' A Nothing recordset counts as not valid, and IsValid is never called on it.
        If oRecordset IsNot Nothing Then
            bResult = oRecordset.IsValid()
        Else
            bResult = False
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Funzione che restituisce un'espressione sql da un valore di campo
    ''' </summary>
    ''' <param name="FieldValue"></param>
    ''' <param name="FieldType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SqlValueExpression(FieldValue As Object, FieldType As DataTypeEnum) As String

        Return SqlValueExpression(FieldValue, FieldType, False)

    End Function

End Class
End Namespace
