' Turns text into strings of single-digit bar and space widths for Code 128 and EAN-13, then draws
' them as black bars on a white bitmap shown in a PictureBox. Each encoder's loader first fills
' the shared CodeArr table. The builder looks each symbol up in that table and concatenates its
' widths. The print routine reads those digits in pairs as a bar width followed by a gap width.
' Code128_GetWidth sums the same digits to predict how wide the drawing will be.
Option Strict Off
Option Explicit On 

Imports System.Drawing
Imports System.Windows.Forms

Module GeneraEan

    ''' <summary>
    ''' Shared by both encoders and overwritten by whichever loader ran last. Code128_Str and
    ''' Code13_Str do not load it, so the matching Carga_Datos_* must have run before them. The
    ''' Print routines and Code128_GetWidth reload it on every call.
    ''' </summary>
    Private CodeArr() As tCode

    ''' <summary>
    ''' Selects which column of tCode a lookup searches. The values are only compared, never used in
    ''' arithmetic.
    ''' </summary>
    Private Enum eCodeType
        eCode_CodeSetA = 1
        eCode_CodeSetB = 2
        eCode_CodeSetC = 3
    End Enum

    ''' <summary>
    ''' One table row holds the symbol's text in each of the three sets, which may be a single
    ''' character, a digit pair or a control name such as "CODE B", plus its width digits. For Code
    ''' 128 the row index is the symbol value used in the checksum. The EAN-13 loader keeps its keys
    ''' only in ASet.
    ''' </summary>
    Private Structure tCode
        Public ASet As String
        Public BSet As String
        Public CSet As String
        Public BarSpacePattern As String
    End Structure

    ''' <summary>
    ''' Fills one row of the current CodeArr, so Index must lie within the bounds the loader set
    ''' with ReDim. Spaces are removed, so "2 1 2 2 2 2" is stored as "212222". This lets the print
    ''' routine compare six-character chunks and lets the width sum treat each character as one
    ''' width.
    ''' </summary>
    Private Sub AddEntry(ByVal Index As Short, ByRef ASet As String, ByRef BSet As String, ByRef CSet As String, ByRef BarSpacePattern As String)

        With CodeArr(Index)
            .ASet = ASet
            .BSet = BSet
            .CSet = CSet
            .BarSpacePattern = Replace(BarSpacePattern, " ", "")
        End With

    End Sub
    Private Sub Carga_Datos_Ean128()

        ' Creates 107 rows, 0 to 106, so each row index doubles as the symbol value added into
        ' BuildStr128's checksum. ReDim without Preserve discards whatever table was loaded
        ' before.
        ReDim CodeArr(106)

        AddEntry(0, " ", " ", "00", "2 1 2 2 2 2") ' " 2 1 2 2 2 2"
        AddEntry(1, "!", "!", "01", "2 2 2 1 2 2") ' " 2 2 2 1 2 2"
        AddEntry(2, """", """", "02", "2 2 2 2 2 1") ' " 2 2 2 2 2 1"
        AddEntry(3, "#", "#", "03", "1 2 1 2 2 3") ' " 1 2 1 2 2 3"
        AddEntry(4, "$", "$", "04", "1 2 1 3 2 2") ' " 1 2 1 3 2 2"
        AddEntry(5, "%", "%", "05", "1 3 1 2 2 2") ' " 1 3 1 2 2 2"
        AddEntry(6, "&", "&", "06", "1 2 2 2 1 3") ' " 1 2 2 2 1 3"
        AddEntry(7, "'", "'", "07", "1 2 2 3 1 2") ' " 1 2 2 3 1 2"
        AddEntry(8, "(", "(", "08", "1 3 2 2 1 2") ' " 1 3 2 2 1 2"
        AddEntry(9, ")", ")", "09", "2 2 1 2 1 3") ' " 2 2 1 2 1 3"
        AddEntry(10, "*", "*", "10", "2 2 1 3 1 2") ' " 2 2 1 3 1 2"
        AddEntry(11, "+", "+", "11", "2 3 1 2 1 2") ' " 2 3 1 2 1 2"
        AddEntry(12, ",", ",", "12", "1 1 2 2 3 2") ' " 1 1 2 2 3 2"
        AddEntry(13, "-", "-", "13", "1 2 2 1 3 2") ' " 1 2 2 1 3 2"
        AddEntry(14, ".", ".", "14", "1 2 2 2 3 1") ' " 1 2 2 2 3 1"
        AddEntry(15, "/", "/", "15", "1 1 3 2 2 2") ' " 1 1 3 2 2 2"
        AddEntry(16, "0", "0", "16", "1 2 3 1 2 2") ' " 1 2 3 1 2 2"
        AddEntry(17, "1", "1", "17", "1 2 3 2 2 1") ' " 1 2 3 2 2 1"
        AddEntry(18, "2", "2", "18", "2 2 3 2 1 1") ' " 2 2 3 2 1 1"
        AddEntry(19, "3", "3", "19", "2 2 1 1 3 2") ' " 2 2 1 1 3 2"
        AddEntry(20, "4", "4", "20", "2 2 1 2 3 1") ' " 2 2 1 2 3 1"
        AddEntry(21, "5", "5", "21", "2 1 3 2 1 2") ' " 2 1 3 2 1 2"
        AddEntry(22, "6", "6", "22", "2 2 3 1 1 2") ' " 2 2 3 1 1 2"
        AddEntry(23, "7", "7", "23", "3 1 2 1 3 1") ' " 3 1 2 1 3 1"
        AddEntry(24, "8", "8", "24", "3 1 1 2 2 2") ' " 3 1 1 2 2 2"
        AddEntry(25, "9", "9", "25", "3 2 1 1 2 2") ' " 3 2 1 1 2 2"
        AddEntry(26, ":", ":", "26", "3 2 1 2 2 1") ' " 3 2 1 2 2 1"
        AddEntry(27, ";", ";", "27", "3 1 2 2 1 2") ' " 3 1 2 2 1 2"
        AddEntry(28, "<", "<", "28", "3 2 2 1 1 2") ' " 3 2 2 1 1 2"
        AddEntry(29, "=", "=", "29", "3 2 2 2 1 1") ' " 3 2 2 2 1 1"
        AddEntry(30, ">", ">", "30", "2 1 2 1 2 3") ' " 2 1 2 1 2 3"
        AddEntry(31, "?", "?", "31", "2 1 2 3 2 1") ' " 2 1 2 3 2 1"
        AddEntry(32, "@", "@", "32", "2 3 2 1 2 1") ' " 2 3 2 1 2 1"
        AddEntry(33, "A", "A", "33", "1 1 1 3 2 3") ' " 1 1 1 3 2 3"
        AddEntry(34, "B", "B", "34", "1 3 1 1 2 3") ' " 1 3 1 1 2 3"
        AddEntry(35, "C", "C", "35", "1 3 1 3 2 1") ' " 1 3 1 3 2 1"
        AddEntry(36, "D", "D", "36", "1 1 2 3 1 3") ' " 1 1 2 3 1 3"
        AddEntry(37, "E", "E", "37", "1 3 2 1 1 3") ' " 1 3 2 1 1 3"
        AddEntry(38, "F", "F", "38", "1 3 2 3 1 1") ' " 1 3 2 3 1 1"
        AddEntry(39, "G", "G", "39", "2 1 1 3 1 3") ' " 2 1 1 3 1 3"
        AddEntry(40, "H", "H", "40", "2 3 1 1 1 3") ' " 2 3 1 1 1 3"
        AddEntry(41, "I", "I", "41", "2 3 1 3 1 1") ' " 2 3 1 3 1 1"
        AddEntry(42, "J", "J", "42", "1 1 2 1 3 3") ' " 1 1 2 1 3 3"
        AddEntry(43, "K", "K", "43", "1 1 2 3 3 1") ' " 1 1 2 3 3 1"
        AddEntry(44, "L", "L", "44", "1 3 2 1 3 1") ' " 1 3 2 1 3 1"
        AddEntry(45, "M", "M", "45", "1 1 3 1 2 3") ' " 1 1 3 1 2 3"
        AddEntry(46, "N", "N", "46", "1 1 3 3 2 1") ' " 1 1 3 3 2 1"
        AddEntry(47, "O", "O", "47", "1 3 3 1 2 1") ' " 1 3 3 1 2 1"
        AddEntry(48, "P", "P", "48", "3 1 3 1 2 1") ' " 3 1 3 1 2 1"
        AddEntry(49, "Q", "Q", "49", "2 1 1 3 3 1") ' " 2 1 1 3 3 1"
        AddEntry(50, "R", "R", "50", "2 3 1 1 3 1") ' " 2 3 1 1 3 1"
        AddEntry(51, "S", "S", "51", "2 1 3 1 1 3") ' " 2 1 3 1 1 3"
        AddEntry(52, "T", "T", "52", "2 1 3 3 1 1") ' " 2 1 3 3 1 1"
        AddEntry(53, "U", "U", "53", "2 1 3 1 3 1") ' " 2 1 3 1 3 1"
        AddEntry(54, "V", "V", "54", "3 1 1 1 2 3") ' " 3 1 1 1 2 3"
        AddEntry(55, "W", "W", "55", "3 1 1 3 2 1") ' " 3 1 1 3 2 1"
        AddEntry(56, "X", "X", "56", "3 3 1 1 2 1") ' " 3 3 1 1 2 1"
        AddEntry(57, "Y", "Y", "57", "3 1 2 1 1 3") ' " 3 1 2 1 1 3"
        AddEntry(58, "Z", "Z", "58", "3 1 2 3 1 1") ' " 3 1 2 3 1 1"
        AddEntry(59, "[", "[", "59", "3 3 2 1 1 1") ' " 3 3 2 1 1 1"
        AddEntry(60, "\", "\", "60", "3 1 4 1 1 1") ' " 3 1 4 1 1 1"
        AddEntry(61, "]", "]", "61", "2 2 1 4 1 1") ' " 2 2 1 4 1 1"
        AddEntry(62, "^", "^", "62", "4 3 1 1 1 1") ' " 4 3 1 1 1 1"
        AddEntry(63, "_", "_", "63", "1 1 1 2 2 4") ' " 1 1 1 2 2 4"
        ' From row 64 the sets diverge. Set A holds control characters Chr(0) to Chr(31), while
        ' set B holds lowercase letters and punctuation. This difference is what drives
        ' BuildStr128's switches between A and B.
        AddEntry(64, Chr(0), "`", "64", "1 1 1 4 2 2") ' " 1 1 1 4 2 2"
        AddEntry(65, Chr(1), "a", "65", "1 2 1 1 2 4") ' " 1 2 1 1 2 4"
        AddEntry(66, Chr(2), "b", "66", "1 2 1 4 2 1") ' " 1 2 1 4 2 1"
        AddEntry(67, Chr(3), "c", "67", "1 4 1 1 2 2") ' " 1 4 1 1 2 2"
        AddEntry(68, Chr(4), "d", "68", "1 4 1 2 2 1") ' " 1 4 1 2 2 1"
        AddEntry(69, Chr(5), "e", "69", "1 1 2 2 1 4") ' " 1 1 2 2 1 4"
        AddEntry(70, Chr(6), "f", "70", "1 1 2 4 1 2") ' " 1 1 2 4 1 2"
        AddEntry(71, Chr(7), "g", "71", "1 2 2 1 1 4") ' " 1 2 2 1 1 4"
        AddEntry(72, Chr(8), "h", "72", "1 2 2 4 1 1") ' " 1 2 2 4 1 1"
        AddEntry(73, Chr(9), "i", "73", "1 4 2 1 1 2") ' " 1 4 2 1 1 2"
        AddEntry(74, Chr(10), "j", "74", "1 4 2 2 1 1") ' " 1 4 2 2 1 1"
        AddEntry(75, Chr(11), "k", "75", "2 4 1 2 1 1") ' " 2 4 1 2 1 1"
        AddEntry(76, Chr(12), "l", "76", "2 2 1 1 1 4") ' " 2 2 1 1 1 4"
        AddEntry(77, Chr(13), "m", "77", "4 1 3 1 1 1") ' " 4 1 3 1 1 1"
        AddEntry(78, Chr(14), "n", "78", "2 4 1 1 1 2") ' " 2 4 1 1 1 2"
        AddEntry(79, Chr(15), "o", "79", "1 3 4 1 1 1") ' " 1 3 4 1 1 1"
        AddEntry(80, Chr(16), "p", "80", "1 1 1 2 4 2") ' " 1 1 1 2 4 2"
        AddEntry(81, Chr(17), "q", "81", "1 2 1 1 4 2") ' " 1 2 1 1 4 2"
        AddEntry(82, Chr(18), "r", "82", "1 2 1 2 4 1") ' " 1 2 1 2 4 1"
        AddEntry(83, Chr(19), "s", "83", "1 1 4 2 1 2") ' " 1 1 4 2 1 2"
        AddEntry(84, Chr(20), "t", "84", "1 2 4 1 1 2") ' " 1 2 4 1 1 2"
        AddEntry(85, Chr(21), "u", "85", "1 2 4 2 1 1") ' " 1 2 4 2 1 1"
        AddEntry(86, Chr(22), "v", "86", "4 1 1 2 1 2") ' " 4 1 1 2 1 2"
        AddEntry(87, Chr(23), "w", "87", "4 2 1 1 1 2") ' " 4 2 1 1 1 2"
        AddEntry(88, Chr(24), "x", "88", "4 2 1 2 1 1") ' " 4 2 1 2 1 1"
        AddEntry(89, Chr(25), "y", "89", "2 1 2 1 4 1") ' " 2 1 2 1 4 1"
        AddEntry(90, Chr(26), "z", "90", "2 1 4 1 2 1") ' " 2 1 4 1 2 1"
        AddEntry(91, Chr(27), "{", "91", "4 1 2 1 2 1") ' " 4 1 2 1 2 1"
        AddEntry(92, Chr(28), "|", "92", "1 1 1 1 4 3") ' " 1 1 1 1 4 3"
        AddEntry(93, Chr(29), "}", "93", "1 1 1 3 4 1") ' " 1 1 1 3 4 1"
        AddEntry(94, Chr(30), "~", "94", "1 3 1 1 4 1") ' " 1 3 1 1 4 1"
        AddEntry(95, Chr(31), Chr(127), "95", "1 1 4 1 1 3") ' " 1 1 4 1 1 3"

        ' Rows 96 to 106 carry names instead of characters. Switch symbols are found by name in
        ' the column of the set being left. CODE B exists only in the A and C columns (row 100),
        ' CODE A only in the B and C columns (row 101), and CODE C in A and B (row 99).
        AddEntry(96, "FNC 3", "FNC 3", "96", "1 1 4 3 1 1") ' " 1 1 4 3 1 1"
        AddEntry(97, "FNC 2", "FNC 2", "97", "4 1 1 1 1 3") ' " 4 1 1 1 1 3"
        AddEntry(98, "SHIFT", "SHIFT", "98", "4 1 1 3 1 1") ' " 4 1 1 3 1 1"
        AddEntry(99, "CODE C", "CODE C", "99", "1 1 3 1 4 1") ' " 1 1 3 1 4 1"
        AddEntry(100, "CODE B", "FNC 4", "CODE B", "1 1 4 1 3 1") ' " 1 1 4 1 3 1"
        AddEntry(101, "FNC 4", "CODE A", "CODE A", "3 1 1 1 4 1") ' " 3 1 1 1 4 1"
        AddEntry(102, "FNC 1", "FNC 1", "FNC 1", "4 1 1 1 3 1") ' " 4 1 1 1 3 1"
        AddEntry(103, "Start A", "Start A", "Start A", "2 1 1 4 1 2") ' " 2 1 1 4 1 2"
        AddEntry(104, "Start B", "Start B", "Start B", "2 1 1 2 1 4") ' " 2 1 1 2 1 4"
        AddEntry(105, "Start C", "Start C", "Start C", "2 1 1 2 3 2") ' " 2 1 1 2 3 2"
        ' The stop row has seven widths while every other row has six, so each Code 128 string has
        ' 6k+1 digits. The print routines therefore meet a lone final digit.
        AddEntry(106, "Stop", "Stop", "Stop", "2 3 3 1 1 1 2") ' " 2 3 3 1 1 1 2"

    End Sub

    ' Return the barcode for the specified string.
    Public Function Code128_Str(ByVal Str_Renamed As String)

        ' Build the main ean
        Code128_Str = Replace(BuildStr128(Str_Renamed), " ", "")

    End Function

    ''' <summary>
    ''' Produces the space-separated width string for Str_Renamed: a start symbol, one symbol per
    ''' character or digit pair with set-switch symbols inserted where needed, a modulo-103 check
    ''' symbol and the stop. Worked example for "1234": Start C gives 105×1 and FNC 1 gives 102×1,
    ''' totalling 207. Pair 12 adds 12×2 = 24 and pair 34 adds 34×3 = 102, giving 333. Since 333 Mod
    ''' 103 = 24, row 24 ("311222") becomes the check symbol.
    ''' </summary>
    Private Function BuildStr128(ByVal Str_Renamed As String) As String
        Dim CodeType As eCodeType
        Dim CharStr As String '  Current character from Str
        Dim CharIndx As Short '  XREF index to current Char
        Dim CheckSum As Integer '  Barcode checksum (weigthed total)
        Dim CheckSumIndx As Short '  XREF index to checksum character

        Dim CountIndx As Integer

        ' Always automatic codeset switching

        BuildStr128 = ""

        ' Strings that begin with two digits open in set C and everything else opens in set B. Set
        ' A is never the starting set here and is reached only by switching.
        CodeType = eCodeType.eCode_CodeSetB

        If Str_Renamed Like "##*" Then
            CodeType = eCodeType.eCode_CodeSetC
        End If

        CheckSum = 0
        CountIndx = 1 ' Position in weighting factor

        ' Handle and add start character
        Select Case CodeType

            Case eCodeType.eCode_CodeSetA
                CheckSum = CheckSum + (103 * CountIndx)
                BuildStr128 = Trim(BuildStr128) & " 2 1 1 4 1 2"
            Case eCodeType.eCode_CodeSetB
                CheckSum = CheckSum + (104 * CountIndx)
                BuildStr128 = Trim(BuildStr128) & " 2 1 1 2 1 4"
            Case eCodeType.eCode_CodeSetC
                CheckSum = CheckSum + (105 * CountIndx)
                BuildStr128 = Trim(BuildStr128) & " 2 1 1 2 3 2"

                ' Add FNC 1 after the start character

                If CountIndx = 1 Then
                    ' CountIndx is still 1 here, so FNC 1 gets weight 1 like the start. It then
                    ' advances, so the first data symbol gets weight 2.
                    BuildStr128 = BuildStr128 & "4 1 1 1 3 1" ' " 4 1 1 1 3 1"
                    CheckSum = CheckSum + (102 * CountIndx)
                    CountIndx = CountIndx + 1
                End If
        End Select

        Dim Code_Renamed As eCodeType
        ' Code_Renamed tracks the set last emitted into the barcode, while CodeType is the set
        ' wanted for the current character. When the two differ, a switch symbol is emitted.
        Code_Renamed = CodeType
        ' Loop through entire string
        Do While (Len(Str_Renamed) <> 0)
            ' Automatically switch to codeset C if at least four numeric characters,
            ' unless we are already using codeset C

            If Str_Renamed Like "####*" Then
                ' A run of at least four digits forces set C even from B or A. Shorter digit runs
                ' met while in B or A stay there and are encoded one digit at a time.
                CodeType = eCodeType.eCode_CodeSetC
            End If
            ' In set C only a real digit pair is taken. A lone trailing digit or a non-digit is
            ' taken singly, and since single characters never appear in the C column, the lookup
            ' below falls through to another set.
            If CodeType = eCodeType.eCode_CodeSetC And Mid(Str_Renamed, 1, 2) Like "##" Then
                CharStr = Mid(Str_Renamed, 1, 2)
            Else
                CharStr = Mid(Str_Renamed, 1, 1)
            End If

            ' Lookup in Code array

            CharIndx = GetCharIndex(CharStr, CodeType, True)
            ' A character found in no column (GetCharIndex returns -1) produces no symbol and no
            ' checksum term, but it is still consumed below.
            If CharIndx <> -1 Then
                ' See if we should change codeset
                If CodeArr(CharIndx).BSet = CharStr And ((CodeType = eCodeType.eCode_CodeSetC And CodeArr(CharIndx).CSet <> CharStr) Or (CodeType = eCodeType.eCode_CodeSetA And CodeArr(CharIndx).ASet <> CharStr)) Then

                    ' Chooses the set for this character. It prefers B when the character is in B
                    ' but not in the current A or C column, moves to A for characters only A
                    ' holds, and otherwise uses C when the text is in the C column. Example: in
                    ' set C a lone "5" is found through the B column at row 21, whose CSet is
                    ' "21", so the set becomes B.
                    CodeType = eCodeType.eCode_CodeSetB
                ElseIf CodeArr(CharIndx).ASet = CharStr And CodeArr(CharIndx).BSet <> CharStr Then
                    CodeType = eCodeType.eCode_CodeSetA
                ElseIf CodeArr(CharIndx).CSet = CharStr Then
                    CodeType = eCodeType.eCode_CodeSetC
                End If

                ' See if we need Code set switch code

                Dim PrevChar As Short
                ' The switch symbol is looked up without recursion in the column of the set being
                ' left, and it is weighted and counted like any data symbol. Example: going from B
                ' to A finds "CODE A" at row 101 of the B column.
                If Code_Renamed <> CodeType Then

                    Select Case CodeType
                        Case eCodeType.eCode_CodeSetA ' Switch to Codeset A
                            PrevChar = GetCharIndex("CODE A", Code_Renamed, False)
                        Case eCodeType.eCode_CodeSetB ' Switch to Codeset B
                            PrevChar = GetCharIndex("CODE B", Code_Renamed, False)
                        Case eCodeType.eCode_CodeSetC ' Switch to Codeset C
                            PrevChar = GetCharIndex("CODE C", Code_Renamed, False)
                    End Select

                    CheckSum = CheckSum + PrevChar * CountIndx
                    BuildStr128 = Trim(BuildStr128) & " " & CodeArr(PrevChar).BarSpacePattern
                    CountIndx = CountIndx + 1
                    Code_Renamed = CodeType
                End If

                ' Add new character to ean

                BuildStr128 = Trim(BuildStr128) & " " & CodeArr(CharIndx).BarSpacePattern
                ' The weight is the symbol's position after the start, and earlier switch symbols
                ' count toward it.
                CheckSum = CheckSum + (CharIndx * CountIndx)
                CountIndx = CountIndx + 1

            End If

            ' Remove character

            If Len(CharStr) = 2 Then
                ' A digit pair taken in set C consumes two characters; anything else consumes
                ' one character.
                Str_Renamed = Mid(Str_Renamed, 3)
            Else
                Str_Renamed = Mid(Str_Renamed, 2)
            End If

        Loop

        ' Calculate and add checksum

        CheckSumIndx = (CheckSum Mod 103)
        ' The remainder, 0 to 102, is itself a row index, so the check symbol reuses the data
        ' pattern that has that value.
        BuildStr128 = Trim(BuildStr128) & " " & CodeArr(CheckSumIndx).BarSpacePattern

        ' Add Stop code
        BuildStr128 = Trim(BuildStr128) & " 2 3 3 1 1 1 2"

    End Function
    ''' <summary>
    ''' Searches one column linearly for an exact text match and returns the first matching row. A
    ''' For loop that runs to completion leaves tmpIndex at UBound + 1, which is how a miss is
    ''' detected. With Recurse True, a miss is retried in the other two columns in a fixed order (A:
    ''' C then B; B: A then C; C: B then A), each without further recursion. The result is -1 only
    ''' when no column holds the text.
    ''' </summary>
    Private Function GetCharIndex(ByVal Char_Renamed As String, ByVal CodeType As eCodeType, ByVal Recurse As Boolean) As Short

        Dim tmpIndex As Integer
        Dim CharIndex As Short = 0


        Select Case CodeType
            Case eCodeType.eCode_CodeSetA
                For tmpIndex = 0 To UBound(CodeArr)
                    If Char_Renamed = CodeArr(tmpIndex).ASet Then
                        Exit For
                    End If
                Next tmpIndex
            Case eCodeType.eCode_CodeSetB
                For tmpIndex = 0 To UBound(CodeArr)
                    If Char_Renamed = CodeArr(tmpIndex).BSet Then
                        Exit For
                    End If
                Next tmpIndex
            Case eCodeType.eCode_CodeSetC
                For tmpIndex = 0 To UBound(CodeArr)
                    If Char_Renamed = CodeArr(tmpIndex).CSet Then
                        Exit For
                    End If
                Next tmpIndex
        End Select

        If tmpIndex = UBound(CodeArr) + 1 Then

            ' Didn't find it
            If Not Recurse Then
                CharIndex = -1
            Else

                ' Didn't find it, try other code types

                Select Case CodeType
                    Case eCodeType.eCode_CodeSetA
                        CharIndex = GetCharIndex(Char_Renamed, eCodeType.eCode_CodeSetC, False)
                    Case eCodeType.eCode_CodeSetB
                        CharIndex = GetCharIndex(Char_Renamed, eCodeType.eCode_CodeSetA, False)
                    Case eCodeType.eCode_CodeSetC
                        CharIndex = GetCharIndex(Char_Renamed, eCodeType.eCode_CodeSetB, False)
                End Select

                If CharIndex = -1 Then

                    ' Try other code type again

                    Select Case CodeType
                        Case eCodeType.eCode_CodeSetA
                            CharIndex = GetCharIndex(Char_Renamed, eCodeType.eCode_CodeSetB, False)
                        Case eCodeType.eCode_CodeSetB
                            CharIndex = GetCharIndex(Char_Renamed, eCodeType.eCode_CodeSetC, False)
                        Case eCodeType.eCode_CodeSetC
                            CharIndex = GetCharIndex(Char_Renamed, eCodeType.eCode_CodeSetA, False)
                    End Select
                End If

            End If
        Else

            ' Found it
            CharIndex = tmpIndex
        End If

        GetCharIndex = CharIndex

    End Function

    ''' <summary>
    ''' Predicts the pixel width of a Code 128 drawing by summing every width digit of the encoded
    ''' string, scaling by BarWidth and adding a fixed 28×BarWidth. Example for "1234": five
    ''' 11-module symbols and the 13-module stop give 68, so the result is 96 at BarWidth 1. Unlike
    ''' Code128_Print, BarWidth is not raised to 1 here, so 0 yields 0.
    ''' </summary>
    Public Function Code128_GetWidth(ByVal Str_Renamed As String, Optional ByVal BarWidth As Short = 1) As Integer

        Dim CodeStr As String
        Dim Ndx As Integer
        Dim CheckSum As Integer
        Dim Ean As Integer

        ' As in Code128_Print, spaces and parentheses are stripped, so the same symbols are
        ' measured.
        Str_Renamed = Replace(Str_Renamed, " ", "")
        Str_Renamed = Replace(Str_Renamed, "(", "")
        Str_Renamed = Replace(Str_Renamed, ")", "")

        Carga_Datos_Ean128()
        CodeStr = Replace(Code128_Str(Str_Renamed), " ", "")

        ' Calculate ean lenght

        For Ndx = 1 To Len(CodeStr)
            ' Each character is one width because AddEntry stored the patterns without spaces and
            ' every width is a single digit.
            CheckSum = CheckSum + Val(Mid(CodeStr, Ndx, 1))
        Next Ndx

        Ean = (CheckSum * BarWidth) + (28 * BarWidth)

        Code128_GetWidth = Ean

    End Function
    ''' <summary>
    ''' Resizes Pic to TamX × TamY, draws the Code 128 bars for Str_Renamed into a new bitmap of
    ''' that size and installs it as Pic.Image. Bars start 5×BarWidth from the left edge and are
    ''' 75×BarWidth tall regardless of TamY. Anything drawn beyond the bitmap's edges is clipped.
    ''' </summary>
    Public Sub Code128_Print(ByVal Str_Renamed As String, ByRef Pic As PictureBox, ByVal BarWidth As Short, ByVal TamX As Integer, ByVal TamY As Integer)

        Dim codigo As String
        Dim StAux As String
        Dim ini As String
        Dim Ndx As Integer
        Dim P As Integer
        Dim Patron As String
        Dim Car As String

        Dim Codeset As String
        Dim CodeStr As String
        Dim i As Integer
        Dim j As Integer
        Dim XPos As Integer

        Str_Renamed = Replace(Str_Renamed, " ", "")
        Str_Renamed = Replace(Str_Renamed, "(", "")
        Str_Renamed = Replace(Str_Renamed, ")", "")

        '   Sets up the codearray with ean information
        Carga_Datos_Ean128()

        '   Resets narrow bar width

        If BarWidth < 1 Then
            ' With a width of 0 or less, the inner drawing loop would draw nothing and XPos would
            ' never advance, so the module width is kept at one pixel or more.
            BarWidth = 1
        End If

        '   Sets up drawing object
        Dim hPen As New Pen(Brushes.Black)

        Pic.Width = TamX
        Pic.Height = TamY

        Dim MyImage As New Bitmap(Pic.Width, Pic.Height)
        Dim Graphic1 = Graphics.FromImage(MyImage)

        Dim blackPen As New Pen(Brushes.Black)
        Graphic1.Clear(Color.White)

        ' Create Ean

        codigo = Code128_Str(Str_Renamed)

        codigo = Replace(codigo, " ", "")
        StAux = ""
        ' Regroups the digits six at a time and takes one extra digit after the last group. For a
        ' string of 6k+1 digits, as BuildStr128 produces, removing the spaces afterwards gives
        ' back the same digit string.
        For j = 1 To Int(Len(codigo) / 6)
            For i = 1 To 6
                P = 6 * (j - 1) + i
                StAux = StAux & (Mid(codigo, P, 1) & " ")
            Next
            If j = Int(Len(codigo) / 6) Then
                P = P + 1
                StAux = StAux & (Mid(codigo, P, 1))
            Else
                StAux = StAux & ("     ")
            End If
        Next

        codigo = Replace(StAux, " ", "")

        Car = ""

        Codeset = "C"

        CodeStr = ""
        ' Reads each six-digit chunk back to its symbol text, starting in set C and changing set
        ' whenever a CODE A, CODE B or CODE C name is met.
        For Ndx = 1 To Len(codigo) Step 6

            Patron = Mid(codigo, Ndx, 6)
            ' P stops at 107, one past the last row. A chunk that matches no pattern therefore
            ' appends nothing, and the scan ends without indexing outside the table.
            P = 0
            Do
                If Patron = CodeArr(P).BarSpacePattern Then
                    Select Case Codeset
                        Case "A"
                            Car = CodeArr(P).ASet
                        Case "B"
                            Car = CodeArr(P).BSet
                        Case "C"
                            Car = CodeArr(P).CSet
                    End Select
                    CodeStr = CodeStr & Car


                    ' Check for Code shift

                    If Mid(Car, 1, 4) = "CODE" Then
                        Codeset = Replace(Car, "CODE ", "")
                    End If
                    Exit Do
                End If
                P = P + 1
            Loop Until P = 107
        Next Ndx

        ' Sets a left margin of five modules.
        XPos = 5 * BarWidth

        Do
            ' Digits alternate between bar and space. The first digit of each pair is the bar
            ' width in modules and the second is the gap that follows. Each module is drawn as
            ' BarWidth one-pixel lines side by side.
            ini = Left(codigo, 2)

            codigo = Mid(codigo, 3)

            For Ndx = 1 To Val(Left(ini, 1))
                For j = 0 To BarWidth - 1
                    Dim P1 As Point = New Point(XPos + j, 00)
                    Dim P2 As Point = New Point(XPos + j, 75 * BarWidth)
                    Graphic1.DrawLine(hPen, P1, P2)
                Next
                XPos = XPos + BarWidth
            Next Ndx
            ' Appending "0" makes a lone final digit read as a bar followed by no gap. With the
            ' stop "2331112", the last pass gets ini = "2".
            XPos = XPos + (Val(Mid(ini & "0", 2, 1)) * BarWidth)

        Loop While Len(codigo) <> 0
        Graphic1.Dispose()
        hPen.Dispose()
        blackPen.Dispose()
        Dim OldImage As Image = Pic.Image
        ' When Empresa returns True for this argument, the bitmap is rotated 270° and mirrored
        ' horizontally before being shown, which swaps its width and height. Otherwise it is shown
        ' as drawn.
        If Empresa("DORTELOR") Then
            MyImage.RotateFlip(RotateFlipType.Rotate270FlipX)
            Pic.Image = MyImage

        Else
            Pic.Image = MyImage
        End If
        ' The previous image is disposed only after Pic stops referencing it, so the control never
        ' paints a disposed image.
        If OldImage IsNot Nothing AndAlso OldImage IsNot MyImage Then
            OldImage.Dispose()
        End If


    End Sub

    ''' <summary>
    ''' Replaces CodeArr with 33 EAN-13 rows keyed in the ASet column. The keys are the guards
    ''' "ini", "fin" and "sep", plus each digit followed by its set letter, such as "7B". Digit
    ''' patterns have four widths, the outer guards three and the centre guard five. For each digit,
    ''' the A and C rows hold the same widths.
    ''' </summary>
    Private Sub Carga_Datos_Ean13()

        ReDim CodeArr(32)

        ' Codigo de arranque: 1 1 1
        AddEntry(0, "ini", "", "", "1 1 1")

        ' Codigo de fin: 1 1 1
        AddEntry(1, "fin", "", "", "1 1 1")

        ' Separador en mitad del Codigo: 1 1 1 1 1
        AddEntry(2, "sep", "", "", "1 1 1 1 1")

        ' Digitos en los juegos A, B y C
        AddEntry(3, "0A", "", "", "3 2 1 1")
        AddEntry(4, "0B", "", "", "1 1 2 3")
        AddEntry(5, "0C", "", "", "3 2 1 1")

        AddEntry(6, "1A", "", "", "2 2 2 1")
        AddEntry(7, "1B", "", "", "1 2 2 2")
        AddEntry(8, "1C", "", "", "2 2 2 1")

        AddEntry(9, "2A", "", "", "2 1 2 2")
        AddEntry(10, "2B", "", "", "2 2 1 2")
        AddEntry(11, "2C", "", "", "2 1 2 2")

        AddEntry(12, "3A", "", "", "1 4 1 1")
        AddEntry(13, "3B", "", "", "1 1 4 1")
        AddEntry(14, "3C", "", "", "1 4 1 1")

        AddEntry(15, "4A", "", "", "1 1 3 2")
        AddEntry(16, "4B", "", "", "2 3 1 1")
        AddEntry(17, "4C", "", "", "1 1 3 2")

        AddEntry(18, "5A", "", "", "1 2 3 1")
        AddEntry(19, "5B", "", "", "1 3 2 1")
        AddEntry(20, "5C", "", "", "1 2 3 1")

        AddEntry(21, "6A", "", "", "1 1 1 4")
        AddEntry(22, "6B", "", "", "4 1 1 1")
        AddEntry(23, "6C", "", "", "1 1 1 4")

        AddEntry(24, "7A", "", "", "1 3 1 2")
        AddEntry(25, "7B", "", "", "2 1 3 1")
        AddEntry(26, "7C", "", "", "1 3 1 2")

        AddEntry(27, "8A", "", "", "1 2 1 3")
        AddEntry(28, "8B", "", "", "3 1 2 1")
        AddEntry(29, "8C", "", "", "1 2 1 3")

        AddEntry(30, "9A", "", "", "3 1 1 2")
        AddEntry(31, "9B", "", "", "2 1 1 3")
        AddEntry(32, "9C", "", "", "3 1 1 2")

    End Sub

    ''' <summary>
    ''' Has no declared return type, so under Option Strict Off it returns the digit string as
    ''' Object.
    ''' </summary>
    Public Function Code13_Str(ByVal Str_Renamed As String)

        ' Build the main ean
        Code13_Str = Replace(BuildStr13(Str_Renamed), " ", "")

    End Function

    ''' <summary>
    ''' Expects at least 13 digits. The first digit only selects the letter pattern in CoSet and is
    ''' not drawn itself; digits 2 to 7 take those letters and digits 8 to 13 take C. The 13th digit
    ''' is encoded as supplied, and nothing here computes a check digit. A missing or non-digit
    ''' character yields a key absent from the table, GetCharIndex returns -1 and CodeArr(-1) raises
    ''' an exception.
    ''' </summary>
    Private Function BuildStr13(ByVal Str_Renamed As String) As String

        Dim tmpStr As String
        Dim CoSet As String
        Dim CodeType As eCodeType

        '   El primer digito establece el juego de Codigos (A, B o C)
        '   con el que se codifican los 12 digitos restantes

        CoSet = ""
        ' Every EAN-13 key is stored in the A column, so these lookups succeed on the first scan.
        CodeType = eCodeType.eCode_CodeSetA

        Select Case Mid(Str_Renamed, 1, 1)
            Case "0" : CoSet = "AAAAAACCCCCC"
            Case "1" : CoSet = "AABABBCCCCCC"
            Case "2" : CoSet = "AABBABCCCCCC"
            Case "3" : CoSet = "AABBBACCCCCC"
            Case "4" : CoSet = "ABAABBCCCCCC"
            Case "5" : CoSet = "ABBAABCCCCCC"
            Case "6" : CoSet = "ABBBAACCCCCC"
            Case "7" : CoSet = "ABABABCCCCCC"
            Case "8" : CoSet = "ABABBACCCCCC"
            Case "9" : CoSet = "ABBABACCCCCC"
        End Select

        tmpStr = ""

        ' Codigo de arranque

        Dim index As Short
        Dim Cont_Digito As Integer
        index = GetCharIndex("ini", CodeType, True)
        ' The guards have three and five widths, odd counts that flip which colour the next width
        ' gets. After the start guard each left digit begins with a space, and after the centre
        ' guard each right digit begins with a bar. The total is 3 + 24 + 5 + 24 + 3 = 59 digits.
        tmpStr = Trim(tmpStr) & CodeArr(index).BarSpacePattern  ' 1 1 1

        ' Example for "0123456789012": the leading "0" gives CoSet "AAAAAACCCCCC". At Cont_Digito
        ' 2, digit "1" combines with letter "A" into key "1A", which is row 6.
        For Cont_Digito = 2 To 13  ' Codificamos los 12 restantes digitos de Str_Renamed, estableciendo su juego primario A B o C
            ' con la localizacion de su letra en el String CoSet

            index = GetCharIndex(Mid(Str_Renamed, Cont_Digito, 1) & Mid(CoSet, Cont_Digito - 1, 1), CodeType, True)   ' Combina
            ' el digito con la letra A-B o C localizada de CoSet

            tmpStr = Trim(tmpStr) & " " & CodeArr(index).BarSpacePattern  ' Une los Codigos
            ' After the sixth encoded digit (position 7), the centre guard separates the half
            ' coded from CoSet's first six letters from the all-C half.
            If Cont_Digito = 7 Then
                index = GetCharIndex("sep", CodeType, True)
                tmpStr = Trim(tmpStr) & " " & CodeArr(index).BarSpacePattern  ' Introduce Codigo Central de separacion

            End If
        Next

        index = GetCharIndex("fin", CodeType, True) ' Introduce Codigos Correspondientes al Final
        tmpStr = Trim(tmpStr) & CodeArr(index).BarSpacePattern   ' " 1 1 1"

        BuildStr13 = tmpStr  ' Devuelve los codigos para ser pintado su Codigo.

    End Function


    ''' <summary>
    ''' Draws the EAN-13 bars for Str_Renamed the same way as Code128_Print. Pic is resized to TamX
    ''' × TamY, the margin is 5×BarWidth, bars are 75×BarWidth tall, and digits are read in pairs as
    ''' a bar followed by a space. The 59-digit string ends on a lone guard width, which the
    ''' appended "0" turns into a bar with no gap.
    ''' </summary>
    Public Sub Code13_Print(ByVal Str_Renamed As String, ByRef Pic As PictureBox, ByVal BarWidth As Short, ByVal TamX As Integer, ByVal TamY As Integer)

        Dim codigo As String
        Dim ini As String
        Dim Ndx As Integer

        Dim j As Integer
        Dim Primer_Codigo As Integer

        Str_Renamed = Replace(Str_Renamed, " ", "")
        Str_Renamed = Replace(Str_Renamed, "(", "")
        Str_Renamed = Replace(Str_Renamed, ")", "")

        '   Sets up the codearray with ean information

        Carga_Datos_Ean13()

        '   Resets narrow bar width

        If BarWidth < 1 Then
            BarWidth = 1
        End If

        '   Sets up drawing object
        Dim hPen As New Pen(Brushes.Black)

        Pic.Width = TamX
        Pic.Height = TamY

        Dim MyImage As New Bitmap(Pic.Width, Pic.Height)
        Dim Graphic1 = Graphics.FromImage(MyImage)

        Dim blackPen As New Pen(Brushes.Black)
        Graphic1.Clear(Color.White)

        ' Create Ean

        codigo = Code13_Str(Str_Renamed)
        codigo = Replace(codigo, " ", "")


        Primer_Codigo = 5 * BarWidth           ' coloca la primer raya del Codigo

        Do
            ini = Left(codigo, 2)
            codigo = Mid(codigo, 3)

            For Ndx = 1 To Val(Left(ini, 1))
                For j = 0 To BarWidth - 1
                    Dim P1 As Point = New Point(Primer_Codigo + j, 00)
                    Dim P2 As Point = New Point(Primer_Codigo + j, 75 * BarWidth)
                    Graphic1.DrawLine(hPen, P1, P2)
                Next
                Primer_Codigo = Primer_Codigo + BarWidth
            Next Ndx
            Primer_Codigo = Primer_Codigo + (Val(Mid(ini & "0", 2, 1)) * BarWidth)

        Loop While Len(codigo) <> 0
        Graphic1.Dispose()
        hPen.Dispose()
        blackPen.Dispose()

        ' la subrutina Code13_Print pasa la informacion al PictureBox "Pic" del Cod EAN ---> Pic.Image = MyImage
        Pic.Image = MyImage


    End Sub

End Module
