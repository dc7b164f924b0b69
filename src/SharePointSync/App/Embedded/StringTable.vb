' Unpacks byte blocks that carry their own header, either stored raw or compressed with an
' LZ-style scheme of control bits, back references and byte runs. Decompress sizes a buffer from
' the header and hands it to DecompressInto. DecompressInto reads the header through
' GetCompressedLength and GetDecompressedLength, then either copies the payload or passes it to
' DecodeBlock. Two header layouts are recognised: a long one that starts with a fixed 4-byte
' signature, and a short one whose first byte holds flag bits. All multi-byte fields are
' little-endian and are read through ReadUInt.
Namespace App.Embedded
    Partial Friend NotInheritable Class StringTable
        ''' <summary>
        ''' Allocates exactly the decompressed length found in the header at offset 0, so a header
        ''' with length 0 yields an empty array; if DecompressInto does not accept the header, the
        ''' zero-filled buffer is still returned.
        ''' </summary>
        Friend Shared Function Decompress(ByVal data As Byte()) As Byte()
            Dim result As Byte() = New Byte(GetDecompressedLength(data, 0) - 1) {}
            DecompressInto(data, 0, result, 0)
            Return result
        End Function

        ''' <summary>
        ''' Reads size bytes as a little-endian unsigned value, so bytes 0x34 0x12 with size 2 give
        ''' 0x1234; any size other than 1 to 4 returns 0.
        ''' </summary>
        Friend Shared Function ReadUInt(ByVal data As Byte(), ByVal offset As Integer, ByVal size As Integer) As UInteger
            Select Case size
                Case 4
                    Return CUInt(data(offset)) + (CUInt(data(offset + 1)) << 8) + (CUInt(data(offset + 2)) << 16) + (CUInt(data(offset + 3)) << 24)
                Case 3
                    Return CUInt(data(offset)) + (CUInt(data(offset + 1)) << 8) + (CUInt(data(offset + 2)) << 16)
                Case 2
                    Return CUInt(data(offset)) + (CUInt(data(offset + 1)) << 8)
                Case 1
                    Return CUInt(data(offset))
            End Select
            Return 0UI
        End Function

        ''' <summary>
        ''' Copies one byte at a time from low to high index, and DecodeBlock relies on this when
        ''' source and destination are the same array and the regions overlap: bytes written earlier
        ''' are read again, so a back reference with offset 1 and length 4 repeats the previous byte
        ''' four times. A block copy with move semantics would not reproduce that pattern.
        ''' </summary>
        Friend Shared Sub CopyBytes(ByVal source As Byte(), ByVal sourceIndex As Integer, ByVal destination As Byte(), ByVal destinationIndex As Integer, ByVal count As Integer)
            For index As Integer = 0 To count - 1
                destination(destinationIndex + index) = source(sourceIndex + index)
            Next
        End Sub

        ''' <summary>
        ''' In the short header, bit 1 of the first byte selects 4-byte length fields instead of
        ''' 1-byte ones; the compressed size follows the flag byte and the decompressed size follows
        ''' that. With flag 0x01 the lengths are bytes 1 and 2; with flag 0x03 they are bytes 1 to 4
        ''' and 5 to 8. The long header keeps the decompressed size at offset 12.
        ''' </summary>
        Friend Shared Function GetDecompressedLength(ByVal data As Byte(), ByVal offset As Integer) As Integer
            If ReadUInt(data, offset, 4) <> 961696590UI Then
                Dim headerSize As Integer = If((data(offset) And 2) = 2, 4, 1)
                Dim length As UInteger = ReadUInt(data, offset + headerSize + 1, headerSize)
                Return CInt(length And (&HFFFFFFFFUI >> ((4 - headerSize) * 8)))
            End If
            Return CInt(ReadUInt(data, offset + 12, 4))
        End Function

        ''' <summary>
        ''' Reads the compressed size from the same header: at offset 1 in the short form, or at
        ''' offset 8 in the long form.
        ''' </summary>
        Friend Shared Function GetCompressedLength(ByVal data As Byte(), ByVal offset As Integer) As Integer
            If ReadUInt(data, offset, 4) <> 961696590UI Then
                Dim headerSize As Integer = If((data(offset) And 2) = 2, 4, 1)
                Dim length As UInteger = ReadUInt(data, offset + 1, headerSize)
                Return CInt(length And (&HFFFFFFFFUI >> ((4 - headerSize) * 8)))
            End If
            Return CInt(ReadUInt(data, offset + 8, 4))
        End Function

        ''' <summary>
        ''' Decodes compressed bytes into destination until exactly length bytes are written. A
        ''' 32-bit control word supplies one bit per token: a set bit means a back reference or a
        ''' byte run, and a clear bit means literals. A control value of 1 means its bits are used
        ''' up, and the next four source bytes form a new word.
        ''' </summary>
        Friend Shared Sub DecodeBlock(ByVal source As Byte(), ByVal sourceIndex As Integer, ByVal compressedSize As Integer, ByVal destination As Byte(), ByVal destinationIndex As Integer, ByVal length As Integer)
            Dim sourcePos As Integer = sourceIndex
            Dim destPos As Integer = destinationIndex
            Dim destEnd As Integer = destinationIndex + length
            Dim destLimit As Integer = destEnd - 3
            Dim control As UInteger = 1UI
            If compressedSize = 0 OrElse length = 0 Then
                Return
            End If
            ' Outputs of three bytes or fewer are stored as plain bytes after one skipped control
            ' word, because the four-byte literal write below would not fit.
            If destPos >= destLimit Then
                sourcePos += 4
                While destPos < destEnd
                    destination(destPos) = source(sourcePos)
                    destPos += 1
                    sourcePos += 1
                End While
                Return
            End If
            Do
                If control = 1UI Then
                    control = ReadUInt(source, sourcePos, 4)
                    sourcePos += 4
                End If
                ' Four bytes are always fetched, but each token keeps only the bits it uses, and
                ' sourcePos advances by the token's real size.
                Dim fetch As UInteger = ReadUInt(source, sourcePos, 4)
                If (control And 1UI) = 1UI Then
                    control >>= 1
                    Dim matchOffset As UInteger
                    ' The low bits of the token select its form: 00 is one byte with a 6-bit
                    ' offset, 01 is two bytes with a 14-bit offset, and both copy 3 bytes. 10 is
                    ' two bytes with a 10-bit offset and a 4-bit length plus 3. For example, token
                    ' byte 0x14 ends in 00 and copies 3 bytes from 5 back.
                    If (fetch And 3UI) = 0UI Then
                        matchOffset = (fetch And 255UI) >> 2
                        CopyBytes(destination, destPos - CInt(matchOffset), destination, destPos, 3)
                        destPos += 3
                        sourcePos += 1
                    ElseIf (fetch And 2UI) = 0UI Then
                        matchOffset = (fetch And 65535UI) >> 2
                        CopyBytes(destination, destPos - CInt(matchOffset), destination, destPos, 3)
                        destPos += 3
                        sourcePos += 2
                    Else
                        Dim matchLength As UInteger
                        If (fetch And 1UI) = 0UI Then
                            matchOffset = (fetch And 65535UI) >> 6
                            matchLength = ((fetch >> 2) And 15UI) + 3UI
                            CopyBytes(destination, destPos - CInt(matchOffset), destination, destPos, CInt(matchLength))
                            destPos += CInt(matchLength)
                            sourcePos += 2
                        ElseIf (fetch And 4UI) = 0UI Then
                            matchOffset = (fetch And 16777215UI) >> 8
                            matchLength = ((fetch >> 3) And 31UI) + 3UI
                            CopyBytes(destination, destPos - CInt(matchOffset), destination, destPos, CInt(matchLength))
                            destPos += CInt(matchLength)
                            sourcePos += 3
                        ElseIf (fetch And 8UI) = 0UI Then
                            matchOffset = fetch >> 15
                            If matchOffset <> 0UI Then
                                matchLength = ((fetch >> 4) And 2047UI) + 3UI
                                sourcePos += 4
                            Else
                                matchLength = ReadUInt(source, sourcePos + 4, 4)
                                matchOffset = ReadUInt(source, sourcePos + 8, 4)
                                sourcePos += 12
                            End If
                            CopyBytes(destination, destPos - CInt(matchOffset), destination, destPos, CInt(matchLength))
                            destPos += CInt(matchLength)
                        Else
                            Dim fillByte As Byte = CByte((fetch >> 16) And 255UI)
                            matchLength = (fetch >> 4) And 4095UI
                            If matchLength <> 0UI Then
                                sourcePos += 3
                            Else
                                matchLength = ReadUInt(source, sourcePos + 3, 4)
                                sourcePos += 7
                            End If
                            For fillIndex As Long = 0 To CLng(matchLength) - 1
                                destination(destPos) = fillByte
                                destPos += 1
                            Next
                        End If
                    End If
                Else
                    ' Four source bytes are copied at once, and only literalCount of them are kept
                    ' by advancing; later output overwrites the rest. literalCount is the number
                    ' of clear bits at the bottom of control, capped at 4, so a low nibble of 1000
                    ' gives 3 literals and 0000 gives 4.
                    CopyBytes(source, sourcePos, destination, destPos, 4)
                    Dim literalBits As Integer = CInt(control And 15UI)
                    Dim literalCount As Integer = 0
                    If literalBits Mod 2 = 0 Then
                        literalBits \= 2
                        If literalBits Mod 2 > 0 Then
                            literalCount = 1
                        Else
                            literalBits \= 2
                            literalCount = If(literalBits Mod 2 > 0, 2, If(literalBits = 0, 4, 3))
                        End If
                    End If
                    destPos += literalCount
                    sourcePos += literalCount
                    control >>= literalCount
                    ' destLimit is destEnd minus 3, so the four-byte write stays inside the output
                    ' only while destPos is below it; from there on, the tail loop finishes byte
                    ' by byte.
                    If destPos >= destLimit Then
                        Exit Do
                    End If
                End If
            Loop
            ' The remaining bytes are literals copied one at a time, each using one control bit.
            ' An exhausted control word is skipped in the source and replaced by 0x80000000, which
            ' takes 31 more shifts to read as exhausted again.
            While destPos < destEnd
                If control = 1UI Then
                    sourcePos += 4
                    control = &H80000000UI
                End If
                If 1 > destinationIndex + length - destPos Then
                    Return
                End If
                destination(destPos) = source(sourcePos)
                destPos += 1
                sourcePos += 1
                control >>= 1
            End While
        End Sub

        ''' <summary>
        ''' Returns the number of bytes written, or 0 when the decompressed length is 0 or the
        ''' header is not recognised. The caller must supply a destination with room for the full
        ''' decompressed length from destinationIndex onward.
        ''' </summary>
        Friend Shared Function DecompressInto(ByVal source As Byte(), ByVal sourceIndex As Integer, ByVal destination As Byte(), ByVal destinationIndex As Integer) As Integer
            Dim compressedSize As Integer = GetCompressedLength(source, sourceIndex)
            Dim length As Integer = GetDecompressedLength(source, sourceIndex)
            If length = 0 Then
                Return 0
            End If
            ' Long header: a value of 1 at offset 16 means the payload at offset 32 is compressed,
            ' and any other value means it is stored as is.
            If ReadUInt(source, sourceIndex, 4) = 961696590UI Then
                If ReadUInt(source, sourceIndex + 16, 4) <> 1UI Then
                    CopyBytes(source, sourceIndex + 32, destination, destinationIndex, length)
                Else
                    DecodeBlock(source, sourceIndex + 32, compressedSize, destination, destinationIndex, length)
                End If
                Return length
            End If
            ' The short header is accepted only when the six high bits of the flag byte are clear.
            ' Bit 0 marks compressed data, and the payload starts after the flag byte and both
            ' length fields, at offset 3 or 9.
            If (source(sourceIndex) And 252) = 0 Then
                Dim fieldSize As Integer = If((source(sourceIndex) And 2) = 2, 4, 1)
                Dim headerSize As Integer = 2 * fieldSize + 1
                If (source(sourceIndex) And 1) = 1 Then
                    DecodeBlock(source, sourceIndex + headerSize, compressedSize, destination, destinationIndex, length)
                Else
                    CopyBytes(source, sourceIndex + headerSize, destination, destinationIndex, length)
                End If
                Return length
            End If
            Return 0
        End Function
    End Class
End Namespace
