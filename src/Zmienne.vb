''' <summary>
''' Public variables here are shared across the program, among them FolderPlikow, the root folder
''' under which the serial-port code appends its daily logs. Hex_Dec turns a hex text of up to two
''' characters into its value. It runs under On Error Resume Next, so a character it can't convert
''' makes the failing step get skipped, and the function returns 0 rather than raising an error.
''' </summary>
Module Zmienne

    ' Zmienne wspólne dla formularzy Start i Program
    Public string_bazy As String
    Public Autonumer As String = "99999"
    ''' <summary>
    ''' The log paths are built by adding "\Rptxt\" or "\DS30\" to this value, so it must not end
    ''' with a backslash.
    ''' </summary>
    Public FolderPlikow As String = "C:\Zalvanix"
    Public Jaki_Rodzaj_programu As String
    Public RodzajBaz As String
    Public RodzajWersja As String
    Public RodzajStanowisk As String
    Public RodzajOsob As String
    Public RodzajPrzejsc As String
    Public NazwaKomputera As String
    Public Szyfr_Bazy As String
    Public Szyfr_Wersja As String
    Public Szyfr_Stanowisk As String
    Public Szyfr_Osob As String
    Public Szyfr_Przejsc As String
    Public Szyfr_Jezyk As String

    'Zamien Hex na Dec
    Function Hex_Dec(ByVal Znak)
        On Error Resume Next
        ' In VB.NET this line declares both Ch1 and Ch2 as String. The letter branches therefore
        ' store text such as "10", and the arithmetic below converts that text back to a number.
        Dim Ch1, Ch2 As String
        Dim Sum As Short
        Sum = 0
        ' Only the first two characters are used, e.g. "1F" gives 1 * 16 + 15 = 31.
        If Len(Znak) > 1 Then
            Ch1 = Mid(Znak, 1, 1)
            ' Only uppercase A to F are mapped. Digits stay as text and are converted when the sum
            ' is computed.
            If Ch1 = "A" Then
                Ch1 = 10
            Else
                If Ch1 = "B" Then
                    Ch1 = 11
                Else
                    If Ch1 = "C" Then
                        Ch1 = 12
                    Else
                        If Ch1 = "D" Then
                            Ch1 = 13
                        Else
                            If Ch1 = "E" Then
                                Ch1 = 14
                            Else
                                If Ch1 = "F" Then
                                    Ch1 = 15
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Ch2 = Mid(Znak, 2, 1)
            If Ch2 = "A" Then
                Ch2 = 10
            Else
                If Ch2 = "B" Then
                    Ch2 = 11
                Else
                    If Ch2 = "C" Then
                        Ch2 = 12
                    Else
                        If Ch2 = "D" Then
                            Ch2 = 13
                        Else
                            If Ch2 = "E" Then
                                Ch2 = 14
                            Else
                                If Ch2 = "F" Then
                                    Ch2 = 15
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Both parts are converted from text here. For example, "E" and "B" give 14 * 16 + 11
            ' = 235, and the largest result, "FF", is 255, which fits in a Short. A lowercase
            ' letter or any non-hex character makes this conversion fail, so the line is skipped
            ' and Sum stays 0.
            Sum = Ch1 * 16 + Ch2

        ElseIf Len(Znak) = 1 Then
            Ch2 = Znak
            If Ch2 = "A" Then
                Ch2 = 10
            Else
                If Ch2 = "B" Then
                    Ch2 = 11
                Else
                    If Ch2 = "C" Then
                        Ch2 = 12
                    Else
                        If Ch2 = "D" Then
                            Ch2 = 13
                        Else
                            If Ch2 = "E" Then
                                Ch2 = 14
                            Else
                                If Ch2 = "F" Then
                                    Ch2 = 15
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' A single character gives its own value, so "7" gives 7 and "F" gives 15. An unmapped
            ' character fails to convert here in the same way, which leaves Sum at 0.
            Sum = Ch2

        ElseIf Len(Znak) = 0 Then
            ' An empty string gives 0, and so does Nothing, because Len(Nothing) is 0.
            Sum = 0
        End If

        Hex_Dec = Sum
    End Function

End Module
