' Computes the standard reflected CRC-32 of a string. InitCrc32 fills a 256-entry table from the
' polynomial and returns the start value. AddCrc32 folds each character's byte through that table
' with no final inversion, so calls can be chained, and GetCrc32 applies the final all-ones XOR.
' GenCrc32 runs the three in order, building the table first when the flag is False.
Option Strict Off
Option Explicit On

Module CRC
    '
    ' CRC32 Constants
    '
    Const Crc32Seed As Integer = &HEDB88320
    Dim Crc32Precondition As Integer
    Dim Crc32Table(255) As Integer
    Dim Crc32TableInitialized As Boolean

    Public Function InitCrc32(Optional ByVal Seed As Integer = Crc32Seed, Optional ByVal Precondition As Integer = &HFFFFFFFF) As Integer
        Dim Index As Integer
        Dim Item As Integer
        Dim Counter As Integer

        On Error Resume Next
        For Item = 0 To 255
            Counter = Item
            For Index = 0 To 7
                ' Emulates an unsigned right shift on a signed Integer: clearing bit 0 makes the
                ' division exact, \ 2 keeps the sign, and the mask clears it, so &H80000001
                ' becomes &H80000000, then &HC0000000, then &H40000000.
                Dim Bit As Integer = Counter And &HFFFFFFFE
                Bit = Bit \ 2
                Bit = Bit And &H7FFFFFFF
                If Counter And 1 Then
                    Counter = Bit Xor Seed
                Else
                    Counter = Bit
                End If
            Next Index
            Crc32Table(Item) = Counter
        Next Item
        InitCrc32 = Precondition
    End Function

    Public Function AddCrc32(ByVal Item As String, ByVal Crc32 As Integer) As _
        Integer
        Dim CharByte As Byte
        Dim Index As Integer
        Dim Shifted As Integer
        Dim Modulo As Integer
        Dim Lookup As Integer

        On Error Resume Next

        For Index = 1 To Len(Item)
            CharByte = Asc(Mid(Item, Index, 1))
            Shifted = Crc32 And &HFFFFFF00
            ' \ binds tighter than And, so this is a logical shift right by 8 with the top byte
            ' cleared.
            Shifted = Shifted \ &H100 And &HFFFFFF
            Modulo = Crc32 And &HFF
            Modulo = Modulo Xor CharByte
            Lookup = Crc32Table(Modulo)
            Crc32 = Shifted Xor Lookup
        Next
        AddCrc32 = Crc32

    End Function

    Public Function GetCrc32(ByVal Crc32 As Integer) As Integer
        ' Returns a 32 bit Crc from a precondition Crc
        On Error Resume Next
        GetCrc32 = Crc32 Xor &HFFFFFFFF
    End Function

    Public Function GenCrc32(ByVal data As String) As Integer
        If Crc32TableInitialized = False Then
            Crc32Precondition = InitCrc32(Crc32Seed, &HFFFFFFFF)
        End If
        Dim Crc32 As Integer
        On Error Resume Next
        Crc32 = Crc32Precondition
        Crc32 = AddCrc32(data, Crc32)
        GenCrc32 = GetCrc32(Crc32)
    End Function

End Module
