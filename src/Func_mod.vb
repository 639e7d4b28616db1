' Conversions and look-ups that device_mod uses on the hex text and the tagged common text.
Module Func_mod

    ' set to 1 when a tag is not in the tagged text
    Public dataError As Integer

    ' two hex characters to 0 .. 255
    Public Function ConvertStrToDec(ByVal hexString As String) As Integer
        Return Convert.ToInt32(hexString, 16)
    End Function

    ' two hex characters to -128 .. 127
    Public Function ConvertStrToSignedDec(ByVal hexString As String) As Integer
        Return Convert.ToSByte(hexString, 16)
    End Function

    ' four hex characters, low byte first, to 0 .. 65535
    Public Function Convert16StrToDec(ByVal hexString As String) As Integer
        Return ConvertStrToDec(hexString.Substring(2, 2)) * 256 + ConvertStrToDec(hexString.Substring(0, 2))
    End Function

    ' where the index-th value (from 0) after the tag starts; a missing tag sets dataError and gives 0
    Public Function GetDataPosition(ByVal dataString As String, ByVal tag As String, ByVal index As Integer) As UInt32
        Dim position As Integer = dataString.IndexOf(tag)
        If position < 0 Then
            dataError = 1
            Return 0
        End If
        position += tag.Length + 1 ' skip the tag and its space
        For i As Integer = 1 To index
            position = dataString.IndexOf(" ", position) + 1
        Next i
        Return position
    End Function

    ' the number of characters from start up to the next space
    Public Function GetDataLength(ByVal dataString As String, ByVal start As UInt32) As UInt32
        Return dataString.IndexOf(" ", CInt(start)) - start
    End Function

End Module
