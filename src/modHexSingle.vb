' Converts a Single to and from an eight-digit hex string using its four-byte binary form.
' Single2Hex writes the value with a BinaryWriter, which is little-endian, and emits the bytes in
' reverse so the most significant byte comes first. Hex2Single puts the digit pairs back in
' reverse order before reading.
Imports System.IO
Friend Module modHexSingle
    Public Function Single2Hex(ByVal var As Single) As String
        Dim tmpVar As String = ""
        Dim memstream As New System.IO.MemoryStream
        Dim binWriter As System.IO.BinaryWriter = New BinaryWriter(memstream)
        Dim bytes() As Byte
        Dim i As Integer
        binWriter.Write(var)
        binWriter.Flush()
        bytes = memstream.ToArray

        ' Walking backwards gives big-endian text: 1.0 is written as bytes 00 00 80 3F and becomes
        ' "3F800000".
        For i = UBound(bytes) To 0 Step -1
            ' Hex drops leading zeros, so byte 5 gives "5" and the padding makes it "05".
            tmpVar = tmpVar & (Hex(bytes(i))).PadLeft(2, "0"c)
        Next

        Return tmpVar
    End Function

    Public Function Hex2Single(ByVal var As String) As Single
        Dim bytes(3) As Byte
        Dim tmpVar As IntPtr = New IntPtr(CLng(Hex2Single))
        ' The first digit pair is the most significant byte, so it goes to index 3 for the
        ' little-endian read. The input needs at least eight hex digits.
        bytes(3) = CByte("&H" & Mid(var, 1, 2))
        bytes(2) = CByte("&H" & Mid(var, 3, 2))
        bytes(1) = CByte("&H" & Mid(var, 5, 2))
        bytes(0) = CByte("&H" & Mid(var, 7, 2))
        Dim binReader As System.IO.BinaryReader = New BinaryReader(New MemoryStream(bytes))
        Hex2Single = binReader.ReadSingle
    End Function

End Module
