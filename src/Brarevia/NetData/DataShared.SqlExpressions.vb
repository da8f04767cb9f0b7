' Builds SQL text fragments from typed field values. SqlValueExpression first formats the value
' with FormatFieldValue, then applies a rule chosen by FieldType: numbers fall back to a fixed
' literal when empty, dates and times are wrapped in a delimiter, text has a packed delimiter
' string escaped before being wrapped, and booleans are wrapped between two different packed
' strings. The SqlWhereExpression overloads only fill in defaults for the operator, the null check
' and a final flag before calling the six-argument overload.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Brarevia.NetData
Partial Public Class DataShared
	
	
	''' <summary>
	''' FullDateTime is used in two places: here by FormatFieldValue, and in the dtDate branch,
	''' where it picks between two output formats.
	''' </summary>
	Public Shared Function SqlValueExpression(ByVal FieldValue As Object, ByVal FieldType As DataTypeEnum, ByVal FullDateTime As Boolean) As String
		
		Dim sValue As String
		
		' Every branch below works on this formatted text, not on the raw object. A FieldType with
		' no matching Case returns it unchanged.
		sValue = FormatFieldValue(FieldValue, FieldType, FullDateTime)
		
		Select Case FieldType
			Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtLong
				' The marker is compared after ToUpper, so its case in the input does not matter.
				' An empty or marked value becomes a fixed literal rather than staying blank.
				If sValue.Length = 0 OrElse sValue.ToUpper = StringResources.StringTable.ReadPackedString(36363) Then
					sValue = StringResources.StringTable.ReadPackedString(2384)
				End If
				
			Case DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal
				If sValue.Length = 0 OrElse sValue.ToUpper = StringResources.StringTable.ReadPackedString(36363) Then
					sValue = StringResources.StringTable.ReadPackedString(2384)
				End If
				' A value that begins with this packed prefix gets the same fallback literal
				' placed in front of it.
				If sValue.StartsWith(StringResources.StringTable.ReadPackedString(87845)) Then
					sValue = StringResources.StringTable.ReadPackedString(2384) & sValue
				End If
				 
			Case DataTypeEnum.dtTime
				
				' Empty or marked times become the marker itself, with no delimiters; other values
				' are re-formatted by FormatTimeValue first.
				If sValue.Length = 0 OrElse sValue.ToUpper = StringResources.StringTable.ReadPackedString(36363) Then
					sValue = StringResources.StringTable.ReadPackedString(36363)
				Else
					sValue = StringResources.StringTable.ReadPackedString(83876) & FormatTimeValue(sValue) & StringResources.StringTable.ReadPackedString(83876)
				End If
				
			Case DataTypeEnum.dtDate
				
				If sValue.Length = 0 OrElse sValue.ToUpper = StringResources.StringTable.ReadPackedString(36363) Then
					sValue = StringResources.StringTable.ReadPackedString(36363)
				Else
					If FullDateTime Then
						' CDate parses sValue using the current culture, and the text is then
						' written with InvariantCulture. Text that cannot be parsed makes CDate
						' throw.
						sValue = StringResources.StringTable.ReadPackedString(83876) & CDate(sValue).ToString(StringResources.StringTable.ReadPackedString(108870), System.Globalization.CultureInfo.InvariantCulture) & StringResources.StringTable.ReadPackedString(83876)
					Else
						sValue = StringResources.StringTable.ReadPackedString(83876) & CDate(sValue).ToString(StringResources.StringTable.ReadPackedString(93122), System.Globalization.CultureInfo.InvariantCulture) & StringResources.StringTable.ReadPackedString(83876)
					End If
				End If
				
			Case DataTypeEnum.dtGuid, DataTypeEnum.dtText, DataTypeEnum.dtMemo
				
				' There is no length check here, so an empty or marked value still comes back
				' wrapped in the delimiter.
				If sValue.ToUpper = StringResources.StringTable.ReadPackedString(36363) Then sValue = String.Empty
				' Every occurrence of the delimiter inside the value is replaced by two
				' apostrophes before the value is wrapped.
				sValue = sValue.Replace(StringResources.StringTable.ReadPackedString(78539), New String("'"c, 2))
				sValue = StringResources.StringTable.ReadPackedString(78539) & sValue & StringResources.StringTable.ReadPackedString(78539)
				
			Case DataTypeEnum.dtBoolean
				
				If sValue.Length = 0 OrElse sValue.ToUpper = StringResources.StringTable.ReadPackedString(36363) Then
					sValue = StringResources.StringTable.ReadPackedString(2384)
				Else
					' Non-empty values pass through unchanged between the two wrapper strings.
					sValue = StringResources.StringTable.ReadPackedString(108818) & sValue & StringResources.StringTable.ReadPackedString(108835)
				End If
				
		End Select
		
		Return sValue
		
	End Function
	
	
	''' <summary>
	''' Defaults are a packed operator string, CheckNull True, and False for the last flag.
	''' </summary>
	Public Shared Function SqlWhereExpression(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object) As String
		Return SqlWhereExpression(sExpression, FieldType, FieldValue, StringResources.StringTable.ReadPackedString(899), True, False)
	End Function
	
	Public Shared Function SqlWhereExpression(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object, ByVal OperatorType As String) As String
		Return SqlWhereExpression(sExpression, FieldType, FieldValue, OperatorType, True, False)
	End Function
	
	''' <summary>
	''' Only fills in False for the final argument.
	''' </summary>
	Public Shared Function SqlWhereExpression(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object, ByVal OperatorType As String, ByVal CheckNull As Boolean) As String
		Return SqlWhereExpression(sExpression, FieldType, FieldValue, OperatorType, CheckNull, False)
	End Function
End Class
End Namespace
