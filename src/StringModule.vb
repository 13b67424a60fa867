''' <summary>
''' Conversions of Base64 text to bytes, hex and numbers.
''' </summary>
Module StringModule
    Public Function Base64ToBA(ByVal Base64Number As String) As Byte()
        Return Convert.FromBase64String(Base64Number)
    End Function

    ''' <summary>
    ''' The decoded bytes as uppercase hex, two digits each.
    ''' </summary>
    Public Function Base64ToHEX(ByVal Base64Number As String) As String
        Return BitConverter.ToString(Base64ToBA(Base64Number)).Replace("-", "")
    End Function

    ''' <summary>
    ''' The decoded bytes read as a big-endian unsigned number, e.g. "AQA=" gives 256.
    ''' </summary>
    Public Function Base64ToInteger(ByVal Base64Number As String) As Long
        Dim out As Long = 0
        For Each b As Byte In Base64ToBA(Base64Number)
            out = out * 256 + b
        Next
        Return out
    End Function
End Module
