Option Strict On
Option Explicit On
Imports System.Text.RegularExpressions
Imports C1.C1Report
Imports C1.Win.C1Report
Imports System.Globalization
Imports App.Rendering

Namespace S1PrintPreviewControl
Public Module BasPrintPreviewMain

    Public Enum LineConnectionType
        None = 1
        Open = 2
        Close = 3
        OpenClose = 4
        Continuous = 5
        [Continue] = None
        Last = Close
    End Enum
    Friend Declare Function ShellExecuteA Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Friend stateHelper As New TraceLogger()
    Friend PreviewGraphics As Graphics

    'Culture to be used for displaying
    Friend LocaleCulture As New CultureInfo("en-US")

    '***** method to check Character string is Alpha or not
    'Inputs:     String to be checked
    'Returns:    true/false
    'Effects:    none
    'Called by:  various
    'Calls:      none
    Public Function IsAlpha(ByVal strToCheck As String) As Boolean
        ' Matches any character outside A–Z and a–z, so an empty string counts as alphabetic; a
        ' Nothing argument makes IsMatch throw.
        Dim objAlphaPattern As New Regex("[^a-zA-Z]") 'not to match alphabets
        Return Not objAlphaPattern.IsMatch(strToCheck)
    End Function

    '***** method to check Character string is Alpha-numeric or not
    'Inputs:     String to be checked
    'Returns:    true/false
    'Effects:    none
    'Called by:  various
    'Calls:      none
    Public Function IsAlphaNumeric(ByVal strToCheck As String) As Boolean
        Dim objAlphaNumericPattern As New Regex("[^a-zA-Z0-9]") 'not to match alphanumeric
        Return Not objAlphaNumericPattern.IsMatch(strToCheck)
    End Function

    Friend Sub ShowError(ByVal ex As Exception, ByVal objInputCode As String)
        Dim objInputText As String
        Dim objError As ErrorReporter

        objInputText = objInputCode

        ' This guarantees ErrorReporter always receives non-null code text.
        If objInputText Is Nothing Then
            objInputText = "Code not Supplied"
        End If

        objError = New ErrorReporter
        objError.process_error(ex, objInputText)
        objError.Dispose()
    End Sub

    '***** For decode and return the full message string
    'Inputs:     String
    'Returns:    decoded String
    Friend Function DecodeText(ByVal strDecodeString As String) As String
        Dim i As Integer
        Dim nCode As Integer
        Dim f4chars As String
        Dim cfourchar As Char

        f4chars = ""
        For i = 1 To Len(strDecodeString)
            cfourchar = CChar(Mid(strDecodeString, i, 1))
            ' Asc returns the code in the system ANSI code page, so these ranges only hold for
            ' text written in that page.
            nCode = Asc(cfourchar)
            ' Shifted ranges map back by fixed offsets: 192–217 become 65–90 (A–Z), e.g.
            ' 192−127=65 'A'; 218–243 become 97–122 (a–z); 244–253 become 48–57 (0–9). Any other
            ' code passes through unchanged.
            If nCode >= 192 And nCode <= 217 Then
                cfourchar = Chr(Asc(cfourchar) - 127)
            ElseIf nCode >= 218 And nCode <= 243 Then
                cfourchar = Chr(Asc(cfourchar) - 121)
            ElseIf nCode >= 244 And nCode <= 253 Then
                cfourchar = Chr(Asc(cfourchar) - 196)
            ElseIf nCode = 32 Then
                cfourchar = " "c
            End If

            f4chars = f4chars & CStr(cfourchar)
        Next

        Return f4chars

    End Function

End Module
End Namespace
