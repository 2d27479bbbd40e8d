''' <summary>
''' Keeps a stored key in a file beside the executable and checks it against a checksum built from
''' the application's product name and major version. The stored text, and every literal shown to
''' the user, passes through a reversible substitution pair: fnMonoFromStereo encodes and
''' fnStereoFromMono decodes, both driven by the shared MonoToStereo table. fnPowerIsMaximum is the
''' entry point: it reads the file with fnDecibelsLocation and validates it with fnDecibelPeakOk,
''' and it can prompt for a new key and save it with fnAudioPlacement. fnDecibelPeakOk also rejects
''' any key listed in a text resource downloaded by fnTubeGain.
''' </summary>
Module modWaveAnalysis7

#Region "  Constants "

    ''' <summary>
    ''' Substitution table: each character's 1-based position is shifted by a third of the table's
    ''' length (integer division) with wrap-around. Characters absent from the table pass through
    ''' unchanged, and the order must stay fixed for stored text to decode.
    ''' </summary>
    Private Const MonoToStereo = "O/Q&4#qa*GMrC< D?:8W7,v@;ZK~iULm0PE}Yt3ex|2^nH=h+uNBA(fyd'w%g.5o$1]J{_kl6SzI£9Vs-)!TcFR>[\bjpX"

#End Region

#Region "  Volume Level Handeling "

    ''' <summary>
    ''' Returns True when the stored key is valid, or when the user enters a valid key at the
    ''' prompt. Any runtime error jumps to L0 and yields False.
    ''' </summary>
    Public Function fnPowerIsMaximum(Optional ByVal IsDlgShower As Boolean = False) As Boolean

        On Error GoTo L0

        Dim strValidLicense As String = fnDecibelsLocation()
        If fnDecibelPeakOk(strValidLicense) = True Then
            Return True
        Else
            ' Reached only for a non-empty stored value of at most 1024 characters that failed
            ' validation.
            If Len(strValidLicense) > 0 And Len(strValidLicense) <= 1024 Then fnAudioPlacement(" ")
        End If

        ' Without the flag the function never prompts and falls straight to False.
        If IsDlgShower = True Then

            strValidLicense = InputBox(fnStereoFromMono("WR?3kH>I3Ha,%-tH?[{%H:HR3>O{HkI%*IOHOjHR*U5%?HA?*%3{k>H??3UH>%*3(Hk(3VH{[IO>H-ORHFCHp?*%3{k>H>k?3V,2-UH2-ORH2k{IkHAk>O5H**-FHI%H5k{?R?H2k{-U5O,H2-ORHIOHk23\{FO?H?%V{Hk?-HO7"), _
                fnStereoFromMono("H{F%.") &
                System.Windows.Forms.Application.ProductName & fnStereoFromMono("(H") &
                System.Windows.Forms.Application.ProductVersion.ToString & fnStereoFromMono("ppp?IO%{,%2{?k2H"))

            ' A key accepted here returns True even if saving it fails; only the message differs.
            If fnDecibelPeakOk(strValidLicense) = True Then
                If fnAudioPlacement(strValidLicense) = True Then
                    ' The binary compare runs against the lower-cased product name, so the decoded
                    ' fragment must itself be lower case to match.
                    If InStr(1, LCase(System.Windows.Forms.Application.ProductName), _
                             fnStereoFromMono("kl-*k"), CompareMethod.Binary) <= 0 Then
                        MsgBox(fnStereoFromMono("W?Ukk~Hk?OV{H**3H{-OV{%\H>k??k,O2UHk~H**%\HO%>-3H2-OJ") & _
                                                vbNewLine & vbNewLine & System.Windows.Forms.Application.ProductName & _
                                                fnStereoFromMono("(H") & System.Windows.Forms.Application.ProductVersion.ToString & _
                                                fnStereoFromMono("I%HjI%a2O\H?%H") & vbNewLine & _
                                                fnStereoFromMono("?k2-{3kFH?-IO~H?I%3{IO,HO?*3H{%HA2k(k\O£Hpk>O5H**-F") & _
                                                vbNewLine & _
                                                fnStereoFromMono("-ORHIkV\HR{%*3-tHVj%VHI%Hk*~3*%3(3HR*IOHk23HV,%V\") & _
                                                vbNewLine & _
                                                fnStereoFromMono("pk{%-MHjI%2k{?3|Hkl-*k=HFOHIO%?2k(H**-FHkV{Hk?3V,2-U") & _
                                                vbNewLine & _
                                                fnStereoFromMono("2-ORH?-H\OV?Hk?3k*UHA?{,kFFkHO5k>Hk?kV{Hka%*H-ORHFC") & _
                                                vbNewLine & _
                                                fnStereoFromMono("IO%?2k(H*-F2k\OUHkV{HO{HjI%>32jU-HR~H{2OUU-?Hk(%{%?OU") & _
                                                vbNewLine & _
                                                fnStereoFromMono("Wk{%-MHjI%2k{?3|Hkl-*k=HFO") & vbNewLine & vbNewLine & _
                                                fnStereoFromMono("p?{,->O2UHFOHkI%*H{3k2jH3HV,-?HjI%{2OUU-?H2OFH-ORHaI3V7"), _
                                                MsgBoxStyle.Information, fnStereoFromMono("pppjI%a2O\H?%Hk>O5H**-v"))
                    Else
                        MsgBox(System.Windows.Forms.Application.ProductName & fnStereoFromMono("(H") & _
                               System.Windows.Forms.Application.ProductVersion.ToString & fnStereoFromMono("pk>O5H**-FHI%HjI%a2O\H?%H") & _
                               vbNewLine & vbNewLine & fnStereoFromMono("{Ik5UO*k(k>Hk23\{FO?H?U*kVH{2OUU-?H>k-I%{IO,H2-OJ") & _
                               vbNewLine & fnStereoFromMono("?IO%{,%2{?k2HjI%{32kUmHpR3\Hk(%{%?OUH3HI%H>23\2OFHk(O5") & _
                               vbNewLine & fnStereoFromMono("?2-ORH?%HR{%*3IO%{,I-FH**-FH>I3H>k{F%*HIkk~Hk(3V") & _
                               vbNewLine & fnStereoFromMono("pROiIkHO{"), MsgBoxStyle.Information, _
                               fnStereoFromMono("pppjI%a2O\H?%Hk>O5H**-v"))
                    End If
                Else
                    ' Shown when the key validated but fnAudioPlacement could not write it.
                    MsgBox(fnStereoFromMono("p5k*~O2UH3H>k2k{I-O,IkH?3VHk>O5H**-v") & vbNewLine & vbNewLine & _
                           fnStereoFromMono("A{,k22O,Hk23H>k2k{IkHk([-ORH?*%3{k>HkV{HVj-OV{*T") & vbNewLine & _
                           fnStereoFromMono("?%HV,%V\H2O22kHI\OIaI-HI3Hk~HO{H?23kUU3Hk2kV{") & vbNewLine & _
                           fnStereoFromMono("O{HIk{{%2\HjI%k~H5O2FHR{%>%*3(H2-ORHjI%{Ik(k2U") & vbNewLine & _
                           fnStereoFromMono("k23\{FO?HkV{H{,3{IO,Hk?3k*$HpR**-F??k,,-?Hkj32O{?") & vbNewLine & _
                           fnStereoFromMono("A5k*~O2UH?%V{H{-O~3Ha?k>H{2OUU-?H?[2kIj%?k>H{,->O2U") & vbNewLine & _
                           fnStereoFromMono("pk,Ik2kFk2HkV{H?3H?*%3{k>H2OF:>%3UHk-t%I-H2-ORHjI%{O-t"), _
                           MsgBoxStyle.Exclamation, fnStereoFromMono("ppp?*%3{k>HjI%(3?H2O221"))
                End If
                Return True
            End If
        End If

' Shared exit for runtime errors and for every path where no valid key was found.
L0:
        On Error Resume Next
        Return False

    End Function

    ''' <summary>
    ''' Expects "checksum" &amp; delimiter &amp; reversed tail. The tail is reversed back and hashed
    ''' with the product version and name, and the result must equal the numeric prefix. Example
    ''' with tail "AB" (stored as "BA"), major version 2 and product name "x": 65·1 = 65, times 2 =
    ''' 130, plus 66·1 = 196, plus 120 = 316, so "316#BA" passes unless blacklisted.
    ''' </summary>
    Private Function fnDecibelPeakOk(Optional ByVal StereoChk As String = "", Optional ByVal MonoDelim As String = "#") As Boolean

        On Error GoTo L1

        Dim strStereoChk As String = Trim(StereoChk)
        Dim strDelim As String = Trim(MonoDelim)

        ' Blank key or blank delimiter returns the default False.
        If strStereoChk = "" Then Exit Function
        If strDelim = "" Then Exit Function

        Dim strStereoSound() As String = Split(strStereoChk, strDelim)
        If strStereoSound Is Nothing Then GoTo L1

        Dim intDeciBel As Integer
        Dim i As Integer
        Dim intChr As Integer

        Dim strChrToDeci As String
        Dim strLinkQuality As Integer
        Dim strBlackList() As String

        Dim strChrToMono, strChrToVersion, strChrToStereo As String

        ' Exactly one delimiter is required; zero or several delimiters give a different upper
        ' bound and fail.
        If UBound(strStereoSound) <> 1 Then Exit Function
        strChrToMono = strStereoSound(0)
        strChrToVersion = strDelim
        strChrToStereo = StrReverse(strStereoSound(1))

        If Len(strChrToMono) < 1 Or Len(strChrToVersion) < 1 Or Len(strChrToStereo) < 1 Then Exit Function

        ' Takes the major version, the digits before the first dot; "3.1.0" gives 3.
        strLinkQuality = InStr(Application.ProductVersion, ".") - 1
        If strLinkQuality > 0 Then

            strLinkQuality = Val(Left(Application.ProductVersion, strLinkQuality))

        Else

            ' With no usable dot, the whole version string is read, and values under 1 become 1 so
            ' the multiplication below cannot zero the sum.
            strLinkQuality = Val(Application.ProductVersion)
            If strLinkQuality < 1 Then strLinkQuality = 1

        End If

        intDeciBel = 0

        ' Odd positions are weighted by their own index before the version multiplier is applied.
        For i = 1 To Len(strChrToStereo) Step 2
            intDeciBel = intDeciBel + (Asc(Mid(strChrToStereo, i, 1)) * i)
        Next
        intDeciBel = intDeciBel * strLinkQuality
        ' Even positions are weighted by their distance from the end (length + 1 − i), added after
        ' the multiplier.
        For i = 2 To Len(strChrToStereo) Step 2
            intDeciBel = intDeciBel + (Asc(Mid(strChrToStereo, i, 1)) * (Len(strChrToStereo) + 1 - i))
        Next

        ' The lower-cased, trimmed product name adds its plain character codes, which ties a key
        ' to one product.
        strChrToDeci = LCase(Trim(Application.ProductName))
        For i = 1 To Len(strChrToDeci) Step 1
            intDeciBel = intDeciBel + Asc(Mid(strChrToDeci, i, 1))
        Next

        ' Val reads only the leading numeric part of the prefix. An Integer overflow in the sums
        ' or in CInt raises an error that lands at L1 as False.
        If CInt(Val(strChrToMono)) = intDeciBel Then

            ' The comparison is against the trimmed key exactly as passed in, line by line. A
            ' failed download returns an empty entry, which never matches a non-blank key.
            strBlackList = fnTubeGain(fnStereoFromMono("{l{p{?%*a,3*~05O,pl%Ikjk(3\p\\\00+U{{V"))
            For intChr = 0 To UBound(strBlackList)
                If strStereoChk = strBlackList(intChr) Then Return False
            Next

            Return True

        End If

L1:
        On Error Resume Next
        Return False

    End Function

    ''' <summary>
    ''' Opening in Binary mode creates the file if it is absent, so later reads and writes find it.
    ''' Returns False if the path cannot be opened.
    ''' </summary>
    Private Function fnCreateFile(ByVal FilePath As String) As Boolean

        On Error GoTo L0

        Dim bsFileNumber(0) As Integer
        bsFileNumber(0) = FreeFile()

        ' The 1024 is the record length argument; the handle is closed at once, so nothing is read
        ' or written here.
        FileOpen(bsFileNumber(0), FilePath, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, 1024)
        FileClose(bsFileNumber)

        Return True

L0:
        On Error Resume Next
        Return False

    End Function

    ''' <summary>
    ''' Returns the decoded, trimmed contents of the key file, or "" when the file is empty or
    ''' cannot be created or read.
    ''' </summary>
    Private Function fnDecibelsLocation() As String

        On Error GoTo L0

        Dim strIoDecibels As String = Application.StartupPath
        ' Ensures exactly one separator before the file name is appended.
        If Right(strIoDecibels, 1) <> "\" Then strIoDecibels = strIoDecibels & "\"
        strIoDecibels = strIoDecibels & fnStereoFromMono("{3>p?*%3{k>")

        If fnCreateFile(strIoDecibels) = False Then Exit Function

        Dim strMonoSound As String = Trim(My.Computer.FileSystem.ReadAllText(strIoDecibels))
        Dim strStereoSound As String = fnStereoFromMono(strMonoSound)

        ' An empty decode falls through to L0 and also returns "".
        If strStereoSound <> "" Then Return strStereoSound

L0:
        On Error Resume Next
        Return ""

    End Function

    ''' <summary>
    ''' Overwrites the stored key with the encoding of "-". That value has no delimiter, so
    ''' fnDecibelPeakOk rejects it.
    ''' </summary>
    Public Sub fnVolumeMute()

        fnAudioPlacement(" - ")

    End Sub

    ''' <summary>
    ''' Trims the text, encodes it and replaces the whole file. Text that is empty after trimming
    ''' encodes to "" and is not written, and the function returns False.
    ''' </summary>
    Private Function fnAudioPlacement(ByVal TronToWrite As String) As Boolean

        On Error GoTo L0

        Dim strIoDecibels As String = Application.StartupPath
        If Right(strIoDecibels, 1) <> "\" Then strIoDecibels = strIoDecibels & "\"
        strIoDecibels = strIoDecibels & fnStereoFromMono("{3>p?*%3{k>")

        If fnCreateFile(strIoDecibels) = False Then Exit Function

        Dim strStereoSound As String = Trim(TronToWrite)
        Dim strMonoSound As String = fnMonoFromStereo(strStereoSound)

        If strMonoSound <> "" Then
            My.Computer.FileSystem.WriteAllText(strIoDecibels, strMonoSound, False)
            Return True
        End If

L0:
        On Error Resume Next
        Return False

    End Function

    ''' <summary>
    ''' Encodes by reversing the string and then moving each table character forward by a third of
    ''' the table's length. Empty input or an error returns the input unchanged.
    ''' </summary>
    Public Function fnMonoFromStereo(ByVal strSoundEnMono As String) As String

        On Error GoTo L0

        If Len(strSoundEnMono) < 1 Then GoTo L0

        Dim lpCurrentChar As String
        Dim i, strInstr, strNewlocation As Integer

        Dim StrLength As Integer = Len(MonoToStereo)
        Dim strGenixMono As Integer = StrLength \ 3
        Dim myWorkingContent As String
        If strGenixMono < 1 Then GoTo L0

        myWorkingContent = StrReverse(strSoundEnMono)
        For i = 1 To Len(myWorkingContent)
            lpCurrentChar = Mid(myWorkingContent, i, 1)
            strInstr = InStr(MonoToStereo, lpCurrentChar, CompareMethod.Binary)
            If strInstr > 0 Then
                strNewlocation = strInstr + strGenixMono
                ' Wraps past the end; in a 9-character table the shift is 3, so position 8 becomes
                ' 11 and wraps to 2.
                While strNewlocation > StrLength
                    strNewlocation = strNewlocation - StrLength
                End While
                Mid(myWorkingContent, i, 1) = Mid(MonoToStereo, strNewlocation, 1)
            End If
        Next i
        Return myWorkingContent

L0:
        On Error Resume Next
        Return strSoundEnMono

    End Function

    ''' <summary>
    ''' Inverse of fnMonoFromStereo: it reverses again and shifts backwards by the same amount, so
    ''' decoding an encoded string restores the original. The loop direction does not matter,
    ''' because each character is mapped on its own.
    ''' </summary>
    Public Function fnStereoFromMono(ByVal strSoundEnStereo As String) As String

        On Error GoTo L0

        If Len(strSoundEnStereo) < 1 Then GoTo L0

        Dim lpCurrentChar As String
        Dim strInstr As Integer
        Dim strNewlocation As Integer

        Dim StrLength As Integer = Len(MonoToStereo)
        Dim strGenixMono As Integer = StrLength \ 3
        Dim myWorkingContent As String
        If strGenixMono < 1 Then GoTo L0

        myWorkingContent = StrReverse(strSoundEnStereo)
        Dim i As Integer

        For i = Len(myWorkingContent) To 1 Step -1
            lpCurrentChar = Mid(myWorkingContent, i, 1)
            strInstr = InStr(MonoToStereo, lpCurrentChar, CompareMethod.Binary)
            If strInstr > 0 Then
                strNewlocation = strInstr - strGenixMono
                ' Wraps below 1; in a 9-character table, position 2 − 3 = −1 becomes 8.
                While strNewlocation < 1
                    strNewlocation = StrLength + strNewlocation
                End While
                Mid(myWorkingContent, i, 1) = Mid(MonoToStereo, strNewlocation, 1)
            End If
        Next i
        Return myWorkingContent

L0:
        On Error Resume Next
        Return strSoundEnStereo

    End Function

    ''' <summary>
    ''' Shuffles the characters with random swaps, repeating whole rounds until no position holds
    ''' the same character as the input. Input shorter than 2 characters is returned as is.
    ''' </summary>
    Private Function fnPhaserEffect(Optional ByVal audioShifting As String = "") As String

        On Error GoTo L0

        Dim strResult As String

        Dim strStereo As Boolean
        Dim lpCurrentChar As String
        Dim i, intLenEff, R1, R2 As Integer

        Randomize()
        strResult = audioShifting

        intLenEff = Len(strResult)
        If intLenEff < 2 Then GoTo L0

        Do

            strStereo = False

            For i = 1 To intLenEff
                ' Rnd scaled to 0..len−1, rounded, plus 1 gives a valid 1-based index.
                R1 = CInt(Math.Round(Rnd(1) * (intLenEff - 1), 0)) + 1
                R2 = CInt(Math.Round(Rnd(1) * (intLenEff - 1), 0)) + 1
                lpCurrentChar = Mid(strResult, R1, 1)
                Mid(strResult, R1, 1) = Mid(strResult, R2, 1)
                Mid(strResult, R2, 1) = lpCurrentChar
            Next

            ' Any position whose character equals the original's at that index forces another
            ' round, including positions where different instances of a repeated character
            ' coincide.
            For i = 1 To intLenEff
                If Mid(strResult, i, 1) = Mid(audioShifting, i, 1) Then strStereo = True
            Next

        Loop While strStereo = True

        Return strResult

L0:
        On Error Resume Next
        Return audioShifting

    End Function

    ''' <summary>
    ''' Downloads the text at the given address and returns its trimmed, non-blank lines. Text with
    ''' no line break comes back whole in element 0, and any exception yields a two-element array
    ''' whose first entry is "".
    ''' </summary>
    Private Function fnTubeGain(ByVal intVoltage As String) As String()

        Dim strResult(1) As String
        Dim strLineFeed As String = ""

        Try

            Using connecting As New Net.WebClient
                strResult(0) = connecting.DownloadString(intVoltage)

                ' CR+LF is tested first so a Windows line ending is not split into an extra empty
                ' line by the single-character checks.
                If InStr(strResult(0), vbNewLine) > 0 Then
                    strLineFeed = vbNewLine
                ElseIf InStr(strResult(0), vbCr) > 0 Then
                    strLineFeed = vbCr
                ElseIf InStr(strResult(0), vbLf) > 0 Then
                    strLineFeed = vbLf
                Else
                    strLineFeed = ""
                End If

                If strLineFeed <> "" And InStr(strResult(0), strLineFeed) > 0 Then

                    Dim strCpy() As String = Split(strResult(0), strLineFeed)
                    ' Sized one larger than the split result; trailing slots stay Nothing if no
                    ' line is kept.
                    ReDim strResult(UBound(strCpy) + 1)

                    Dim i As Integer = 0
                    Dim X As Integer = -1

                    For i = 0 To UBound(strCpy)
                        If Trim(strCpy(i)) <> "" Then
                            X = X + 1
                            strResult(X) = Trim(strCpy(i))
                        End If
                    Next

                    ' Shrinks to just the kept lines; if every line was blank the oversized array
                    ' is returned unchanged.
                    If X >= 0 Then
                        ReDim Preserve strResult(X)
                    End If

                End If

            End Using

        Catch ex As System.Exception

            ReDim strResult(1)
            strResult(0) = ""

        End Try

        Return strResult

    End Function

#End Region

End Module
