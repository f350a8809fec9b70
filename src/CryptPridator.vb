''' <summary>
''' Decodes hex strings with a repeating key. The first two hex digits seed a running offset. Each
''' later chunk is XORed with the next key character and shifted by that offset. The offset then
''' comes from the chunk just read. The shared constructor registers code-page encodings, which Chr
''' relies on for values above 127.
''' </summary>
Public Class CryptPridator
    Shared Sub New()
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
    End Sub

    ''' <summary>
    ''' Only Action "D" produces output; any other action returns an empty string. Key must be
    ''' non-empty, because Asc of an empty Mid result throws.
    ''' </summary>
    Public Function chinese_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String) As String
        Dim Dest As String
        Dim i As Object
        Dim pc As Integer
        Dim Len_Key As Integer
        Dim Len_Src As Integer
        Dim ASrc As Long
        Dim AKey As Long
        Dim Temp As Integer
        Dim newchar As Object
        Dest = ""
        Len_Key = Len(Key)
        Len_Src = Len(Src)
        If Action = "D" Then
            Temp = CInt(Val("&H" & Left(Src, 2)))
            ' Chunks are eight hex digits after the two-digit seed. pc starts at 0, so the first
            ' chunk uses key character 1, and pc then cycles through 1 to Len_Key.
            For i = 3 To Len_Src Step 8
                ASrc = CLng(Val("&H" & Trim(Mid(Src, i, 8))))
                If pc >= Len_Key Then
                    pc = 1
                Else
                    pc = pc + 1
                End If
                AKey = Asc(Mid(Key, pc, 1))
                newchar = (ASrc Xor AKey)
                newchar = newchar + Temp
                Dest = Dest & ChrW(newchar)
                ' The next offset is the last two decimal digits of ASrc. Str adds a leading
                ' space, so 1234 gives " 1234" and then 34.
                Temp = CInt(Val(Right(Str(ASrc), 2)))
            Next i
        End If
        chinese_crypt = Dest
    End Function


    Public Function Ecrypt(ByVal Action As String, ByVal Key As String, ByVal Src As String) As String
        Dim Dest As String
        Dim i As Object
        Dim pc As Integer
        Dim Len_Key As Integer
        Dim Len_Src As Integer
        Dim ASrc As Integer
        Dim AKey As Integer
        Dim Temp As Integer
        Dim newchar As Object
        Dest = ""
        Len_Key = Len(Key)
        Len_Src = Len(Src)
        If Action = "D" Then
            Temp = CInt(Val("&H" & Left(Src, 2)))
            ' Chunks here are two hex digits. For example, Src "0A41" with Key "A" sets Temp to
            ' 10. ASrc 65 XOR 65 gives 0, which is at most 10, so 255 + 0 - 10 = 245 is emitted
            ' and Temp becomes 65.
            For i = 3 To Len_Src Step 2
                ASrc = CInt(Val("&H" & Trim(Mid(Src, i, 2))))
                If pc >= Len_Key Then
                    pc = 1
                Else
                    pc = pc + 1
                End If
                AKey = Asc(Mid(Key, pc, 1))
                newchar = (ASrc Xor AKey)
                ' Results at or below the offset wrap around by adding 255, keeping the character
                ' code positive.
                If newchar <= Temp Then
                    newchar = 255 + newchar - Temp
                Else
                    newchar = newchar - Temp
                End If
                Dest = Dest & Chr(newchar)
                Temp = ASrc
            Next i
        End If
        Ecrypt = Dest
    End Function
End Class
