' Stores and reads string settings as named values under one fixed current-user registry key, with
' optional character-substitution encoding of both value names and data. The load functions read a
' value and, when the key or value is missing or empty, write the caller's default and hand it
' back, so the first read also seeds the registry. The encrypted variants pass names and data
' through RegistryEncrypt before touching the registry and decode reads with RegistryDecrypt, so a
' value written by one variant is found only by the matching one. Each public function reports
' failure by returning False and putting a message in its last ByRef argument instead of throwing.
Imports Microsoft.Win32

Module modRegistry

    ''' <summary>
    ''' Declared As Object but holds the full key path including the hive name, which is the form
    ''' Registry.GetValue and Registry.SetValue accept; SetValue creates the key when it is not
    ''' there yet.
    ''' </summary>
    Private gstrHKEY As Object = "HKEY_CURRENT_USER\SOFTWARE\SELTAVO\SUPPLYLOGIC\"
    ''' <summary>
    ''' Receives the exception message whenever the encoding helpers fall back to returning their
    ''' input unchanged; nothing in this module reads it back.
    ''' </summary>
    Private mstrError As String = ""

    ' URL:  http://www.databasemasters.com/visual-basic-6-code-for-saving-data-registry/


    Public Function LoadRegistryValue(ByRef pstrVN As String, ByRef pstrVD As String, _
        ByRef pstrDD As String, ByRef pstrError As String) As Boolean

        ' Reads the value named pstrVN; on success pstrVD receives the stored string, or pstrDD
        ' when nothing usable is stored, and True is returned. Only pstrVD, and pstrError on
        ' failure, are written back to the caller; pstrVN and pstrDD stay as passed.
        Dim strError As String = ""

        Try

            Dim strVN As String
            Dim strVD As String
            Dim strDD As String


            strVN = pstrVN
            strVD = pstrVD
            strDD = pstrDD

            ' GetValue returns Nothing when the key itself does not exist and the supplied default
            ' "" when the key exists but the name does not, so the two tests below cover both
            ' missing cases. The Object result is assigned to a String, so a non-string registry
            ' value is converted implicitly.
            strVD = Registry.GetValue(gstrHKEY, strVN, "")

            ' A missing key is the first-run case; SetValue creates the key and writes the
            ' default, so the next call finds a value.
            If strVD Is Nothing Then

                '   the value does not exist, so create it
                If SetRegistryValue(strVN, strDD, strError) = False Then
                    ' Rethrowing sends the write failure to the catch below, which adds this
                    ' function's prefix, giving a message of the form "LoadRegistryValue:
                    ' SetRegistryValue: " followed by the original text.
                    Throw New Exception(strError)
                End If

                '   set the return values
                strVD = strDD

            Else

                ' An empty stored value is handled like a missing one and overwritten with the
                ' default, so an empty string is never kept as a setting; with pstrDD empty, "" is
                ' written again and "" is returned.
                If strVD = "" Then
                    '   the value does not exist, so create it
                    If SetRegistryValue(strVN, strDD, strError) = False Then
                        Throw New Exception(strError)
                    End If

                    '   set the right values for the arguments
                    strVD = strDD
                Else

                    '   value is not blank, but check if the strDD is blank
                    strDD = strVD

                End If


            End If
            '   assign the return value
            pstrVD = strVD
            Return True

        Catch ex As Exception
            strError = "LoadRegistryValue: " & ex.Message
            pstrError = strError
            ' On False pstrVD is left as it came in, so callers must check the return value before
            ' using it.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same flow as LoadRegistryValue, but the name, the default and the read result go through the
    ''' substitution table, so the registry holds only encoded text while the caller passes and
    ''' receives plain text.
    ''' </summary>
    Public Function LoadRegistryValueWithEncryption(ByRef pstrVN As String, ByRef pstrVD As String, _
        ByRef pstrDD As String, ByRef pstrError As String) As Boolean

        Dim strError As String = ""

        Try

            Dim strVN As String
            Dim strVD As String
            Dim strDD As String


            strVN = RegistryEncrypt(pstrVN)
            ' This encoded copy of pstrVD is replaced by the registry read on the next step, so
            ' the incoming pstrVD plays no part in the result.
            strVD = RegistryEncrypt(pstrVD)
            strDD = RegistryEncrypt(pstrDD)

            ' The lookup uses the encoded name, so a value stored in plain text by
            ' SetRegistryValue under the same name is not seen here.
            strVD = Registry.GetValue(gstrHKEY, strVN, "")

            ' strDD is already encoded at this point and SetRegistryValue stores it as is, so the
            ' seeded default reads back through RegistryDecrypt on later calls as the caller's
            ' plain default.
            If strVD Is Nothing Then

                '   the value does not exist, so create it
                If SetRegistryValue(strVN, strDD, strError) = False Then
                    Throw New Exception(strError)
                End If

                '   set the return values
                strVD = strDD

            Else

                If strVD = "" Then
                    '   the value does not exist, so create it
                    If SetRegistryValue(strVN, strDD, strError) = False Then
                        Throw New Exception(strError)
                    End If

                    '   set the right values for the arguments
                    strVD = strDD
                Else

                    '   value is not blank, but check if the strDD is blank
                    strDD = strVD

                End If


            End If
            ' pstrVD is set after any default is written, so when nothing is stored yet the caller
            ' gets the default.
            pstrVD = RegistryDecrypt(strVD)

            Return True

        Catch ex As Exception
            strError = "LoadRegistryValue: " & ex.Message
            pstrError = strError
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes pstrVD as a string value named pstrVN under the module key, creating the key when
    ''' needed; both load functions rely on it to seed defaults. The arguments are ByRef, but only
    ''' pstrError is ever changed.
    ''' </summary>
    Public Function SetRegistryValue(ByRef pstrVN As String, ByRef pstrVD As String, _
        ByRef pstrError As String) As Boolean

        Dim strError As String = ""

        Try


            ' Passing a String stores a string-type registry value, and an existing value with the
            ' same name is replaced.
            Registry.SetValue(gstrHKEY, pstrVN, pstrVD)
            Return True

        Catch ex As Exception
            strError = "SetRegistryValue: " & ex.Message
            pstrError = strError
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Encodes name and data, then writes them, so the pair can be read back by
    ''' LoadRegistryValueWithEncryption using the plain name. Example: the name "ab" is stored as
    ''' "zx", since EncryptNumbers maps a to z and b to x.
    ''' </summary>
    Public Function SetRegistryValueWithEncryption(ByRef pstrVN As String, ByRef pstrVD As String, _
        ByRef pstrError As String) As Boolean

        Dim strError As String = ""

        Try

            Dim strVN As String
            Dim strVD As String


            ' Encoding both parts before the write keeps plain text out of the registry, and
            ' because the load function applies the same encoding to the name it is looking for,
            ' the two meet on the same stored name.
            strVN = RegistryEncrypt(pstrVN)
            strVD = RegistryEncrypt(pstrVD)

            Registry.SetValue(gstrHKEY, strVN, strVD)
            Return True

        Catch ex As Exception
            strError = "SetRegistryValue: " & ex.Message
            pstrError = strError
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Takes Object and converts it to String when handing it to EncryptNumbers. On any failure the
    ''' input comes back unchanged and the message goes to mstrError, so callers never see an
    ''' exception from here.
    ''' </summary>
    Private Function RegistryEncrypt(ByVal pstrValueName As Object) As String
        Try

            Dim strValueName As String = pstrValueName
            Return EncryptNumbers(pstrValueName)

        Catch ex As Exception
            mstrError = ex.Message
            Return pstrValueName
        End Try
    End Function
    ''' <summary>
    ''' Mirror of RegistryEncrypt through DecryptNumbers; for text made only of characters in the
    ''' table, decoding the encoded form gives back the original, e.g. "ab" becomes "zx" and then
    ''' "ab" again.
    ''' </summary>
    Private Function RegistryDecrypt(ByVal pstrValueName As Object) As String
        Try

            Dim strValueName As String = pstrValueName
            Return DecryptNumbers(pstrValueName)

        Catch ex As Exception
            mstrError = ex.Message
            Return pstrValueName
        End Try
    End Function

    ''' <summary>
    ''' Builds the output one character per input character, so the length is preserved. Each listed
    ''' character is swapped for its paired character; any other character, and the explicitly
    ''' listed "[" and "]", is copied unchanged. Matching is on exact characters, so upper and lower
    ''' case map separately. Example: "Ab1" gives "1xR", since A maps to 1, b to x and 1 to R.
    ''' </summary>
    Private Function EncryptNumbers(ByVal pstr As String) As String

        Try

            Dim strRaw As String = ""
            Dim aryRaw() As Char
            Dim strEncode As String = ""
            Dim objChar As Char

            strRaw = pstr

            '   build up raw array
            aryRaw = strRaw.ToCharArray

            For Each objChar In aryRaw
                Select Case objChar
                    Case "A"c
                        strEncode &= "1"
                    Case "B"c
                        strEncode &= "2"
                    Case "C"c
                        strEncode &= "3"
                    Case "D"c
                        strEncode &= "4"
                    Case "E"c
                        strEncode &= "5"
                    Case "F"c
                        strEncode &= "6"
                    Case "G"c
                        strEncode &= "7"
                    Case "H"c
                        strEncode &= "8"
                    Case "I"c
                        strEncode &= "9"
                    Case "J"c
                        strEncode &= "A"
                    Case "K"c
                        strEncode &= "S"
                    Case "L"c
                        strEncode &= "D"
                    Case "M"c
                        strEncode &= "F"
                    Case "N"c
                        strEncode &= "G"
                    Case "O"c
                        strEncode &= "H"
                    Case "P"c
                        strEncode &= "J"
                    Case "Q"c
                        strEncode &= "K"
                    Case "R"c
                        strEncode &= "L"
                    Case "S"c
                        strEncode &= "Z"
                    Case "T"c
                        strEncode &= "X"
                    Case "U"c
                        strEncode &= "C"
                    Case "V"c
                        strEncode &= "V"
                    Case "W"c
                        strEncode &= "B"
                    Case "X"c
                        strEncode &= "N"
                    Case "Y"c
                        strEncode &= "M"
                    Case "Z"c
                        strEncode &= "Q"
                    Case "a"c
                        strEncode &= "z"
                    Case "b"c
                        strEncode &= "x"
                    Case "c"c
                        strEncode &= "c"
                    Case "d"c
                        strEncode &= "v"
                    Case "e"c
                        strEncode &= "b"
                    Case "f"c
                        strEncode &= "n"
                    Case "g"c
                        strEncode &= "m"
                    Case "h"c
                        strEncode &= "a"
                    Case "i"c
                        strEncode &= "s"
                    Case "j"c
                        strEncode &= "d"
                    Case "k"c
                        strEncode &= "f"
                    Case "l"c
                        strEncode &= "g"
                    Case "m"c
                        strEncode &= "h"
                    Case "n"c
                        strEncode &= "j"
                    Case "o"c
                        strEncode &= "k"
                    Case "p"c
                        strEncode &= "l"
                    Case "q"c
                        strEncode &= "q"
                    Case "r"c
                        strEncode &= "w"
                    Case "s"c
                        strEncode &= "e"
                    Case "t"c
                        strEncode &= "r"
                    Case "u"c
                        strEncode &= "t"
                    Case "v"c
                        strEncode &= "y"
                    Case "w"c
                        strEncode &= "u"
                    Case "x"c
                        strEncode &= "i"
                    Case "y"c
                        strEncode &= "o"
                    Case "z"c
                        strEncode &= "p"
                    Case " "c
                        strEncode &= "W"
                    Case "."c
                        strEncode &= "E"
                    Case "1"c
                        strEncode &= "R"
                    Case "2"c
                        strEncode &= "T"
                    Case "3"c
                        strEncode &= "Y"
                    Case "4"c
                        strEncode &= "U"
                    Case "5"c
                        strEncode &= "I"
                    Case "6"c
                        strEncode &= "O"
                    Case "7"c
                        strEncode &= "P"
                    Case "8"c
                        strEncode &= "!"
                    Case "9"c
                        strEncode &= "@"
                    Case "0"c
                        strEncode &= "#"
                    Case "/"c
                        strEncode &= "$"
                    Case "\"c
                        strEncode &= "%"
                    Case ":"c
                        strEncode &= "^"
                    Case "^"c
                        strEncode &= "("
                    Case "!"c
                        strEncode &= ")"
                    Case "*"c
                        strEncode &= "-"
                    Case "-"c
                        strEncode &= "="
                    Case "%"c
                        strEncode &= "+"
                    Case "["c
                        strEncode &= objChar
                    Case "]"c
                        strEncode &= objChar
                    Case "$"c
                        strEncode &= "|"
                    Case "#"c
                        strEncode &= "`"
                    Case Else
                        strEncode &= objChar
                End Select
            Next

            ' An empty input gives an empty result, because the loop never runs.
            Return strEncode

        Catch ex As Exception
            ' A Nothing input fails at ToCharArray and lands here, so Nothing comes back for
            ' Nothing.
            mstrError = ex.Message
            Return pstr
        End Try

    End Function
    ''' <summary>
    ''' Reverses the table in EncryptNumbers: each output character there is listed here with the
    ''' character it came from, and unlisted characters pass through unchanged. Example: "1xR" gives
    ''' "Ab1".
    ''' </summary>
    Private Function DecryptNumbers(ByVal pstr As String) As String
        Try

            Dim strRaw As String = ""
            Dim aryRaw() As Char
            Dim strEncode As String = ""
            Dim objChar As Char

            strRaw = pstr

            '   build up raw array
            aryRaw = strRaw.ToCharArray

            For Each objChar In aryRaw
                Select Case objChar
                    Case "1"c
                        strEncode &= "A"
                    Case "2"c
                        strEncode &= "B"
                    Case "3"c
                        strEncode &= "C"
                    Case "4"c
                        strEncode &= "D"
                    Case "5"c
                        strEncode &= "E"
                    Case "6"c
                        strEncode &= "F"
                    Case "7"c
                        strEncode &= "G"
                    Case "8"c
                        strEncode &= "H"
                    Case "9"c
                        strEncode &= "I"
                    Case "A"c
                        strEncode &= "J"
                    Case "S"c
                        strEncode &= "K"
                    Case "D"c
                        strEncode &= "L"
                    Case "F"c
                        strEncode &= "M"
                    Case "G"c
                        strEncode &= "N"
                    Case "H"c
                        strEncode &= "O"
                    Case "J"c
                        strEncode &= "P"
                    Case "K"c
                        strEncode &= "Q"
                    Case "L"c
                        strEncode &= "R"
                    Case "Z"c
                        strEncode &= "S"
                    Case "X"c
                        strEncode &= "T"
                    Case "C"c
                        strEncode &= "U"
                    Case "V"c
                        strEncode &= "V"
                    Case "B"c
                        strEncode &= "W"
                    Case "N"c
                        strEncode &= "X"
                    Case "M"c
                        strEncode &= "Y"
                    Case "Q"c
                        strEncode &= "Z"
                    Case "z"c
                        strEncode &= "a"
                    Case "x"c
                        strEncode &= "b"
                    Case "c"c
                        strEncode &= "c"
                    Case "v"c
                        strEncode &= "d"
                    Case "b"c
                        strEncode &= "e"
                    Case "n"c
                        strEncode &= "f"
                    Case "m"c
                        strEncode &= "g"
                    Case "a"c
                        strEncode &= "h"
                    Case "s"c
                        strEncode &= "i"
                    Case "d"c
                        strEncode &= "j"
                    Case "f"c
                        strEncode &= "k"
                    Case "g"c
                        strEncode &= "l"
                    Case "h"c
                        strEncode &= "m"
                    Case "j"c
                        strEncode &= "n"
                    Case "k"c
                        strEncode &= "o"
                    Case "l"c
                        strEncode &= "p"
                    Case "q"c
                        strEncode &= "q"
                    Case "w"c
                        strEncode &= "r"
                    Case "e"c
                        strEncode &= "s"
                    Case "r"c
                        strEncode &= "t"
                    Case "t"c
                        strEncode &= "u"
                    Case "y"c
                        strEncode &= "v"
                    Case "u"c
                        strEncode &= "w"
                    Case "i"c
                        strEncode &= "x"
                    Case "o"c
                        strEncode &= "y"
                    Case "p"c
                        strEncode &= "z"
                    Case "W"c
                        strEncode &= " "
                    Case "E"c
                        strEncode &= "."
                    Case "R"c
                        strEncode &= "1"
                    Case "T"c
                        strEncode &= "2"
                    Case "Y"c
                        strEncode &= "3"
                    Case "U"c
                        strEncode &= "4"
                    Case "I"c
                        strEncode &= "5"
                    Case "O"c
                        strEncode &= "6"
                    Case "P"c
                        strEncode &= "7"
                    Case "!"c
                        strEncode &= "8"
                    Case "@"c
                        strEncode &= "9"
                    Case "#"c
                        strEncode &= "0"
                    Case "$"c
                        strEncode &= "/"
                    Case "%"c
                        strEncode &= "\"
                    Case "^"c
                        strEncode &= ":"
                    Case "("c
                        strEncode &= "^"
                    Case ")"c
                        strEncode &= "!"
                    Case "-"c
                        strEncode &= "*"
                    Case "="c
                        strEncode &= "-"
                    Case "+"c
                        strEncode &= "%"
                    Case "|"c
                        strEncode &= "$"
                    Case "`"c
                        strEncode &= "#"
                    Case Else
                        strEncode &= objChar
                End Select
            Next

            Return strEncode

        Catch ex As Exception
            ' As in EncryptNumbers, a failure such as a Nothing input returns the input unchanged
            ' and records the message in mstrError.
            mstrError = ex.Message
            Return pstr
        End Try

    End Function

End Module
