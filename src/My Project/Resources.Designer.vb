Namespace My.Resources

    ''' <summary>
    ''' Typed access to the SQL texts in Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property SQLAllFields() As String
            Get
                Return ResourceManager.GetString("SQLAllFields")
            End Get
        End Property

        Friend ReadOnly Property SQLTablesDefault() As String
            Get
                Return ResourceManager.GetString("SQLTablesDefault")
            End Get
        End Property

        Friend ReadOnly Property SQLSelect() As String
            Get
                Return ResourceManager.GetString("SQLSelect")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectAll() As String
            Get
                Return ResourceManager.GetString("SQLSelectAll")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectNoAll() As String
            Get
                Return ResourceManager.GetString("SQLSelectNoAll")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectDistinct() As String
            Get
                Return ResourceManager.GetString("SQLSelectDistinct")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectDistinctAll() As String
            Get
                Return ResourceManager.GetString("SQLSelectDistinctAll")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectDistinctNoAll() As String
            Get
                Return ResourceManager.GetString("SQLSelectDistinctNoAll")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectFrom() As String
            Get
                Return ResourceManager.GetString("SQLSelectFrom")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectWhere() As String
            Get
                Return ResourceManager.GetString("SQLSelectWhere")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectWhereLeftRightJoin() As String
            Get
                Return ResourceManager.GetString("SQLSelectWhereLeftRightJoin")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectGroupBy() As String
            Get
                Return ResourceManager.GetString("SQLSelectGroupBy")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectHaving() As String
            Get
                Return ResourceManager.GetString("SQLSelectHaving")
            End Get
        End Property

        Friend ReadOnly Property SQLOrderBy() As String
            Get
                Return ResourceManager.GetString("SQLOrderBy")
            End Get
        End Property

        Friend ReadOnly Property SQLFieldSeparator() As String
            Get
                Return ResourceManager.GetString("SQLFieldSeparator")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdInnerJoin() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdInnerJoin")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdLeftJoin() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdLeftJoin")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdRightJoin() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdRightJoin")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdJoinOn() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdJoinOn")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdJoinOnAnd() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdJoinOnAnd")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdJoinOnBrOpen() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdJoinOnBrOpen")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdJoinOnBrClose() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdJoinOnBrClose")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectStdJoinAnd() As String
            Get
                Return ResourceManager.GetString("SQLSelectStdJoinAnd")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectOraJoinWhere() As String
            Get
                Return ResourceManager.GetString("SQLSelectOraJoinWhere")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectOraJoinOn() As String
            Get
                Return ResourceManager.GetString("SQLSelectOraJoinOn")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectOraJoinAnd() As String
            Get
                Return ResourceManager.GetString("SQLSelectOraJoinAnd")
            End Get
        End Property

        Friend ReadOnly Property SQLEq() As String
            Get
                Return ResourceManager.GetString("SQLEq")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectOraEq() As String
            Get
                Return ResourceManager.GetString("SQLSelectOraEq")
            End Get
        End Property

        Friend ReadOnly Property SQLSelectOraPlusSign() As String
            Get
                Return ResourceManager.GetString("SQLSelectOraPlusSign")
            End Get
        End Property

        Friend ReadOnly Property ErrSQLSelectConnection() As String
            Get
                Return ResourceManager.GetString("ErrSQLSelectConnection")
            End Get
        End Property

        Friend ReadOnly Property ErrSQLSelectNotables() As String
            Get
                Return ResourceManager.GetString("ErrSQLSelectNotables")
            End Get
        End Property

        Friend ReadOnly Property ErrSQLSelectNoField() As String
            Get
                Return ResourceManager.GetString("ErrSQLSelectNoField")
            End Get
        End Property

    End Module

End Namespace
