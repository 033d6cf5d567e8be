''' <summary>
''' Reverses a per-character shift: each character code is lowered by the key, kept to 16 bits, and
''' the key grows by 1789 per character.
''' </summary>
Friend Class StringDecoder

  Public Shared Function Decode(ByVal text As String, ByVal key As Integer) As String
    Dim chars As Char() = text.ToCharArray()
    Dim index As Integer = 0
    While index < chars.Length
      chars(index) = ChrW((AscW(chars(index)) - key) And &HFFFF)
      key += 1789
      index = index + 1
    End While
    Return New String(chars)
  End Function

End Class
