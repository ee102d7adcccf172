''' <summary>
''' Holds the application-wide state shared by forms and drawing classes: folder paths, row buffers,
''' highlight indices, panel sizes, bitmaps and lookup helpers. Translate sets the OpenDataDir paths
''' and creates the folders as a side effect. It must therefore have run with a non-Nothing Language
''' before code such as DataDraw2 builds icon paths from OpenDataDirData. FillerReadSeqNo scans a
''' file's tail with FindSequence to locate the last record carrying a marker and derives the next
''' sequence number from it. ShowWaitCursor and ShowWaitCursor1 are called as a pair around long
''' work.
''' </summary>
Module Module1

    Public MsgTitle As String

    Public LanguageCode As String
    Public LimitUser As String

    Public OpenDataDir As String
    Public OpenDataDirTemp As String
    Public OpenDataDirData As String

    Public OpenDataDirIOFile As String
    Public OpenDataDirWav As String
    Public OpenDataDirPhrase As String
    Public OpenDataDirServer As String
    Public OpenDataDirTracking As String
    Public OpenSurveyDataDir As String

    Public OpenDataWrite As String

    ''' <summary>
    ''' Rows DataDraw2 treats specially when LineNOa1 is 2: the Hz1 row is blanked and the Hz2 row
    ''' repainted.
    ''' </summary>
    Public Hz1 As Integer
    Public Hz2 As Integer

    Public RunIn As Short = 0

    Public OverSeqGameNo As Short = 24
    Public QuantityNO As Short = 25
    ''' <summary>
    ''' Panel width and height in pixels used by DataDraw2, which also steps panels down by
    ''' SubWideNO per slot.
    ''' </summary>
    Public WideNO As Short = 35
    Public SubWideNO As Short = 33

    Public IpAdd As String = ""

    Public Refused As Short = 0
    Public StartSeqNo As Integer = 0
    Public DelayNo As Integer = 180
    Public UnixServer As Short
    Public Run4 As Short


    Public Eclo1 As Short = 0
    Public OverSeqno As String = ""
    Public LineNO As Integer = 0
    Public LineNOB1 As Short = 0
    ''' <summary>
    ''' DataDraw2 mode: 1 clears the area and draws all six rows, 2 redraws only the Hz1 and Hz2
    ''' rows, and other values draw only the closing line and the header.
    ''' </summary>
    Public LineNOa1 As Short = 0
    Public LineNOC1 As Short = 0

    Public Bmp3 As Bitmap
    ''' <summary>
    ''' Target of every DataDraw2 constructor, so it must exist before the first DataDraw2 is built.
    ''' </summary>
    Public Bmp2 As Bitmap
    Public Bmp1 As Bitmap
    Public NoReg As Short
    ''' <summary>
    ''' Indices 0 to 10. DataDraw2 reads its rows from RemoteRows and its header text from index 10.
    ''' </summary>
    Public LocalRows(10) As String
    Public RemoteRows(10) As String

    Public AryFile As ArrayList
    ''' <summary>
    ''' DataDraw2 reads entry 0 of this list for rows whose type is not "f", so it must hold at
    ''' least one string then.
    ''' </summary>
    Public AryFile1 As ArrayList

    Public ColS1 As String
    Public RowS1 As String
    Public Const EM_SETINPUTMODE As Integer = &HDE

    Public Const EIM_SPELL As Integer = 0
    Public Const EIM_AMBIG As Integer = 1
    Public Const EIM_NUMBERS As Integer = 2

    ''' <summary>
    ''' Looks up Word in Data\DalderixFTPTranslate.txt and returns the text stored for it. Word
    ''' comes back unchanged when Language is Nothing, when no key matches, or when no text is found.
    ''' As a side effect it sets OpenDataDir and creates the Temp, Tracking, Server and Data folders
    ''' beside the executable. If anything throws, the error is shown in a message box titled MsgTitle
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function Translate(ByVal Word As String, ByVal Language As String) As String

        Dim i As Integer
        Dim LenNo As Integer
        Dim Loc1 As Integer


        Dim InWork As String
        Dim ColumA1 As String = "                          "
        Dim CR1() As Byte = New Byte(1) {}
        Dim LF1() As Byte
        Dim Key1() As Byte
        Dim KeyFrom() As Byte

        Dim i1 As Integer
        Dim ir As Integer
        Dim irb As Integer
        Dim FromFileS1 As String
        Dim SearchText As String

        Dim LenKey1 As Integer


        Dim zr As Integer
        Dim zr1 As Integer
        Dim zr2 As Integer
        Dim t As Integer
        Dim Read1 As IO.StreamReader
        Dim abmp() As Byte


        Dim zValue As String
        Dim Key1No As Integer
        Dim LenMove1 As Integer
        Dim Counter1 As Integer


        Try
            ' A Nothing Language returns before any folder work, leaving the OpenDataDir paths
            ' unset.
            If Language Is Nothing Then
                Return Word
            End If

            CR1 = System.Text.Encoding.UTF8.GetBytes(vbCr)
            LF1 = New Byte(1) {}
            LF1 = System.Text.Encoding.UTF8.GetBytes(vbLf)
            KeyFrom = New Byte(1) {}
            Key1 = New Byte(1) {}
            Key1 = System.Text.Encoding.UTF8.GetBytes("#")

            Dim Location As String
            Location = Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
            ' CodeBase ends with the executable's file name, so everything up to and including the
            ' last backslash is its folder: \X\app.exe gives \X\.
            OpenDataDir = Location.Substring(0, Location.LastIndexOf("\") + 1)
            OpenDataDirTemp = OpenDataDir & "Temp"
            If System.IO.Directory.Exists(OpenDataDirTemp) = False Then
                System.IO.Directory.CreateDirectory(OpenDataDirTemp)


            End If


            OpenDataDirTracking = OpenDataDir & "Tracking"
            If System.IO.Directory.Exists(OpenDataDirTracking) = False Then
                System.IO.Directory.CreateDirectory(OpenDataDirTracking)
            End If
            OpenDataDirServer = OpenDataDir & "Server"
            If System.IO.Directory.Exists(OpenDataDirServer) = False Then
                System.IO.Directory.CreateDirectory(OpenDataDirServer)
            End If
            OpenDataDirData = OpenDataDir & "Data"
            If System.IO.Directory.Exists(OpenDataDirData) = False Then
                System.IO.Directory.CreateDirectory(OpenDataDirData)
            End If

            ' The word is lower-cased first, so keys in the file must be stored in lower case;
            ' Translate("Open", ...) looks for "#open~".
            InWork = Word.ToLower
            SearchText = "#" & InWork & "~"


            FromFileS1 = OpenDataDirData & "\DalderixFTPTranslate.txt"

            LenKey1 = System.Text.Encoding.UTF8.GetBytes(SearchText).Length
            ReDim Key1(LenKey1)

            Key1 = System.Text.Encoding.UTF8.GetBytes(SearchText)


            ReDim abmp(100001)


            i1 = 0
            ir = 0

            Read1 = New IO.StreamReader(FromFileS1, System.Text.Encoding.UTF8)
            ' This first reader only measures the file length in bytes, which bounds the window
            ' loop.
            ir = Read1.BaseStream.Length
            Read1.Close()

            Read1 = New IO.StreamReader(FromFileS1, System.Text.Encoding.UTF8)


            ' The search begins at byte 3, so the first three bytes of the file are never matched.
            irb = 3
            zr1 = 0

            ' Successive 100000-byte windows overlap by one byte less than the key, so a key cut
            ' off at one window's end is found whole in the next. For "#open~" (6 bytes), each
            ' window starts 99995 bytes after the previous one.
            LenMove1 = 100000 - Key1.Length + 1


            Do
                Read1.BaseStream.Seek(irb, IO.SeekOrigin.Begin)
                Read1.BaseStream.Read(abmp, 0, 100000)
                Key1No = 0

                ' Jumps to the first "#" in the window; from then on only positions holding a "#"
                ' are compared against the whole key.
                For i = 0 To 100000
                    If abmp(i) = Key1(0) Then
                        Exit For
                    End If
                Next
                Key1No = i
                Do

                    ' When no further "#" is found, the index loop runs past 100000 and the next
                    ' window is read.
                    If Key1No > 100000 Then
                        Exit Do
                    End If

                    Counter1 = 0
                    For Loc1 = 0 To Key1.Length - 1
                        If Key1(Loc1) = abmp(Key1No + Loc1) Then
                            Counter1 = Counter1 + 1
                        Else
                            Exit For
                        End If
                    Next

                    If Counter1 = Key1.Length Then
                        If irb + Key1No < ir Then
                            zr1 = irb + Key1No - 1

                            Read1.Close()
                            Read1 = New IO.StreamReader(FromFileS1, System.Text.Encoding.UTF8)

                            ' Walks back from the byte before the match to the nearest line feed,
                            ' going no lower than byte 3, so the line read next starts at the
                            ' beginning of the line holding the key.
                            For zr = zr1 To 3 Step -1
                                Read1.BaseStream.Seek(zr, IO.SeekOrigin.Begin)
                                KeyFrom(0) = Read1.BaseStream.ReadByte

                                If KeyFrom(0) = LF1(0) Then
                                    Exit For
                                End If
                            Next

                            Read1.Close()
                            Read1 = New IO.StreamReader(FromFileS1, System.Text.Encoding.UTF8)
                            Read1.BaseStream.Position = zr + 1
                            zValue = Read1.ReadLine.ToString
                            ' The value is the text between the last "~" before Language and Language
                            ' itself. With SearchText "#abc~" and Language "(F)", the line
                            ' "#abc~Hello(E)~Bonjour(F)" yields "Bonjour".
                            LenNo = zValue.IndexOf(Language)

                            ' Language must start after the first character and have a "~" before
                            ' it, at an index above 0, or the untranslated Word is returned.
                            If LenNo > 0 Then
                                zr2 = zValue.LastIndexOf("~", LenNo)
                                If zr2 > 0 Then

                                    InWork = zValue.Substring(zr2 + 1, LenNo - zr2 - 1)
                                    Read1.Close()
                                    Return InWork

                                Else
                                    Read1.Close()
                                    Return Word

                                End If
                            Else
                                Read1.Close()
                                Return Word
                            End If
                        End If
                    Else
                        For t = Key1No + 1 To 100000
                            If abmp(t) = Key1(0) Then
                                Exit For
                            End If
                        Next
                        Key1No = t
                    End If
                Loop
                irb = irb + LenMove1

            Loop While irb < ir
            Read1.Close()
            abmp = Nothing
            Return Word
        Catch ex As Exception
            MsgBox(ex.ToString, , MsgTitle)
        End Try

    End Function
    ''' <summary>
    ''' Returns one more than the number stored in the last line holding Seq within the file's final
    ''' 100000 bytes. A missing file, a file of 10 bytes or less, or no match gives "1". Sno and Ono
    ''' count from where Seq starts, not from the line start: Seq "N=", Sno 2, Ono 3 and a last
    ''' match "N=041" give "42". A non-numeric slice makes the Integer conversion throw.
    ''' </summary>
    Public Function FillerReadSeqNo(ByVal FileS As String _
    , ByVal Seq As String _
    , ByVal Sno As Short _
    , ByVal Ono As Short) As String


        Dim Ln As Integer
        Dim ReadInText As String
        Dim ReadInTextB As String
        Dim Loc As Integer
        Dim Key1() As Byte

        Dim Read1 As IO.StreamReader
        Dim abmp() As Byte = New Byte(100000) {}
        Dim LenKey1 As Integer
        Dim Start As Integer
        Dim FromFileS As String

        Dim LenNo As String = "0000000000"


        Dim LenFile As Integer

        FromFileS = FileS

        If IO.File.Exists(FromFileS) = True Then
            Read1 = New IO.StreamReader(FromFileS, System.Text.Encoding.UTF8)
            LenFile = Read1.BaseStream.Length
            Read1.Close()
        Else
            ReadInTextB = "1"
            Return ReadInTextB
        End If

        If LenFile <= 10 Then
            ReadInTextB = "1"
            Return ReadInTextB
        End If

        ' Only the last 100000 bytes are searched, so a match earlier in a larger file is not
        ' seen.
        If LenFile > 100000 Then
            Start = LenFile - 100000
        Else
            Start = 0
        End If

        LenKey1 = System.Text.Encoding.UTF8.GetBytes(Seq).Length
        ReDim Key1(LenKey1)

        Key1 = System.Text.Encoding.UTF8.GetBytes(Seq)

        Read1 = New IO.StreamReader(FromFileS, System.Text.Encoding.UTF8)

        Read1.BaseStream.Seek(Start, IO.SeekOrigin.Begin)
        Read1.BaseStream.Read(abmp, 0, 100000)

        Loc = FindSequence(abmp, Key1)
        Read1.Close()

        If Loc >= 0 Then


            Read1 = New IO.StreamReader(FromFileS, System.Text.Encoding.UTF8)
            ' Start plus the match's offset in the buffer gives its byte position in the file.
            Read1.BaseStream.Position = Start + Loc

            ReadInText = Read1.ReadLine.ToString
            Read1.Close()
            ReadInTextB = ReadInText.Substring(Sno, Ono)
            Ln = ReadInTextB
            Ln = Ln + 1
            ReadInTextB = Ln.ToString
            Return ReadInTextB
        Else
            ReadInTextB = "1"
            Return ReadInTextB
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the last place in list where the whole of value stands, or -1 if
    ''' there is none.
    ''' </summary>
    Public Function FindSequence(ByVal list() As Byte, ByVal value() As Byte) As Integer
        Dim Length As Integer = value.Length
        Dim Key1(Length) As Byte
        Dim Counter As Integer
        Dim Loc As Integer
        Counter = 0

        ' Scans from the last start that fits down to 0, so the latest match wins: "ab" in "abab"
        ' returns 2. A value longer than list returns -1, and an empty value returns list.Length.
        For Loc = list.Length - Length To 0 Step -1
            For Counter = 0 To Length - 1
                If list(Loc + Counter) <> value(Counter) Then Exit For
            Next
            ' A For loop that runs to completion leaves Counter at Length, while an early Exit For
            ' leaves it smaller, so equality means a full match.
            If Counter = Length Then
                Return Loc
            End If
        Next
        Return -1
    End Function
    Public Sub ShowWaitCursor()
        'Display cursor as an hourglass.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Cursor.Show()
    End Sub
    Public Sub ShowWaitCursor1()
        'Restore normal cursor.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Cursor.Hide()
    End Sub
End Module
