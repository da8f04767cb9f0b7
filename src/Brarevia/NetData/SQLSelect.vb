' Builds the text of a SQL SELECT statement from fields, tables, joins, filter, grouping, having
' and ordering parts held as instance state, and runs it through the connection to get a
' Recordset. Callers first supply a connection through a constructor or Init, then add items to
' Tables and set or add the other parts. SQL validates that state and writes the clauses in a
' fixed order into one reused StringBuilder, and Execute hands the finished text to the
' connection. BuildFrom writes the table part in one of two layouts, chosen by the connection's
' StandardJoins flag: bracketed JOIN ... ON clauses, or a comma-style table list with the join
' conditions written afterwards using plus-sign markers for outer joins. Keywords, separators and
' error messages all come from the project resources, and identifiers pass through the
' connection's FormatSQL and FormatTableName.
Imports System.Text
Imports ADODB

Namespace Brarevia.NetData
    Public NotInheritable Class SQLSelect

        'Private members
        Private m_oConnection As Connection
        ''' <summary>
        ''' Starts as the all-fields resource; AddField treats this value (after trimming) as a
        ''' placeholder and replaces it with the first real field instead of appending to it.
        ''' </summary>
        Private m_sFields As String = My.Resources.SQLAllFields
        Private m_sGroupBy As String = String.Empty
        Private m_sHaving As String = String.Empty
        ''' <summary>
        ''' When True, every table expression BuildFrom writes, in both join layouts, goes through
        ''' the connection's FormatTableName instead of being appended as built.
        ''' </summary>
        Private m_bNoLock As Boolean = False
        Private m_sOrderBy As String = String.Empty
        ''' <summary>
        ''' One buffer reused by every SQL call: SQL resets its length to zero and BuildFrom appends
        ''' into it, so a statement must be fully built before another SQL call on the same instance
        ''' starts.
        ''' </summary>
        Private m_SQLStatement As New StringBuilder(1024)
        ''' <summary>
        ''' Replaced by Init, so a collection obtained from Tables before a later Init call no
        ''' longer feeds the statement.
        ''' </summary>
        Private m_oTables As SQLTables
        Private m_sWhere As String = String.Empty

        ''' <summary>
        ''' Leaves the connection unset, so SQL (and therefore Execute) throws until Init supplies
        ''' one; the table collection here is built from the default-tables resource and gets no
        ''' alias prefix.
        ''' </summary>
        Public Sub New()
            m_oTables = New SQLTables(My.Resources.SQLTablesDefault)
        End Sub

        Public Sub New(ByVal oConnection As Connection)
            ' Same as Init with NoLock off; Init also resets every clause part to its default.
            Init(oConnection, False)
        End Sub

        Public Sub New(ByVal oConnection As Connection, ByVal bNoLock As Boolean)
            Init(oConnection, bNoLock)
        End Sub

        ''' <summary>
        ''' Uses client cursors, zero for both the record limit and the initial fetch size, and no
        ''' async fetch or bind mode.
        ''' </summary>
        Public Function Execute() As Recordset
            Return Execute(True, 0, False, 0, False)
        End Function

        Public Function Execute(ByVal bClientCursors As Boolean) As Recordset
            Return Execute(bClientCursors, 0, False, 0, False)
        End Function

        Public Function Execute(ByVal bClientCursors As Boolean, ByVal iMaxRecords As Integer) As Recordset
            Return Execute(bClientCursors, iMaxRecords, False, 0, False)
        End Function

        ''' <summary>
        ''' Builds the plain SELECT text (not union, not distinct) on every call, so any
        ''' ValidStatement exception surfaces here; the text and options are passed unchanged to the
        ''' connection's Recordset.
        ''' </summary>
        Public Function Execute(ByVal bClientCursors As Boolean, ByVal iMaxRecords As Integer, ByVal bAsyncFetch As Boolean, ByVal iInitialFetchSize As Integer, ByVal bBindMode As Boolean) As Recordset
            Return m_oConnection.Recordset(Me.SQL, bClientCursors, iMaxRecords, bAsyncFetch, iInitialFetchSize, bBindMode)
        End Function

        Public Function SQL() As String
            Return SQL(False, False)
        End Function

        Public Function SQL(ByVal bUnionSelect As Boolean) As String
            Return SQL(bUnionSelect, False)
        End Function

        ''' <summary>
        ''' Clause order is fixed: select prefix, fields, from, tables and joins, where, group by,
        ''' having, order by; each optional clause is written only when its text is non-empty, so
        ''' Nothing and "" both leave it out.
        ''' </summary>
        Public Function SQL(ByVal bUnionSelect As Boolean, ByVal bDistinct As Boolean) As String
            ' ValidStatement throws instead of returning False, so a missing connection, table or
            ' field list ends the call with its resource message.
            If Me.ValidStatement = False Then
                SQL = String.Empty
                Exit Function
            End If
            m_SQLStatement.Length = 0

            ' Four prefixes cover the distinct and union combinations; for union selects the
            ' connection's StandardUnionAll picks between the All and NoAll resources. Example:
            ' bUnionSelect True, bDistinct False on a connection without StandardUnionAll writes
            ' SQLSelectNoAll.
            If bDistinct = True Then
                If bUnionSelect = True Then
                    If m_oConnection.StandardUnionAll Then
                        m_SQLStatement.Append(My.Resources.SQLSelectDistinctAll)
                    Else
                        m_SQLStatement.Append(My.Resources.SQLSelectDistinctNoAll)
                    End If
                Else
                    m_SQLStatement.Append(My.Resources.SQLSelectDistinct)
                End If
            Else
                If bUnionSelect = True Then
                    If m_oConnection.StandardUnionAll Then
                        m_SQLStatement.Append(My.Resources.SQLSelectAll)
                    Else
                        m_SQLStatement.Append(My.Resources.SQLSelectNoAll)
                    End If
                Else
                    m_SQLStatement.Append(My.Resources.SQLSelect)
                End If
            End If

            m_SQLStatement.Append(m_sFields)
            m_SQLStatement.Append(My.Resources.SQLSelectFrom)

            ' BuildFrom sets this only in the non-standard layout, and only after it has written
            ' join conditions into the statement; join type plays no part, so inner joins raise it
            ' too.
            Dim bHasLeftOrRightJoins As Boolean = False
            BuildFrom(bHasLeftOrRightJoins)
            If Not String.IsNullOrEmpty(m_sWhere) Then
                ' With join conditions already written, the user filter is introduced by the
                ' left/right-join resource and followed by the closing-bracket resource instead of
                ' using the plain WHERE resource.
                If bHasLeftOrRightJoins Then
                    m_SQLStatement.Append(My.Resources.SQLSelectWhereLeftRightJoin)
                    m_SQLStatement.Append(m_sWhere)
                    m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOnBrClose)
                Else
                    m_SQLStatement.Append(My.Resources.SQLSelectWhere)
                    m_SQLStatement.Append(m_sWhere)
                End If
            End If
            If Not String.IsNullOrEmpty(m_sGroupBy) Then
                m_SQLStatement.Append(My.Resources.SQLSelectGroupBy)
                m_SQLStatement.Append(m_sGroupBy)
            End If
            If Not String.IsNullOrEmpty(m_sHaving) Then
                m_SQLStatement.Append(My.Resources.SQLSelectHaving)
                m_SQLStatement.Append(m_sHaving)
            End If
            If Not String.IsNullOrEmpty(m_sOrderBy) Then
                m_SQLStatement.Append(My.Resources.SQLOrderBy)
                m_SQLStatement.Append(m_sOrderBy)
            End If

            Return m_SQLStatement.ToString
        End Function

        ''' <summary>
        ''' Checks in order connection, tables, fields and throws a plain Exception with the
        ''' resource message for the first one missing; it returns only True.
        ''' </summary>
        Private Function ValidStatement() As Boolean
            If m_oConnection Is Nothing Then
                Throw New Exception(My.Resources.ErrSQLSelectConnection)
            End If
            If m_oTables.Count = 0 Then
                Throw New Exception(My.Resources.ErrSQLSelectNotables)
            End If
            If m_sFields.Length = 0 Then
                Throw New Exception(My.Resources.ErrSQLSelectNoField)
            End If
            Return True
        End Function

        Public Sub AddField(ByVal sFieldExpression As String)
            AddField(sFieldExpression, False)
        End Sub

        Public Sub AddField(ByVal sFieldExpression As String, ByVal bAddToGroupBy As Boolean)
            ' Nothing and "" are ignored, so no empty entry or stray separator is added.
            If String.IsNullOrEmpty(sFieldExpression) Then Exit Sub
            Dim sTempFields As String = m_sFields.Trim()
            ' Example: with Fields at the all-fields default, AddField("a") then AddField("b")
            ' yields "a", the separator resource, then "b"; the default is dropped rather than
            ' kept beside named fields.
            If sTempFields = My.Resources.SQLAllFields OrElse sTempFields.Length = 0 Then
                m_sFields = sFieldExpression
            Else
                m_sFields &= My.Resources.SQLFieldSeparator & sFieldExpression
            End If
            If bAddToGroupBy Then
                Me.AddFieldGroupBy(sFieldExpression)
            End If
        End Sub

        ''' <summary>
        ''' Appends with the same separator as AddField; a blank or whitespace-only current value is
        ''' replaced rather than extended.
        ''' </summary>
        Public Sub AddFieldGroupBy(ByVal sFieldExpression As String)
            If String.IsNullOrEmpty(sFieldExpression) Then Exit Sub
            If m_sGroupBy.Trim().Length = 0 Then
                m_sGroupBy = sFieldExpression
            Else
                m_sGroupBy &= My.Resources.SQLFieldSeparator & sFieldExpression
            End If
        End Sub

        Public Sub AddFieldOrderBy(ByVal sFieldExpression As String)
            If String.IsNullOrEmpty(sFieldExpression) Then Exit Sub
            If m_sOrderBy.Trim().Length = 0 Then
                m_sOrderBy = sFieldExpression
            Else
                m_sOrderBy &= My.Resources.SQLFieldSeparator & sFieldExpression
            End If
        End Sub

        Public Sub Init(ByVal oConnection As Connection)
            Init(oConnection, False)
        End Sub

        ''' <summary>
        ''' Requires a non-null connection, since its TableAliasPrefix is copied onto the new, empty
        ''' table collection; every clause part returns to its default, so one instance can be
        ''' reused for a new statement.
        ''' </summary>
        Public Sub Init(ByVal oConnection As Connection, ByVal bNoLock As Boolean)
            m_oConnection = oConnection
            m_oTables = New SQLTables(String.Empty)
            m_oTables.TableAliasPrefix = oConnection.TableAliasPrefix
            m_sFields = My.Resources.SQLAllFields
            m_sGroupBy = String.Empty
            m_sHaving = String.Empty
            m_sOrderBy = String.Empty
            m_sWhere = String.Empty
            m_bNoLock = bNoLock
        End Sub

        'STANDARD JOIN BUILD
        Private Sub BuildFrom(ByRef bHasLeftOrRightJoins As Boolean)

            ' Output flag starts False; the standard layout never raises it.
            bHasLeftOrRightJoins = False

            If m_oTables.Count = 0 Then Exit Sub

            ' The standard layout writes only the first item's TableName; every item, the first
            ' included, then adds its JoinTable with a join keyword and ON conditions, so
            ' TableName on later items is not used here.
            If m_oConnection.StandardJoins Then

                'SQL STANDARD TABLE JOINS

                'OPEN BRACKETS FOR ALL JOINS EXCEPT THE FIRST ONE
                m_SQLStatement.Append(New String("("c, m_oTables.Count - 1))

                Dim iTb, iJoin As Integer
                Dim oTable As SQLTable
                Dim sTableExpr As String
                Dim sJoinTableExpr As String
                Dim saJoinFields() As String
                Dim iJoinCount As Integer
                Dim eJoinType As JoinTypeEnum

                ' Example with three items that each have a JoinTable: two opening brackets, then
                ' the first table, item 0's join, a closing bracket, item 1's join, a closing
                ' bracket, then item 2's join; the brackets balance only when every item before
                ' the last has a JoinTable.
                For iTb = 0 To m_oTables.Count - 1
                    oTable = m_oTables.Item(iTb)
                    If iTb = 0 Then
                        sTableExpr = String.Empty

                        ' An aliased name is formatted in two parts with the connection's
                        ' TableAliasPrefix between them; every table expression in this method
                        ' follows the same pattern.
                        If oTable.TableNameContainsAlias() Then
                            sTableExpr &= m_oConnection.FormatSQL(oTable.TableNameBeforeAlias())
                            'Add TableAliasPrefix if set
                            sTableExpr &= m_oConnection.TableAliasPrefix
                            sTableExpr &= m_oConnection.FormatSQL(oTable.TableNameAfterAlias())
                        Else
                            sTableExpr &= m_oConnection.FormatSQL(oTable.TableName)
                        End If

                        If (m_bNoLock) Then
                            m_SQLStatement.Append(m_oConnection.FormatTableName(sTableExpr, False))
                        Else
                            m_SQLStatement.Append(sTableExpr)
                        End If
                    End If

                    If oTable.JoinTable.Length > 0 Then

                        eJoinType = oTable.JoinType
                        ' Only these three join types write a join keyword.
                        Select Case eJoinType
                            Case JoinTypeEnum.InnerJoin
                                m_SQLStatement.Append(My.Resources.SQLSelectStdInnerJoin)
                            Case JoinTypeEnum.LeftJoin
                                m_SQLStatement.Append(My.Resources.SQLSelectStdLeftJoin)
                            Case JoinTypeEnum.RightJoin
                                m_SQLStatement.Append(My.Resources.SQLSelectStdRightJoin)
                        End Select

                        sJoinTableExpr = String.Empty

                        If oTable.JoinTableContainsAlias() Then
                            sJoinTableExpr &= m_oConnection.FormatSQL(oTable.JoinTableBeforeAlias())
                            'Add TableAliasPrefix if set
                            sJoinTableExpr &= m_oConnection.TableAliasPrefix
                            sJoinTableExpr &= m_oConnection.FormatSQL(oTable.JoinTableAfterAlias())
                        Else
                            sJoinTableExpr &= m_oConnection.FormatSQL(oTable.JoinTable)
                        End If

                        If (m_bNoLock) Then
                            m_SQLStatement.Append(m_oConnection.FormatTableName(sJoinTableExpr, False))
                        Else
                            m_SQLStatement.Append(sJoinTableExpr)
                        End If

                        m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOn)
                        ' Conditions are split on the join-on-and resource; with more than one
                        ' they get an opening bracket and each is followed by the join-and
                        ' resource, whose tail is then cut back.
                        saJoinFields = Split(oTable.JoinFields, My.Resources.SQLSelectStdJoinOnAnd)
                        iJoinCount = saJoinFields.Length
                        If iJoinCount > 1 Then
                            m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOnBrOpen)
                        End If
                        For iJoin = 0 To iJoinCount - 1
                            m_SQLStatement.Append( _
                                saJoinFields(iJoin))
                            If iJoinCount > 1 Then
                                m_SQLStatement.Append(My.Resources.SQLSelectStdJoinAnd)
                            End If
                        Next
                        If iJoinCount > 1 Then
                            ' Drops the separator after the last condition except its first
                            ' character, the bracket that closes SQLSelectStdJoinOnBrOpen.
                            m_SQLStatement.Length = m_SQLStatement.Length - 6
                        End If
                        ' Closes one of the brackets opened before the first table, once for each
                        ' join item except the last.
                        If m_oTables.Count > 0 Then
                            If iTb < m_oTables.Count - 1 Then
                                m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOnBrClose)
                            End If
                        End If
                    End If
                Next
            Else
                ' Non-standard layout: a comma-style list of distinct tables, then all join
                ' conditions after the where resource. Names are compared uppercased, so a table
                ' repeated with different casing is listed once; the key is the raw name, alias
                ' text included.
                Dim alreadyInList As New List(Of String)
                'ORACLE TABLE JOINS
                For iTb As Integer = 0 To m_oTables.Count - 1
                    Dim t As SQLTable = m_oTables(iTb)
                    ' Table
                    If Not alreadyInList.Contains(t.TableName.ToUpper()) Then
                        alreadyInList.Add(t.TableName.ToUpper())
                        Dim tableExpr As String = String.Empty

                        If t.TableNameContainsAlias() Then
                            tableExpr &= m_oConnection.FormatSQL(t.TableNameBeforeAlias())
                            'Add TableAliasPrefix if set
                            tableExpr &= m_oConnection.TableAliasPrefix
                            tableExpr &= m_oConnection.FormatSQL(t.TableNameAfterAlias())
                        Else
                            tableExpr &= m_oConnection.FormatSQL(t.TableName)
                        End If

                        If m_bNoLock Then
                            m_SQLStatement.Append(m_oConnection.FormatTableName(tableExpr, False))
                        Else
                            m_SQLStatement.Append(tableExpr)
                        End If
                        m_SQLStatement.Append(My.Resources.SQLFieldSeparator)
                    End If
                Next
                ' Join tables not already listed are added after all TableName entries, using the
                ' same case-insensitive check.
                For iTb As Integer = 0 To m_oTables.Count - 1
                    Dim t As SQLTable = m_oTables(iTb)
                    ' Join
                    If t.JoinTable.Length > 0 AndAlso Not alreadyInList.Contains(t.JoinTable.ToUpper()) Then
                        alreadyInList.Add(t.JoinTable.ToUpper())
                        Dim joinTableExpr As String = String.Empty
                        If t.JoinTableContainsAlias() Then
                            joinTableExpr &= m_oConnection.FormatSQL(t.JoinTableBeforeAlias())
                            'Add TableAliasPrefix if set
                            joinTableExpr &= m_oConnection.TableAliasPrefix
                            joinTableExpr &= m_oConnection.FormatSQL(t.JoinTableAfterAlias())
                        Else
                            joinTableExpr &= m_oConnection.FormatSQL(t.JoinTable)
                        End If

                        If m_bNoLock Then
                            m_SQLStatement.Append(m_oConnection.FormatTableName(joinTableExpr, False))
                        Else
                            m_SQLStatement.Append(joinTableExpr)
                        End If
                        m_SQLStatement.Append(My.Resources.SQLFieldSeparator)
                    End If
                Next
                'Remove the trailing ", "
                m_SQLStatement.Length = m_SQLStatement.Length - 2

                ' Written whenever this layout runs, whether or not any item has join conditions.
                m_SQLStatement.Append(My.Resources.SQLSelectOraJoinWhere)

                'Find if at least one join field exists
                For iTb As Integer = 0 To m_oTables.Count - 1
                    ' Writes the join-on lead-in once, for the first item with both a JoinTable
                    ' and JoinFields, and raises the flag SQL uses to pick its where lead-in.
                    Dim t As SQLTable = m_oTables.Item(iTb)
                    If t.JoinTable.Length > 0 Then
                        If t.JoinFields.Length > 0 Then
                            m_SQLStatement.Append(My.Resources.SQLSelectOraJoinOn)
                            bHasLeftOrRightJoins = True
                            Exit For
                        End If
                    End If
                Next

                'ORACLE JOINS MUST BE ADDED ON WHERE PART
                Dim oTable As SQLTable
                Dim saJoinClauses() As String
                Dim saJoinFields() As String
                Dim iJoinClauseCount As Integer

                For iTb As Integer = 0 To m_oTables.Count - 1
                    oTable = m_oTables.Item(iTb)
                    If oTable.JoinTable.Length > 0 Then
                        saJoinClauses = Split(oTable.JoinFields, My.Resources.SQLSelectStdJoinOnAnd)
                        iJoinClauseCount = saJoinClauses.Length
                        If iJoinClauseCount > 1 Then
                            m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOnBrOpen)
                        End If
                        For iJoin As Integer = 0 To iJoinClauseCount - 1
                            ' Each clause must contain the SQLEq resource: the two sides are read
                            ' from elements 0 and 1, and a clause without it has no element 1.
                            saJoinFields = Split(saJoinClauses(iJoin), My.Resources.SQLEq)
                            Dim sField1 As String = saJoinFields(0)
                            Dim sField2 As String = saJoinFields(1)

                            ' A left join puts the plus-sign resource after the second side and a
                            ' right join after the first; inner joins leave both bare. Example: a
                            ' LeftJoin clause with sides X and Y is written as a bracketed X, the
                            ' SQLSelectOraEq resource, then Y followed by the plus sign.
                            Select Case oTable.JoinType
                                Case JoinTypeEnum.LeftJoin
                                    sField2 = sField2 & My.Resources.SQLSelectOraPlusSign
                                Case JoinTypeEnum.RightJoin
                                    sField1 = sField1 & My.Resources.SQLSelectOraPlusSign
                                Case JoinTypeEnum.InnerJoin
                            End Select
                            ' Each condition gets its own brackets; when one item has several,
                            ' they are also wrapped together and joined by the join-and resource.
                            m_SQLStatement.Append( _
                                My.Resources.SQLSelectStdJoinOnBrOpen)
                            m_SQLStatement.Append(sField1)
                            m_SQLStatement.Append(My.Resources.SQLSelectOraEq)
                            m_SQLStatement.Append(sField2)
                            m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOnBrClose)
                            If iJoinClauseCount > 1 Then
                                m_SQLStatement.Append(My.Resources.SQLSelectOraJoinAnd)
                            End If
                        Next
                        If iJoinClauseCount > 1 Then
                            'Remove the trailing " And "
                            m_SQLStatement.Length = m_SQLStatement.Length - 5
                            m_SQLStatement.Append(My.Resources.SQLSelectStdJoinOnBrClose)
                        End If
                        ' Join items are chained with the join-and resource, written after each
                        ' one except the item at the last index.
                        If m_oTables.Count > 0 Then
                            If iTb < m_oTables.Count - 1 Then
                                m_SQLStatement.Append(My.Resources.SQLSelectOraJoinAnd)
                            End If
                        End If
                    End If
                Next


            End If
        End Sub

        'PROPERTIES


        Public Property Fields() As String
            Get
                Return m_sFields
            End Get
            Set(ByVal Value As String)
                ' Replaces the list directly, bypassing AddField; an empty value makes
                ' ValidStatement throw, while the all-fields default is written as it stands.
                m_sFields = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting replaces any text gathered by AddFieldGroupBy or AddField; later calls append to
        ''' the new value.
        ''' </summary>
        Public Property GroupBy() As String
            Get
                Return m_sGroupBy
            End Get
            Set(ByVal Value As String)
                m_sGroupBy = Value
            End Set
        End Property

        ''' <summary>
        ''' Written after GROUP BY only when non-empty; no other member fills it.
        ''' </summary>
        Public Property Having() As String
            Get
                Return m_sHaving
            End Get
            Set(ByVal Value As String)
                m_sHaving = Value
            End Set
        End Property

        ''' <summary>
        ''' Read each time SQL builds the table part, so it can be changed after Init without
        ''' rebuilding anything else.
        ''' </summary>
        Public Property NoLock() As Boolean
            Get
                Return m_bNoLock
            End Get
            Set(ByVal Value As Boolean)
                m_bNoLock = Value
            End Set
        End Property

        Public Property OrderBy() As String
            Get
                Return m_sOrderBy
            End Get
            Set(ByVal Value As String)
                m_sOrderBy = Value
            End Set
        End Property

        ''' <summary>
        ''' Items are added through this collection; SQL needs at least one before it will build a
        ''' statement.
        ''' </summary>
        Public ReadOnly Property Tables() As SQLTables
            Get
                Return m_oTables
            End Get
        End Property

        ''' <summary>
        ''' Appended as given; only the joined-conditions case in SQL adds text around it.
        ''' </summary>
        Public Property Where() As String
            Get
                Return m_sWhere
            End Get
            Set(ByVal Value As String)
                m_sWhere = Value
            End Set
        End Property

        ''' <summary>
        ''' Set only by the connection-taking constructors and Init.
        ''' </summary>
        Public ReadOnly Property Connection() As Connection
            Get
                Return m_oConnection
            End Get
        End Property
    End Class
End Namespace
