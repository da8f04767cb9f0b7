' Enumerations shared across the data layer for connection settings, command kinds, record
' searching, key actions, comparisons, case conversion and column data types.
Namespace Brarevia.NetData
 Public Enum ConnectionStringValueTypeEnum
  [String]
  [Integer]
  [Boolean]
 End Enum

 Public Enum CommandTypeEnum
  [Select]
  Insert
  Update
  Delete
 End Enum

 Public Enum FindRecordEnum
  ''' <summary>
  ''' Values match the AD_SEARCH constants named beside them, so they must not be renumbered.
  ''' </summary>
  SearchStart = 2      'AD_SEARCH_FIRST
  SearchEnd = 3        'AD_SEARCH_LAST
  SearchBackward = -1  'AD_SEARCH_BACKWARD
  SearchForward = 1    'AD_SEARCH_FORWARD
 End Enum

 Public Enum ForeignKeyActionEnum
  NoAction
  Cascade
  SetNull
 End Enum

 Public Enum CompareValueEnum
  IsMinor = -1
  IsEqual = 0
  IsMajor = 1
 End Enum

 Public Enum ConvertCaseEnum
  None
  Lower
  Upper
 End Enum

 Public Enum DataTypeEnum
  ''' <summary>
  ''' dtDate and dtTime both map to DateTime, and dtText and dtMemo both map to String, so the CLR
  ''' type alone cannot pick a member.
  ''' </summary>
  dtShort = 2 'System.Int16 
  dtInteger = 3 'System.Int32 
  dtSingle = 4 'System.Single 
  dtDouble = 5 'System.Double 
  dtDecimal = 6 'System.Decimal 
  dtDate = 7 'System.DateTime 
  dtBoolean = 11 'System.Boolean 
  dtLong = 20 'System.Int64 
  dtGuid = 72 '(16) System.Guid 
  dtTime = 134 'System.DateTime 
  dtText = 202 'System.String 
  dtMemo = 203 'System.String 
  dtBinary = 205 'System.Byte[] 
 End Enum

End Namespace
