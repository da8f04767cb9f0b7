' Decodes a stream that begins with a small header into a byte array, decrypting it with DES
' and/or inflating it with Deflate as the header's flag byte directs. DecodeStream does the work
' and reuses two shared MemoryStream buffers for the intermediate results, so concurrent calls
' must go through DecodeSynchronized, which holds a shared lock around it. DecodeWithFallback
' wraps the locked call and, if it throws, calls DecodeStream once more without the lock. The
' stream must be positioned at the header and must support Length and Position.
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Reflection

Namespace About

    ''' <summary>
    ''' Callers reach this through its shared members; instances carry no state.
    ''' </summary>
    Friend Class EmbeddedDataDecoder

        ' In order to increase performance we used some static objects instead of creating ones
        ' every time we read some config.....
        Private Shared ReadOnly syncRoot As Object
        ''' <summary>
        ''' Integer.MaxValue and Integer.MinValue act as markers in the capacity branches, meaning
        ''' "size the buffer from the input length".
        ''' </summary>
        Private Shared ReadOnly decryptCapacity As Integer
        Private Shared ReadOnly decompressCapacity As Integer
        ''' <summary>
        ''' Shared across all calls, so its contents are only valid until the next decode.
        ''' </summary>
        Private Shared ReadOnly decryptBuffer As MemoryStream = Nothing
        Private Shared ReadOnly decompressBuffer As MemoryStream = Nothing
        Private Shared ReadOnly keyValue As Byte

        Shared Sub New()
            decryptCapacity = Integer.MaxValue
            decompressCapacity = Integer.MinValue
            ' Created with capacity zero; it grows as data is written.
            decryptBuffer = New MemoryStream(0)
            decompressBuffer = New MemoryStream(0)
            syncRoot = New Object
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ' Private Method
        Private Shared Function GetAssemblyShortName(ByVal targetAssembly As Assembly) As String
            Dim fullName As String = targetAssembly.FullName
            Dim commaIndex As Integer = fullName.IndexOf(","c)
            If (commaIndex >= 0) Then fullName = fullName.Substring(0, commaIndex)
            Return fullName
        End Function

        Private Shared Function GetPublicKeyToken(ByVal targetAssembly As Assembly) As Byte()
            Try
                Dim fullName As String = targetAssembly.FullName
                Dim tokenIndex As Integer = fullName.IndexOf("PublicKeyToken=")

                If (tokenIndex < 0) Then tokenIndex = fullName.IndexOf("publickeytoken=")
                If (tokenIndex >= 0) Then
                    ' Skips the 15 characters of "PublicKeyToken="; a following "n" or "N" marks a
                    ' null token.
                    tokenIndex += 15
                    If (fullName.Chars(tokenIndex) <> "n"c And fullName.Chars(tokenIndex) <> "N"c) Then
                        ' Parses 16 hex digits, for example "0011223344556677", which after the
                        ' reverse below gives bytes 00 11 22 33 44 55 66 77 on a little-endian
                        ' machine.
                        Dim tokenText As String = fullName.Substring(tokenIndex, 16)
                        Dim tokenValue As Long = Long.Parse(tokenText, Globalization.NumberStyles.HexNumber)
                        Dim tokenBytes() As Byte = BitConverter.GetBytes(tokenValue)

                        Array.Reverse(tokenBytes)
                        Return tokenBytes
                    Else
                        Return Nothing
                    End If
                End If
            Catch
            End Try

            ' Reached when no token text is found or when any parsing step throws.
            Return Nothing
        End Function

        Friend Shared Function DecodeSynchronized(ByVal input As Stream) As Byte()
            Dim mResult As Byte()
            SyncLock syncRoot
                mResult = DecodeStream(97, input)
            End SyncLock
            Return mResult
        End Function

        Friend Shared Function DecodeWithFallback(ByVal keyCode As Long, ByVal input As Stream) As Byte()
            Try
                ' If this throws, the stream is left wherever the failed attempt stopped.
                Return DecodeSynchronized(input)
            Catch
                Return DecodeStream(97, input)
            End Try
        End Function

        Friend Shared Function DecodeStream(ByVal keyCode As Long, ByVal source As Object) As Byte()

            Dim input As Stream = TryCast(source, Stream)
            Dim originalStream As Stream = input
            Dim result As MemoryStream = Nothing

            ' Skip the first 3 bytes
            For i = 1 To 4 - 1
                ' Skips the first three header bytes; the fourth is the flag byte.
                input.ReadByte()
            Next i

            ' The flag byte is stored inverted. For example 245 (F5) becomes FF0A, so bits 2 and 8
            ' are set and both steps run. At end of stream ReadByte gives -1, which masks to FFFF
            ' and inverts to 0, so neither step runs.
            Dim flags As UShort = CUShort(input.ReadByte() And &HFFFF)
            flags = Not flags

            ' Decrypt (if needed)
            If ((flags And 2) <> 0) Then

                Dim des As New DESCryptoServiceProvider
                Dim iv(7) As Byte

                ' Layout after the flag byte: an 8-byte IV, an 8-byte key, then the ciphertext.
                Dim ivRead As Integer = input.Read(iv, 0, 8)
                des.IV = iv

                Dim key(7) As Byte
                Dim keyRead As Integer = input.Read(key, 0, 8)

                Dim bIsAllZero As Boolean = True
                For Each b As Byte In key
                    If b <> Nothing Then
                        bIsAllZero = False
                        Exit For
                    End If
                Next

                ' If all eight key bytes are zero, the key is taken from the executing assembly's
                ' public key token instead.
                If bIsAllZero Then
                    key = GetPublicKeyToken(System.Reflection.Assembly.GetExecutingAssembly())
                End If

                des.Key = key

                If decryptBuffer Is Nothing Then
                    If (decryptCapacity = Integer.MaxValue) Then
                        decryptBuffer.Capacity = CInt(input.Length)
                    Else
                        decryptBuffer.Capacity = decryptCapacity
                    End If
                End If

                decryptBuffer.Position = 0
                decryptBuffer.SetLength(0)

                Dim cryptoTransform As ICryptoTransform = des.CreateDecryptor
                Dim inputBlockSize As Integer = cryptoTransform.InputBlockSize
                Dim outputBlockSize As Integer = cryptoTransform.OutputBlockSize
                Dim outputBlock(cryptoTransform.OutputBlockSize - 1) As Byte
                Dim inputBlock(cryptoTransform.InputBlockSize - 1) As Byte
                Dim position As Integer = input.Position
                Dim transformed As Integer
                ' Uses "<" rather than "<=" so the last block, even when full, goes to
                ' TransformFinalBlock, which removes the padding. For example, with ciphertext at
                ' 20 to 35 and length 36, one block is read in the loop and the final 8 bytes are
                ' read after it.
                While position + inputBlockSize < input.Length
                    Dim bytesRead As Integer = input.Read(inputBlock, 0, inputBlockSize)
                    transformed = cryptoTransform.TransformBlock(inputBlock, 0, inputBlockSize, outputBlock, 0)
                    decryptBuffer.Write(outputBlock, 0, transformed)
                    position += inputBlockSize
                End While
                Dim lastRead As Integer = input.Read(inputBlock, 0, CType(input.Length - position, Integer))
                Dim finalBlock() As Byte = cryptoTransform.TransformFinalBlock(inputBlock, 0, CType(input.Length - position, Integer))
                decryptBuffer.Write(finalBlock, 0, finalBlock.Length)
                ' Later steps read the decrypted bytes from the start of the shared buffer.
                input = decryptBuffer
                input.Position = 0
                result = decryptBuffer
            End If

            ' Decompress (if needed)
            If ((flags And 8) <> 0) Then

                If decompressBuffer Is Nothing Then
                    If (decompressCapacity = Integer.MinValue) Then
                        decompressBuffer.Capacity = (CInt(input.Length) * 2)
                    Else
                        decompressBuffer.Capacity = decompressCapacity
                    End If
                End If

                decompressBuffer.Position = 0
                decompressBuffer.SetLength(0)
                ' Reads either the decrypted buffer or the original stream after the header.
                Dim deflateStream As New DeflateStream(input, CompressionMode.Decompress)
                Dim len, nLen As Integer
                Dim buf(999) As Byte
                nLen = buf.Length
                Do
                    len = deflateStream.Read(buf, 0, nLen)
                    If len > 0 Then
                        decompressBuffer.Write(buf, 0, len)
                    End If
                Loop While len >= nLen
                result = decompressBuffer
            End If

            ' Return the data
            If result IsNot Nothing Then
                ' ToArray copies the shared buffer, so the returned array is unaffected by later
                ' decodes.
                Return result.ToArray

            Else
                ' Neither flag set: returns the bytes remaining after the header unchanged.
                Dim data(originalStream.Length - originalStream.Position - 1) As Byte
                Dim dataRead As Integer = originalStream.Read(data, 0, data.Length)
                Return data
            End If

        End Function

    End Class

End Namespace
