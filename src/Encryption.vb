Module Encryption
    'Module to encrypt and decrypt passwords.
    '
    'Each encrypted character string is composed from 2 hexadecimals for each character
    'of the (padded) original string that is about to be encrypted.
    'Since the maximum number of a byte is FF (255 dec. or 11111111 binary), 2
    'hexadecimals are needed and therefore the encrypted string is twice as
    'long as the padded original string.

    Private Function SwitchPlace(strIN As String) As String

       'Call SwitchPlace to switch places of the 2 hexadecimals that
       'represent the encrypted value of a character and therefore
       'encode

        If Len(strIN) = 1 Then
            strIN = "0" & strIN
        End If
        SwitchPlace = Mid$(strIN, 2, 1) & Mid$(strIN, 1, 1)

    End Function
    Public Function Decryption(StrToDecrypt As String, EncryptionKey As Integer, ARDEAorUser As String) As String

        'Encryption.Decryption will decrypt the string that is given through the variable
        'StrToDecrypt.
        'Every pair of hexadecimals is switched back, the increasing Encryption Key is
        'subtracted from its value and the resulting character is added to the decrypted string.
        'The random padding characters at the start and the end of the decrypted string are
        'then removed: the last 2 characters hold the lengths of the left and right padding,
        'so the real password can be isolated.

        'variable lenSTR will hold the length of the string that is about to be decrypted
        'variable incKEY will hold the Encryption Key that is increased for every character

        Dim iLOOP As Long
        Dim lenSTR As Long
        Dim incKEY As Integer 'Increasing Encryption Key
        Dim iCHR As Integer
        Dim NewStr As String
        Dim strDAT As String

        NewStr = ""
        If StrToDecrypt = "" Then Decryption = "": Exit Function

        Try
            Select Case ARDEAorUser
                Case "ARDEA"
                    lenSTR = Len(StrToDecrypt)
                    incKEY = EncryptionKey
                    NewStr = ""

                    For iLOOP = 0 To lenSTR / 2 - 1

                        strDAT = SwitchPlace(Mid$(StrToDecrypt, 2 * iLOOP + 1, 2))

                        iCHR = Convert.ToByte(strDAT, 16)
                        iCHR = iCHR - incKEY

                        If iCHR < 0 Then
                            iCHR = iCHR + 255
                        End If

                        NewStr = NewStr & Chr(iCHR)
                        incKEY = incKEY + 1
                        If incKEY > 74 Then incKEY = 1

                    Next 'iLOOP

                    Dim sHS As String
                    Dim sHS1, sHS2 As Long

                    sHS = Mid$(NewStr, Len(NewStr) - 1, 2)
                    sHS1 = Asc(Mid(sHS, 1, 1))
                    sHS2 = Len(NewStr) - Asc(Mid(sHS, 2, 1))

                    Try
                        NewStr = Mid$(NewStr, sHS1 + 1, sHS2 - sHS1 - 2)
                    Catch ex As Exception
                        NewStr = ""
                    End Try

                Case "USER"
            End Select

            Decryption = NewStr

        Catch ex As Exception
            Decryption = ""
        End Try

    End Function

    Private PasswordARDEA() As Integer
    Private ArdeaPlen As Long
    Private PasswordUSER() As Integer
    Private UserPlen As Long

    Function Encryption(StrToEncrypt As String, EncryptionKey As Integer, ARDEAorUser As String) As String

        'variable lenSTR will hold the length of the string that is about to be encrypted
        'variable incKEY will hold the Encryption Key that is increased for every character

        'Encryption.Encryption is the function that encrypts the password.
        'A random number of random characters is added to each end of the real string and
        'the lengths of both paddings are added at the end, so as to increase complexity.
        'The increasing Encryption Key value is added to the ascii code of each character;
        'every time the result exceeds 255, it gets subtracted by 255, so as to remain
        'between the limit of a byte. The result is stored as 2 hexadecimals with switched places.
        Dim sHS As Integer
        Dim iLOOP As Long
        Dim lenSTR As Long
        Dim incKEY As Integer 'Increasing Encryption Key
        Dim strENC As String

        Encryption = ""
        strENC = ""

        If StrToEncrypt = "" Then Encryption = "": Exit Function

        Select Case ARDEAorUser
            Case "ARDEA"

                Dim sPadL As String = ""
                Dim sPadR As String = ""
                Dim sPadW As String = ""
                Dim sSEED As Integer
                Dim sSEEDi As Integer  'Number of Padding Characters

                Randomize()
                'Generating random lengths (from 1 to 25 characters) of Left and Right Pads
                'and random padding characters between Chr$(1) and Chr$(255)

                sSEEDi = Int(25 * Rnd() + 1)
                sPadW = sPadW & Chr(sSEEDi)

                For iLOOP = 1 To sSEEDi
                    'Padding the Left Side of the Password
                    sSEED = Int(255 * Rnd() + 1)
                    sPadL = sPadL & Chr(sSEED)
                Next iLOOP

                sSEEDi = Int(25 * Rnd() + 1)
                sPadW = sPadW & Chr(sSEEDi)

                For iLOOP = 1 To sSEEDi
                    'Padding the Right Side of the Password
                    sSEED = Int(255 * Rnd() + 1)
                    sPadR = sPadR & Chr(sSEED)
                Next iLOOP

                StrToEncrypt = sPadL & StrToEncrypt & sPadR & sPadW

                lenSTR = Len(StrToEncrypt)
                incKEY = EncryptionKey
                strENC = ""

                For iLOOP = 0 To lenSTR - 1
                    sHS = Asc(Mid$(StrToEncrypt, iLOOP + 1, 1)) + incKEY

                    If sHS > 255 Then
                        sHS = sHS - 255
                    End If

                    strENC = strENC & SwitchPlace(Hex(sHS))
                    incKEY = incKEY + 1
                    If incKEY > 74 Then incKEY = 1

                Next 'iLOOP

            Case "USER"
        End Select
        Encryption = strENC
    End Function

End Module
