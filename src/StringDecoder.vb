''' <summary>
''' Shifts each character code down by a key that grows by 1789 per position, wrapping within 16
''' bits.
''' </summary>
Friend Class StringDecoder

    Public Shared Function Decode(ByVal text As String, ByVal key As Integer) As String
        Dim chars As Char() = text.ToCharArray()

        For n As Integer = 0 To chars.Length - 1
            chars(n) = ChrW((AscW(chars(n)) - key) And &HFFFF)

            key += 1789
        Next

        Return New String(chars)

    End Function
End Class
