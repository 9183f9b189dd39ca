Namespace avShpIO
Module modShpIO
    ''' <summary>
    ''' Returns 0 when UBound fails, for example on an array that was never dimensioned. A caller
    ''' therefore cannot tell that case apart from a one-element array. The sibling functions below
    ''' behave the same way.
    ''' </summary>
    Public Function UboundLngX(ByRef a() As Integer) As Integer

        On Error GoTo Err_UboundLngX

        UboundLngX = UBound(a)

        Exit Function

Err_UboundLngX:
        'If an error has occured use a default value
        UboundLngX = 0
        Exit Function
    End Function

    Public Function UboundIntX(ByRef a() As Short) As Integer

        On Error GoTo Err_UboundIntX

        UboundIntX = UBound(a)

        Exit Function

Err_UboundIntX:
        'If an error has occured use a default value
        UboundIntX = 0
        Exit Function
    End Function

    Public Function UboundSngX(ByRef a() As Single) As Integer

        On Error GoTo Err_UboundSngX

        UboundSngX = UBound(a)

        Exit Function

Err_UboundSngX:
        'If an error has occured use a default value
        UboundSngX = 0
        Exit Function
    End Function

    Public Function UboundDblX(ByRef a() As Double) As Integer

        On Error GoTo Err_UboundDblX

        UboundDblX = UBound(a)

        Exit Function

Err_UboundDblX:
        'If an error has occured use a default value
        UboundDblX = 0
        Exit Function
    End Function

    ''' <summary>
    ''' The result is a Short, so an upper bound above 32767 overflows into the handler and comes
    ''' back as 0.
    ''' </summary>
    Public Function UboundStrX(ByRef sArray() As String) As Short

        On Error GoTo Err_UboundStrX

        UboundStrX = UBound(sArray)

        Exit Function

Err_UboundStrX:
        'If an error has occured use a default value
        UboundStrX = 0
        Exit Function
    End Function

    Public Sub Swap(ByRef a As Object, ByRef B As Object)

        Dim AA As Object

        ' Values pass through Object, so value types are boxed on the way.
        AA = B
        B = a
        a = AA
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of apo in k with se, in place.
    ''' </summary>
    Public Sub Replacement(ByRef k As String, ByRef apo As String, ByRef se As String)
        ' If sub cant complate its work return nothing
        On Error Resume Next

        ' If k or apo is empty, k is left unchanged.
        If Len(k) = 0 Or Len(apo) = 0 Then
            Exit Sub
        End If

        Dim A() As Byte, sb() As Byte, sd() As Byte
        Dim i As Integer, Pa As Integer, Pb As Integer, Sa As Integer, incre As Integer, Ml As Integer, anapo As Integer
        Dim dia() As Byte
        Dim ja As Integer, ii As Integer, Old_Ml As Integer
        Dim HasSe01 As Short
        HasSe01 = 0

        If Len(se) <> 0 Then If InStr(se, apo) <> 0 Then HasSe01 = 1


        ' When the replacement has the same length and does not contain apo, the text can be
        ' overwritten in place without rebuilding the string.
        If Len(se) = Len(apo) And HasSe01 = 0 Then

            anapo = 1 : incre = 1 : Sa = Len(se)
            Do While anapo <> 0
                anapo = InStr(incre, k, apo)
                If anapo > 0 Then Mid(k, anapo, Sa) = se : incre = anapo + Sa
            Loop

        Else
            'Convert strings to array of bytes
            A = StrConv(k, Vb6StrConv.vbFromUnicode)
            sb = StrConv(apo, Vb6StrConv.vbFromUnicode)
            sd = StrConv(se, Vb6StrConv.vbFromUnicode)

            'Get the boundaries of the ARRAYS
            Pa = UBound(A) + 1
            Pb = UBound(sb) + 1
            Sa = UBound(sd) + 1

            ' The output buffer starts at the input length plus a margin of 1000 + Sa. It is grown
            ' only when the replacement is longer than the search text, because otherwise the
            ' output cannot outgrow the input.
            Ml = 1000 + Sa : Old_Ml = Pa + Ml

            ReDim dia(Old_Ml)

            i = 1 : ja = 0 : ii = 0

            Do While i <= Pa

                'Check to see if the char is the same with the first char at the starting bought
                If A(i - 1) = sb(0) Then

                    If Sa > Pb Then If ja + Sa > Old_Ml Then Old_Ml = Old_Ml + Ml : ReDim Preserve dia(Old_Ml - 1)
                    For ii = 2 To Pb

                        If A(i + ii - 1 - 1) <> sb(ii - 1) Then

                            'No Match
                            ja = ja + 1
                            If Sa > Pb Then If ja > Old_Ml Then Old_Ml = Old_Ml + Ml : ReDim Preserve dia(Old_Ml - 1)
                            dia(ja - 1) = A(i - 1)
                            i = i + 1
                            GoTo ExitSearchA
                        End If
                    Next ii

                    For ii = 1 To Sa

                        ja = ja + 1
                        dia(ja - 1) = sd(ii - 1)
                    Next ii

                    i = i + Pb

                Else

                    ja = ja + 1
                    If Sa > Pb Then If ja > Old_Ml Then Old_Ml = Old_Ml + Ml : ReDim Preserve dia(Old_Ml - 1)
                    dia(ja - 1) = A(i - 1)
                    i = i + 1
                End If

ExitSearchA:
            Loop

            'If array dia not zero change k
            If ja Then

                ReDim Preserve dia(ja - 1) : k = StrConv(dia, Vb6StrConv.vbUnicode)

            Else

                'kill the zero length string
                k = vbNullString
            End If

        End If

    End Sub

    ''' <summary>
    ''' Overwrites only one character of kh per match, using the first character of A2. Because the
    ''' parameters are ByRef, the caller's A1 and A2 are emptied on return.
    ''' </summary>
    Public Sub AllagiCha(ByRef kh As String, ByRef A1 As String, ByRef A2 As String)

        Dim anapo As Integer : Dim incre As Integer : incre = 1 : anapo = 1
        Do While anapo <> 0
            anapo = InStr(incre, kh, A1)
            If anapo = 0 Then Exit Do
            Mid(kh, anapo, 1) = A2 : incre = anapo + 1
        Loop
        'Gc
        A1 = vbNullString : A2 = vbNullString
    End Sub

    ''' <summary>
    ''' Splits sString on sDel into sArr(1..count) and returns the count. sArr(0) is unused. For
    ''' example, "a,,b" with "," gives 3 tokens: "a", "" and "b".
    ''' </summary>
    Public Function GetToken(ByRef sString As String, ByRef sArr() As String, ByRef sDel As String) As Integer

        Dim Token As Integer : Dim iLoc As Integer : Dim iLast As Integer : Dim TempStr As String
        Dim iSizeOfArray As Integer

        If Len(sString) = 0 Then
            ReDim sArr(0)
            GetToken = 0 : Exit Function
        End If
        iSizeOfArray = 50
        ReDim sArr(iSizeOfArray) : TempStr = sString
        ' A trailing delimiter is added so the last token is found. Input that already ends with
        ' the delimiter therefore gets no extra empty token.
        If Right(TempStr, Len(sDel)) <> sDel Then TempStr = TempStr & sDel

        iLoc = 1 : iLast = 1
        Do While iLoc <> 0
            iLoc = InStr(iLast, TempStr, sDel)
            If iLoc = 0 Then Exit Do
            Token = Token + 1
            ' The array grows in blocks of 50 and is trimmed to the token count at the end.
            If Token > iSizeOfArray Then iSizeOfArray = iSizeOfArray + 50 : ReDim Preserve sArr(iSizeOfArray)

            If iLoc > iLast Then sArr(Token) = Mid(TempStr, iLast, iLoc - iLast) Else sArr(Token) = vbNullString
            iLast = iLoc + Len(sDel)
        Loop

        ReDim Preserve sArr(Token) : GetToken = Token

    End Function

    Public Function IsFile(ByRef sFile As String) As Boolean
        'This function will return true if it's a file, otherwise return false.
        On Error GoTo NoFile

        ' Zero-length files report False, and a missing file raises an error that lands on NoFile,
        ' which also returns False.
        If Not FileLen(sFile) = 0 Then IsFile = (True)

NoFile: ' if file not found

    End Function

    Public Sub DeleteFile(ByRef sFile As String)
        On Error Resume Next

        ' IsFile is False for zero-length files, so those are checked by length as well.
        ' Errors raised by Kill are ignored.
        If IsFile(sFile) OrElse FileLen(sFile) = 0 Then Kill(sFile)

    End Sub

    ''' <summary>
    ''' Strips only a three-character extension. "ab.shp" becomes "ab", while "a.shp" and "x.json"
    ''' are returned unchanged, apart from being trimmed.
    ''' </summary>
    Public Function sTrimExt3(ByRef sFile As String) As String

        Dim sTempFile As String, sOriginalFile As String
        Dim iExtensionSize As Short

        iExtensionSize = 3
        sTempFile = Trim(sFile)

        sOriginalFile = sTempFile

        If InStr(sTempFile, ".") Then
            If Len(sTempFile) - iExtensionSize - 1 > 1 Then
                If Mid(sTempFile, Len(sTempFile) - iExtensionSize, 1) = "." Then
                    sTempFile = Mid(sTempFile, 1, Len(sTempFile) - iExtensionSize - 1)
                End If
            End If
        End If

        sTrimExt3 = sTempFile

    End Function
End Module
End Namespace
