' Stand-in for the product's hidden string table, which is not in this repository.
' ReadPackedString reads and decodes nothing: it returns a marker naming the key, "«offset»",
' that can never be mistaken for real text.
Namespace About

    Friend NotInheritable Class StringTable

        Public Shared Function ReadPackedString(ByVal offset As Integer) As String
            Return "«" & offset & "»"
        End Function

    End Class

End Namespace
