' Maps a .NET column type to the library's DataTypeEnum, optionally refined by provider column
' metadata. Both overloads switch on Type.Name, so only the simple type name counts, and any name
' not listed becomes dtBinary. The first overload uses the size alone. The second also reads
' UseUnicode and ProviderType from the IConnectionSettings argument to refine dates, integral
' numerics stored as booleans, and unmatched types. Neither overload keeps state, so calls need no
' particular order.
Namespace Brarevia.NetData
Partial Public Class DataShared

#Region "Data Type"

  ''' <summary>
  ''' Gibt den Datentyp anhand des .NET Types zurück
  ''' </summary>
  Friend Overloads Shared Function MapToDataType(ByVal Type As System.Type, ByVal Size As Integer) As DataTypeEnum

    ' Matching is on the simple name without namespace, so a type is recognised only if its Name
    ' equals one of these literals exactly.
    Select Case Type.Name
      Case "Boolean" : Return DataTypeEnum.dtBoolean
      Case "String", "VarChar", "NVarChar"
        ' Only sizes from 1 through 255 give dtText; Size 0, a negative size or 256 all give
        ' dtMemo. For example, an unknown length reported as 0 becomes a memo.
        If Size >= 1 And Size <= 255 Then Return DataTypeEnum.dtText
        Return DataTypeEnum.dtMemo
      Case "Date", "DateTime" : Return DataTypeEnum.dtDate
      Case "Time", "TimeSpan" : Return DataTypeEnum.dtTime
      Case "Decimal" : Return DataTypeEnum.dtDecimal
      Case "Double" : Return DataTypeEnum.dtDouble
      Case "Integer", "Int32", "DWord" : Return DataTypeEnum.dtInteger
      Case "Long", "Long64", "Int64" : Return DataTypeEnum.dtLong
      Case "Short", "Int16" : Return DataTypeEnum.dtShort
      Case "Single" : Return DataTypeEnum.dtSingle
      Case "Guid" : Return DataTypeEnum.dtGuid
      Case Else
        ' Any other name, such as "Byte[]" for a byte array, maps to dtBinary.
        Return DataTypeEnum.dtBinary
    End Select

  End Function

  ''' <summary>
  ''' Gibt den Datentyp anhand des .NET Types zurück
  ''' </summary>
  Friend Overloads Shared Function MapToDataType(ByVal TypeContainer As About.IConnectionSettings, ByVal Type As System.Type, ByVal providerTypeCode As Integer, ByVal Size As Integer, ByVal Precision As Integer, ByVal Scale As Integer) As DataTypeEnum

    ' Type.Name decides first; the provider and the providerTypeCode, Precision and Scale values only
    ' refine Date, Decimal, integer and unmatched types.
    Select Case Type.Name
      ' TypeContainer is read only in the String, Date, Decimal, Int32, Int16 and fallback
      ' branches; Boolean, Time, Double, Int64, Single and Guid return without touching it.
      Case "Boolean" : Return DataTypeEnum.dtBoolean
      Case "String", "VarChar", "NVarChar"
        ' With UseUnicode the text limit widens to 765, so Size 500 gives dtText here but dtMemo
        ' under the 255 limit below.
        If TypeContainer.UseUnicode Then
          If Size >= 1 And Size <= 765 Then Return DataTypeEnum.dtText
          Return DataTypeEnum.dtMemo
        Else
          If Size >= 1 And Size <= 255 Then Return DataTypeEnum.dtText
          Return DataTypeEnum.dtMemo
        End If
      Case "Date", "DateTime"
        ' Only Firebird and PostgreSQL consult providerTypeCode here; MSSQL and every other
        ' provider yield dtDate.
        Select Case TypeContainer.ProviderType
          Case ProviderTypeEnum.MSSQL
            Return DataTypeEnum.dtDate
          Case ProviderTypeEnum.Firebird
            ' providerTypeCode is compared with provider-specific codes; only 14 turns a Firebird date into
            ' dtTime.
            If providerTypeCode = 14 Then
              Return DataTypeEnum.dtTime
            Else
              Return DataTypeEnum.dtDate
            End If
          Case ProviderTypeEnum.PostgreSql
            ' As with Firebird, a single code (1083) switches a PostgreSQL date to dtTime, and any
            ' other code stays dtDate.
            If providerTypeCode = 1083 Then
              Return DataTypeEnum.dtTime
            Else
              Return DataTypeEnum.dtDate
            End If
          Case Else
            Return DataTypeEnum.dtDate
        End Select
      Case "Time", "TimeSpan" : Return DataTypeEnum.dtTime
      Case "Decimal"
        ' SQLite treats Precision 1 with Scale 0 as a boolean, and Firebird treats Precision 4
        ' with Scale 0 as one. For example, Firebird Decimal(4,0) gives dtBoolean, while
        ' Decimal(4,2) gives dtDecimal.
        Select Case TypeContainer.ProviderType
          Case ProviderTypeEnum.SQLite
            If Precision = 1 AndAlso Scale = 0 Then
              Return DataTypeEnum.dtBoolean
            Else
              Return DataTypeEnum.dtDecimal
            End If
          Case ProviderTypeEnum.Firebird
            If Precision = 4 AndAlso Scale = 0 Then
              Return DataTypeEnum.dtBoolean
            Else
              Return DataTypeEnum.dtDecimal
            End If
          Case Else
            Return DataTypeEnum.dtDecimal
        End Select
      Case "Double" : Return DataTypeEnum.dtDouble
      Case "Integer", "Int32", "DWord"
        ' The same precision and scale rule as for Decimal applies to Int32, and the MySQL branch
        ' returns dtInteger just as Case Else does.
        Select Case TypeContainer.ProviderType
          Case ProviderTypeEnum.SQLite
            If Precision = 1 AndAlso Scale = 0 Then
              Return DataTypeEnum.dtBoolean
            Else
              Return DataTypeEnum.dtInteger
            End If
          Case ProviderTypeEnum.MySQL
            Return DataTypeEnum.dtInteger
          Case ProviderTypeEnum.Firebird
            If Precision = 4 AndAlso Scale = 0 Then
              Return DataTypeEnum.dtBoolean
            Else
              Return DataTypeEnum.dtInteger
            End If
          Case Else
            Return DataTypeEnum.dtInteger
        End Select
      ' Int64 maps to dtLong for every provider, with no boolean refinement.
      Case "Long", "Long64", "Int64" : Return DataTypeEnum.dtLong
      Case "Short", "Int16"
        Select Case TypeContainer.ProviderType
          Case ProviderTypeEnum.SQLite
            If Precision = 1 AndAlso Scale = 0 Then
              Return DataTypeEnum.dtBoolean
            Else
              Return DataTypeEnum.dtShort
            End If
          Case ProviderTypeEnum.MySQL
            ' For MySQL, providerTypeCode 16 alone turns an Int16 into dtBoolean, regardless of
            ' precision and scale.
            If providerTypeCode = 16 Then Return DataTypeEnum.dtBoolean
            Return DataTypeEnum.dtShort
          Case ProviderTypeEnum.Firebird
            If Precision = 4 AndAlso Scale = 0 Then
              Return DataTypeEnum.dtBoolean
            Else
              Return DataTypeEnum.dtShort
            End If
          Case Else
            Return DataTypeEnum.dtShort
        End Select
      Case "Single" : Return DataTypeEnum.dtSingle
      Case "Guid" : Return DataTypeEnum.dtGuid
      Case Else
        ' Unmatched types become dtBinary, except that SQLite code 13 yields dtSingle.
        Select Case TypeContainer.ProviderType
          Case ProviderTypeEnum.SQLite
            If providerTypeCode = 13 Then
              Return DataTypeEnum.dtSingle
            Else
              Return DataTypeEnum.dtBinary
            End If
          Case Else
            Return DataTypeEnum.dtBinary
        End Select
    End Select

  End Function

#End Region

End Class
End Namespace
