Option Explicit On
''' <summary>
''' Builds and checks ticket strings made of four hyphen-separated groups of four characters. Each
''' character is from 1-9 or A-Z and maps to a value from 0 to 34, and the last one is a checksum.
''' The class also derives the MD5 token that both sides compare.
''' </summary>
Public Class clsToken
    ''' <summary>
    ''' The hash input is the 16 ticket values, then the 16 bytes written as 32 hex digits in
    ''' sSyncID, then one byte per character of sAppIDKey. With a 20-character key, for example, the
    ''' input is 52 bytes. The digest comes back as 32 uppercase hex digits, with each byte padded
    ''' to two. sSyncID needs at least 32 hex digits, which is what GenerateSyncID produces.
    ''' </summary>
    Public Function GetToken(ByVal sTicket As String, ByVal sAppIDKey As String, ByVal sSyncID As String) As String
        Dim InByte() As Byte
        Dim MD5() As Byte
        Dim TicketByte() As Byte
        Dim sToken As String
        Dim oMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim oByte As New System.Text.UTF8Encoding
        Dim iByteLength As Integer
        Dim iLoop As Integer
        sToken = ""
        ReDim TicketByte(15)
        TicketByte = ConvTicketToByte(sTicket)
        iByteLength = 32 + sAppIDKey.Length
        ReDim InByte(iByteLength - 1)
        For iLoop = 0 To iByteLength - 1
            If iLoop < 16 Then
                InByte(iLoop) = TicketByte(iLoop)
            ElseIf iLoop < 32 Then
                ' Byte k of the sync part comes from hex digits 2(k-16) and 2(k-16)+1, so "0A" at
                ' the start gives 10.
                InByte(iLoop) = CInt("&H" & sSyncID.Substring(2 * (iLoop - 16), 2))
            Else
                InByte(iLoop) = Asc(sAppIDKey.Substring(iLoop - 32, 1))
            End If
        Next
        MD5 = oMD5.ComputeHash(InByte)
        For iLoop = 0 To MD5.Length - 1
            sToken = sToken & Microsoft.VisualBasic.Right("0" & Hex(MD5(iLoop)), 2)
        Next
        oMD5 = Nothing
        oByte = Nothing
        Return sToken
    End Function
    ''' <summary>
    ''' Appends the machine name to sAppID, XORs each character with the six-byte key taken in turn,
    ''' and writes the result as two hex digits. The output is therefore twice the input length.
    ''' DecodeAppIDKey reverses this pair by pair with the same key.
    ''' </summary>
    Public Function EncodeAppIDKey(ByVal sAppID As String) As String
        Dim sAppIDKey As String
        Dim sHostName As String
        Dim Key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0}
        Dim iLoop As Integer
        sHostName = sAppID & My.Computer.Name
        sAppIDKey = ""
        For iLoop = 0 To sHostName.Length - 1
            sAppIDKey = sAppIDKey & Microsoft.VisualBasic.Right("0" & Hex(Key(iLoop Mod 6) Xor Asc(sHostName.Substring(iLoop, 1))).ToString, 2)
        Next
        Return sAppIDKey
    End Function
    Public Function DecodeAppIDKey(ByVal sAppIDKey As String) As String
        Dim sAppID As String
        Dim Key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0}
        Dim iLoop As Integer
        sAppID = ""
        For iLoop = 0 To sAppIDKey.Length - 1 Step 2
            ' iLoop / 2 gives the character index, which selects the same key byte the encoder
            ' used at that position.
            sAppID = sAppID & Chr(Key(iLoop / 2 Mod 6) Xor CInt("&H" & sAppIDKey.Substring(iLoop, 2)))
        Next
        Return sAppID
    End Function
    ''' <summary>
    ''' The first 15 values are random in 0 to 33, and the sixteenth is their checksum. The result
    ''' therefore passes ValidateTicket's format and checksum tests.
    ''' </summary>
    Public Function GenerateTicket() As String
        Dim TicketByte(15) As Byte
        Dim oRandom As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
        Dim RandomByte(0) As Byte
        Dim iLoop As Integer
        For iLoop = 0 To 14
            oRandom.GetBytes(RandomByte)
            TicketByte(iLoop) = CByte(RandomByte(0) Mod 34)
        Next
        TicketByte(15) = GetTicketCRC(TicketByte)
        Return ConvByteToTicket(TicketByte)
    End Function
    ''' <summary>
    ''' Produces sixteen random bytes as 32 uppercase hex digits, exactly the length GetToken reads.
    ''' </summary>
    Public Function GenerateSyncID() As String
        Dim sSyncID As String
        Dim oRandom As System.Security.Cryptography.RandomNumberGenerator
        Dim RandomByte(0) As Byte
        Dim iLoop As Integer
        sSyncID = ""
        oRandom = System.Security.Cryptography.RandomNumberGenerator.Create()
        For iLoop = 0 To 15
            oRandom.GetBytes(RandomByte)
            sSyncID = sSyncID & Microsoft.VisualBasic.Right("0" & Hex(RandomByte(0)), 2)
        Next
        Return sSyncID
    End Function
    Private Function ConvTicketToByte(ByVal sTicket As String) As Byte()
        Dim TicketByte() As Byte
        Dim sTicketWOHyphen As String
        Dim iCharCode As Integer
        Dim iLoop As Integer
        ' Hyphens are removed first so the 16 characters map straight to values. 'A' (65) becomes
        ' 9, 'Z' becomes 34, '1' (49) becomes 0 and '9' becomes 8. The input must already hold 16
        ' such characters, as ValidateTicket ensures.
        sTicketWOHyphen = sTicket.Replace("-", "")
        ReDim TicketByte(15)
        For iLoop = 0 To 15
            iCharCode = Asc(sTicketWOHyphen.Substring(iLoop, 1))
            If iCharCode >= 65 Then
                TicketByte(iLoop) = iCharCode - 56
            Else
                TicketByte(iLoop) = iCharCode - 49
            End If
        Next
        Return TicketByte
    End Function
    Private Function ConvByteToTicket(ByVal byteTicket() As Byte) As String
        Dim sTicket As String
        Dim iByte As Integer
        sTicket = ""
        For iByte = 0 To 15
            ' Reverses ConvTicketToByte, so 9 becomes 'A' (56+9) and 8 becomes '9' (49+8). A
            ' hyphen follows the 4th, 8th and 12th characters, giving 19 in all.
            If byteTicket(iByte) >= 9 Then
                sTicket = sTicket & Chr(56 + byteTicket(iByte))
            Else
                sTicket = sTicket & Chr(49 + byteTicket(iByte))
            End If
            If iByte = 3 Or iByte = 7 Or iByte = 11 Then
                sTicket = sTicket & "-"
            End If
        Next
        Return sTicket
    End Function
    ' This function returns the key to be the last byte in the array. This function 
    ' is normally used to set the last byte of the key as a checksum.
    Private Function GetTicketCRC(ByVal byteTicket() As Byte) As Byte
        Dim iSum As Integer
        Dim iKey As Integer
        iSum = 0
        For iKey = 0 To 14
            iSum = iSum + byteTicket(iKey)
        Next
        ' For example, fifteen values of 1 sum to 15, which is written as 'G'. Modulus 35 keeps
        ' the result within the 0 to 34 range that one character can hold.
        Return iSum Mod 35
    End Function
    ' This function validates a given key. This function assumes that the given key 
    ' was set with the GetTicketCRC() function or it was the final key array.
    Public Function ValidateTicket(ByVal sTicket As String) As Boolean
        ' Each stage runs only if the one before passed, so the first failure decides the result.
        ' Any exception, for example from a null ticket, yields False.
        Dim bValidateTicket As Boolean
        Dim [sByte] As Char
        Dim iByte As Integer
        Dim byteNotZero As Integer
        Dim byteTicket() As Byte
        bValidateTicket = True
        Try
            ' Check the length of the ticket.
            If bValidateTicket And (sTicket.Length <> 19) Then
                bValidateTicket = False
            End If
            ' Validate the contents of the ticket.
            If bValidateTicket = True Then
                For iByte = 0 To 18
                    [sByte] = CChar(sTicket.Substring(iByte, 1))
                    If iByte = 4 Or iByte = 9 Or iByte = 14 Then
                        If CStr([sByte]) <> "-" Then
                            bValidateTicket = False
                            Exit For
                        End If
                    Else
                        If (Not (Asc([sByte]) >= 49 And Asc([sByte]) <= 57 Or _
                        Asc([sByte]) >= 65 And Asc([sByte]) <= 90)) Then
                            bValidateTicket = False
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Validate the checksum of the ticket.
            If bValidateTicket = True Then
                byteTicket = ConvTicketToByte(sTicket)
                If Not byteTicket(15) = GetTicketCRC(byteTicket) Then
                    bValidateTicket = False
                End If
                ' Make sure the Ticket is not all zero.
                If bValidateTicket = True Then
                    byteNotZero = 0
                    For iByte = 0 To byteTicket.Length - 1
                        byteNotZero = byteNotZero + CInt(byteTicket(iByte))
                    Next
                    If byteNotZero = 0 Then
                        bValidateTicket = False
                    End If
                End If
            End If
        Catch ex As Exception
            bValidateTicket = False
        End Try
        Return bValidateTicket
    End Function
End Class
