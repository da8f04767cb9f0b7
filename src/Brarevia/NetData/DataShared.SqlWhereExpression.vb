Namespace Brarevia.NetData
Partial Public Class DataShared

#Region "Metodi privati e funzioni di utility"

    ''' <summary>
    ''' Returns one condition string shaped as column, operator, value, sometimes with an added IS
    ''' NULL or IS NOT NULL clause. CheckNull only has an effect for numeric and text types.
    ''' FullDateTime only has an effect for dates.
    ''' </summary>
    Public Shared Function SqlWhereExpression(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object, ByVal OperatorType As String, ByVal CheckNull As Boolean, ByVal FullDateTime As Boolean) As String
        Dim sReturn As String = String.Empty
        Dim sFormat As String

        ' Crea stringa di formattazione per l'istruzione SQL WHERE
        If FieldValue Is Nothing OrElse FieldValue Is DBNull.Value Then
            sFormat = DataShared.NULLVALUE
        Else
            ' FullDateTime is passed to the formatter as well, so date values are formatted and
            ' wrapped with the same setting.
            sFormat = FormatFieldValue(FieldValue, FieldType, FullDateTime)
        End If

        ' Only the type decides the pattern. An operator outside the listed ones always gets the
        ' plain column, operator, value form.
        Select Case FieldType
            Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal, DataTypeEnum.dtLong
                ' Without CheckNull the value is used as given, even when it is NULLVALUE.
                If CheckNull = False Then
                    sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)

                Else
                    ' An equality against a missing value becomes IS NULL, because comparing a
                    ' column with = to NULL never matches a row in SQL.
                    If OperatorType = "=" Then
                        If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                            sReturn = sExpression & " IS NULL"
                        Else
                            sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                        End If
                    Else
                        ' "<>" and "<" with a missing value both become IS NOT NULL.
                        If OperatorType = "<>" OrElse OperatorType = "<" Then
                            If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                                sReturn = sExpression & " IS NOT NULL"
                            Else
                                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                            End If
                        Else


                            ' These operators add an IS NOT NULL guard in front of the comparison.
                            ' Unlike the date and time branches, the value here is not tested for
                            ' NULLVALUE first, so it always goes through SqlValueExpression.
                            If OperatorType = ">" OrElse OperatorType = ">=" OrElse OperatorType = "<=" OrElse OperatorType = "LIKE" OrElse OperatorType = "NOT LIKE" OrElse OperatorType = DataShared.SPECIALLIKE Then
                                sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                            Else
                                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                            End If
                        End If
                    End If
                End If
            Case DataTypeEnum.dtText, DataTypeEnum.dtMemo
                If CheckNull = False Then
                    sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                Else
                    ' With CheckNull, null rows are kept instead of excluded. For example, column
                    ' Name with operator = yields "(Name IS NULL) OR (Name = " followed by the
                    ' wrapped value and ")".
                    sReturn = "(" & sExpression & " IS NULL) OR (" & sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType) & ")"
                End If
            ' Dates ignore CheckNull. FullDateTime only decides whether SqlValueExpression
            ' receives True or False, and the two sub-branches otherwise build the same shapes.
            Case DataTypeEnum.dtDate
                If FullDateTime Then
                    If OperatorType = "=" Then
                        If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                            sReturn = sExpression & " IS NULL"
                        Else
                            sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, FullDateTime)

                        End If
                    Else
                        If OperatorType = "<>" OrElse OperatorType = "<" Then
                            If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                                sReturn = sExpression & " IS NOT NULL"
                            Else
                                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, FullDateTime)
                            End If
                        Else
                            If OperatorType = ">" OrElse OperatorType = ">=" OrElse OperatorType = "<=" OrElse OperatorType = "LIKE" OrElse OperatorType = "NOT LIKE" OrElse OperatorType = DataShared.SPECIALLIKE Then

                                ' With no value, NULLVALUE is appended directly after the operator
                                ' and is not passed through SqlValueExpression.
                                If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                                    sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & DataShared.NULLVALUE
                                Else
                                    sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, FullDateTime)
                                End If
                            Else
                                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, FullDateTime)
                            End If
                        End If
                    End If
                Else
                    ' False is passed explicitly, which matches the FullDateTime value that led to
                    ' this branch.
                    If OperatorType = "=" Then
                        If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                            sReturn = sExpression & " IS NULL"
                        Else
                            sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, False)
                        End If
                    Else
                        If OperatorType = "<>" OrElse OperatorType = "<" Then
                            If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                                sReturn = sExpression & " IS NOT NULL"
                            Else
                                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, False)
                            End If
                        Else
                            If OperatorType = ">" OrElse OperatorType = ">=" OrElse OperatorType = "<=" OrElse OperatorType = "LIKE" OrElse OperatorType = "NOT LIKE" OrElse OperatorType = DataShared.SPECIALLIKE Then
                                If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                                    sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & DataShared.NULLVALUE
                                Else
                                    sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, False)
                                End If
                            Else
                                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType, False)
                            End If
                        End If
                    End If
                End If

            ' Times follow the date pattern but ignore CheckNull. They call the two-argument
            ' SqlValueExpression, so no FullDateTime flag reaches it.
            Case DataTypeEnum.dtTime
                If OperatorType = "=" Then
                    If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                        sReturn = sExpression & " IS NULL"
                    Else
                        sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                    End If
                Else
                    If OperatorType = "<>" OrElse OperatorType = "<" Then
                        If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                            sReturn = sExpression & " IS NOT NULL"
                        Else
                            sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                        End If
                    Else
                        If OperatorType = ">" OrElse OperatorType = ">=" OrElse OperatorType = "<=" OrElse OperatorType = "LIKE" OrElse OperatorType = "NOT LIKE" OrElse OperatorType = DataShared.SPECIALLIKE Then
                            If sFormat.Length = 0 OrElse sFormat = DataShared.NULLVALUE Then
                                sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & DataShared.NULLVALUE
                            Else
                                sReturn = "(" & sExpression & " IS NOT NULL) AND " & sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                            End If
                        Else
                            sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
                        End If
                    End If
                End If
            ' Remaining types get no null handling at all, and CheckNull is ignored.
            Case Else
                sReturn = sExpression & " " & OperatorType & " " & SqlValueExpression(sFormat, FieldType)
        End Select

        Return sReturn
    End Function

    ''' <summary>
    ''' Only DBNull is mapped to False. CType handles everything else, so Nothing also yields False,
    ''' and a value CType cannot convert throws InvalidCastException.
    ''' </summary>
    Friend Shared Function ToBooleanOrFalse(ByVal varValue As Object) As Boolean
        If IsDBNull(varValue) Then
            Return False
        Else
            Return CType(varValue, Boolean)
        End If
    End Function

    ''' <summary>
    ''' CType rounds fractional numbers to even, so 2.5 gives 2 and 3.5 gives 4. A value outside the
    ''' Integer range, such as a Long of 3000000000, throws OverflowException instead of returning
    ''' 0.
    ''' </summary>
    Friend Shared Function ToIntegerOrZero(ByVal varValue As Object) As Integer
        If IsDBNull(varValue) Then
            Return 0
        Else
            Return CType(varValue, Integer)
        End If
    End Function

    ''' <summary>
    ''' Same DBNull-to-zero rule as ToIntegerOrZero, with the wider Long range before an overflow is
    ''' raised.
    ''' </summary>
    Friend Shared Function ToLongOrZero(ByVal varValue As Object) As Long
        If IsDBNull(varValue) Then
            Return 0
        Else
            Return CType(varValue, Long)
        End If
    End Function

    ''' <summary>
    ''' Accepts a Guid as is, and builds one from a String or a Byte array. The Guid constructors
    ''' throw for a string that does not parse or for an array that is not 16 bytes long.
    ''' </summary>
    Friend Shared Function ToGuidOrEmpty(ByVal varValue As Object) As Guid
        If IsDBNull(varValue) Then
            Return Guid.Empty
        Else
            If TypeOf (varValue) Is Guid Then
                Return CType(varValue, Guid)
            Else
                If TypeOf (varValue) Is String Then
                    Return New Guid(CType(varValue, String))
                Else
                    If TypeOf (varValue) Is Byte() Then
                        Return New Guid(CType(varValue, Byte()))
                    Else
                        ' Any other runtime type is rejected, and the message appends the value's
                        ' ToString text.
                        Throw New InvalidCastException("Impossibile convertire l'oggetto specificato in [Guid]: " & varValue.ToString)
                    End If
                End If
            End If
        End If
    End Function

#End Region

End Class
End Namespace
