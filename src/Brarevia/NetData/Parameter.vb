' Turns either an ADODB parameter or an ADO.NET DbParameter into one read-only snapshot with a
' common shape. The constructor reads type, direction, name, size and value from the source once,
' and the public properties only return those captured fields. For ADODB sources the numeric ADO
' data type is translated through DataTypeToDbType, and the ADO direction enum is mapped to
' System.Data.ParameterDirection.
Imports System.Data.Common
Imports ADODB
Imports ADODB.DataTypeEnum

Namespace Brarevia.NetData

  ''' <summary>
  ''' Generic parameter class
  ''' </summary>
  Public NotInheritable Class Parameter

#Region " Declarations"

    Private l_DbType As System.Data.DbType
    Private l_Direction As System.Data.ParameterDirection
    Private l_ParameterName As String
    Private l_Size As Integer
    Private l_Value As Object

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The isAdo flag alone picks the cast; if cParameter is not of the matching type, CType throws
    ''' InvalidCastException and no instance is created. The constructor is Friend, so only code in
    ''' this assembly can build these objects.
    ''' </summary>
    Friend Sub New(ByVal cParameter As Object, ByVal isAdo As Boolean)
      If isAdo Then
        Dim l_ParameterX As ADODB.Parameter = CType(cParameter, ADODB.Parameter)
        ' The ADO Type is converted to Integer so it can be compared with the DataTypeEnum
        ' constants in the helper's Select Case.
        l_DbType = DataTypeToDbType(CType(l_ParameterX.Type, Integer))
        Select Case l_ParameterX.Direction
          Case ParameterDirectionEnum.adParamInput
            l_Direction = System.Data.ParameterDirection.Input
          Case ParameterDirectionEnum.adParamOutput
            l_Direction = System.Data.ParameterDirection.Output
          Case ParameterDirectionEnum.adParamInputOutput
            l_Direction = System.Data.ParameterDirection.InputOutput
          Case ParameterDirectionEnum.adParamReturnValue
            l_Direction = System.Data.ParameterDirection.ReturnValue
          ' Any direction value outside the four listed ones is treated as InputOutput rather than
          ' raising an error.
          Case Else
            l_Direction = System.Data.ParameterDirection.InputOutput
        End Select

        l_ParameterName = l_ParameterX.Name
        l_Size = l_ParameterX.Size
        ' The value is read at construction time; later reads of Value return this captured value
        ' and do not consult the source parameter again.
        l_Value = l_ParameterX.Value
        l_ParameterX = Nothing
      Else
        ' DbParameter already exposes DbType and ParameterDirection, so this branch copies them
        ' directly with no translation.
        Dim l_ParameterX As DbParameter = CType(cParameter, DbParameter)
        l_DbType = l_ParameterX.DbType
        l_Direction = l_ParameterX.Direction
        l_ParameterName = l_ParameterX.ParameterName
        l_Size = l_ParameterX.Size
        l_Value = l_ParameterX.Value
        l_ParameterX = Nothing
      End If
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Every property is read-only and returns the field set by the constructor, so an instance
    ''' does not change after it is built.
    ''' </summary>
    Public ReadOnly Property DbType() As System.Data.DbType
      Get
        Return l_DbType
      End Get
    End Property

    Public ReadOnly Property Direction() As System.Data.ParameterDirection
      Get
        Return l_Direction
      End Get
    End Property

    Public ReadOnly Property Name() As String
      Get
        Return l_ParameterName
      End Get
    End Property

    Public ReadOnly Property Size() As Integer
      Get
        Return l_Size
      End Get
    End Property

    Public ReadOnly Property Value() As Object
      Get
        Return l_Value
      End Get
    End Property

#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Translates an ADO DataTypeEnum code to the closest DbType; for example a parameter whose
    ''' Type is adCurrency arrives here as its integer value and matches the adCurrency/adDecimal
    ''' case, giving DbType.Decimal.
    ''' </summary>
    Private Function DataTypeToDbType(ByVal p_DataType As Integer) As System.Data.DbType
      Select Case p_DataType
        Case Is = adArray
          Return System.Data.DbType.Object

        Case Is = adSmallInt
          Return System.Data.DbType.Int16

        Case Is = adBoolean
          Return System.Data.DbType.Boolean

        Case Is = adBinary, adLongVarBinary, adVarBinary
          Return System.Data.DbType.Binary

        Case Is = adChapter
          Return System.Data.DbType.Object

        Case Is = adChar
          Return System.Data.DbType.AnsiStringFixedLength

        Case Is = adCurrency, adDecimal
          Return System.Data.DbType.Decimal

        ' All ADO date and timestamp kinds collapse to DateTime; only adDBTime further down maps
        ' to Time.
        Case Is = adDate, adDBDate, adDBTimeStamp
          Return System.Data.DbType.DateTime

        Case Is = adDouble
          Return System.Data.DbType.Double

        Case Is = adEmpty
          Return System.Data.DbType.Object

        Case Is = adError
          Return System.Data.DbType.Object

        Case Is = adFileTime
          Return System.Data.DbType.DateTime

        Case Is = adGUID
          Return System.Data.DbType.Guid

        Case Is = adIDispatch
          Return System.Data.DbType.Object

        Case Is = adInteger
          Return System.Data.DbType.Int32

        ' adBSTR is grouped with the narrow character types and yields AnsiString, while the wide
        ' character types at adVarWChar and adWChar yield String.
        Case Is = adBSTR, adVarChar, adLongVarChar
          Return System.Data.DbType.AnsiString

        Case Is = adNumeric, adVarNumeric
          Return System.Data.DbType.VarNumeric

        Case Is = adIUnknown, adVariant, adPropVariant
          Return System.Data.DbType.Object

        Case Is = adLongVarWChar, adVarWChar
          Return System.Data.DbType.String

        Case Is = adSingle
          Return System.Data.DbType.Single

        ' adTinyInt maps to the signed SByte, while adUnsignedTinyInt below maps to Byte.
        Case Is = adTinyInt
          Return System.Data.DbType.SByte

        Case Is = adUnsignedBigInt
          Return System.Data.DbType.UInt64

        Case Is = adUnsignedInt
          Return System.Data.DbType.UInt32

        Case Is = adUnsignedSmallInt
          Return System.Data.DbType.UInt16

        Case Is = adUnsignedTinyInt
          Return System.Data.DbType.Byte

        Case Is = adUserDefined
          Return System.Data.DbType.Object

        Case Is = adVector
          Return System.Data.DbType.Object

        Case Is = adWChar
          Return System.Data.DbType.String

        Case Is = adDBTime
          Return System.Data.DbType.Time
        Case Is = adBigInt
          Return System.Data.DbType.Int64

        ' Any code not listed falls back to Object, so the mapping never throws and always returns
        ' some DbType.
        Case Else
          Return System.Data.DbType.Object

      End Select
    End Function

#End Region

  End Class

End Namespace
