' Renders a six-row listing panel into the shared Module1.Bmp2 and later paints that bitmap onto a
' caller's Graphics. The constructor does all the drawing. For each RemoteRows entry from the
' starting index, it splits the row on "^" into fields, then picks a row background, an icon image
' from the Data folder and coloured text. Last, it adds a pink header band carrying
' RemoteRows(10). setLocation turns a slot number into the panel's pixel offset and draw uses that
' offset, so setLocation must run before draw for any offset other than the origin. SplitFields is
' a byte-level splitter that the constructor applies to Module1.AryFile1(0).
Imports System.Drawing 'for the sake of space
''' <summary>
''' Paints one page of six rows from Module1.RemoteRows onto the shared Module1.Bmp2. It later draws
''' that bitmap at the position set by setLocation.
''' </summary>
Public Class DataDraw2
    Inherits Object
    'Win32 API: SHFILEINFO structure for information about the file
    Structure SHFILEINFO
        Public hIcon As IntPtr ' : icon 
        Public iIcon As Integer ' : icon index 
        Public dwAttributes As Integer ' : SFGAO_ flags 
        Public szDisplayName As String '    : Display name (or path) 
        Public szTypeName As String '   : Type name 
    End Structure

    'Win32 API: Api Function Declaration
    Declare Function SHGetFileInfo Lib "coredll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr

    'Win32 API: Flag constants.
    Private Const SHGFI_ICON As Integer = &H100 ' get icon 
    Private Const SHGFI_LARGEICON As Integer = &H0 ' get large icon 
    Private Const SHGFI_SMALLICON As Integer = &H1 ' get small icon 


    Private nIndex As Object = 0

    ''' <summary>
    ''' Slot number last passed to setLocation; chords holds the matching pixel offset.
    ''' </summary>
    Public Position As Integer = 0
    ''' <summary>
    ''' Replaced by a 12-point Arial font in the constructor and disposed at its end, so no member
    ''' may draw with f after an instance has been built.
    ''' </summary>
    Private f As Font = New Font("Impact", 14, FontStyle.Regular)
    Private chords As Point = New Point

    Public Sub setLocation(ByVal loc As Integer)
        Dim x As Object
        Dim y As Object
        x = Int(loc / 1)
        y = loc - (x * 1)
        x = x * Module1.SubWideNO
        y = y * Module1.WideNO
        ' Int(loc / 1) is loc and loc - loc * 1 is 0, so panels stack vertically at X = 0. Point
        ' takes (y, x), so the height product becomes the Y coordinate: loc 3 with SubWideNO 33
        ' gives (0, 99).
        chords = New Point(y, x)
        Position = loc
    End Sub

    ''' <summary>
    ''' First RemoteRows index drawn, recorded at the end of the constructor.
    ''' </summary>
    Public number As Integer
    ''' <summary>
    ''' Draws rows thisnumber to thisnumber + 5 onto Module1.Bmp2, which must already exist.
    ''' RemoteRows has indices 0 to 10, so thisnumber may be at most 5. LineNOa1 = 1 clears the area
    ''' and draws every row, while LineNOa1 = 2 redraws only rows Hz1 and Hz2.
    ''' </summary>
    Public Sub New(ByVal thisnumber As Integer)

        Dim gfsf As System.Drawing.Graphics

        Dim LineText(55) As String
        Dim LineName(20) As String
        Dim LineSize(20) As Short

        ' Drawing goes straight into the shared bitmap, so successive instances overwrite the same
        ' image, and with LineNOa1 = 2 the rows not redrawn keep what the previous pass left.
        gfsf = Graphics.FromImage(Module1.Bmp2)
        Dim textFont12 As New Font("Arial", 9, FontStyle.Regular)
        f = New Font("Arial", 12, FontStyle.Regular)
        Dim textFont As New Font("Arial", 14, FontStyle.Regular)
        Dim TextBrush1 As SolidBrush = New SolidBrush(Color.Blue)
        Dim TextBrush2 As SolidBrush
        Dim blackPen As New Pen(Color.Black)
        Dim grayPen As New Pen(Color.LightPink)
        Dim LineX As String
        Dim LineY() As Byte
        Dim ReadFileS As String
        Dim i As Integer
        Dim tete As Integer
        Dim looper As Short
        Dim RowNO1 As Short
        Dim v1 As String
        Dim v2 As String
        Dim x1 As String
        ' This local shadows Module1.Bmp2: icon images loaded below go into it, while the panel
        ' itself is drawn through gfsf into the shared bitmap.
        Dim Bmp2 As Object
        Bmp2 = New Bitmap(16, 16)
        Dim sizeFont As SizeF
        Dim sizeFont1 As SizeF
        Dim fileInfo2 As SHFILEINFO


        fileInfo2 = New SHFILEINFO()

        Dim shfi As SHFILEINFO = fileInfo2
        ' Pre-sizes the two strings to 260 and 80 characters, the fixed lengths SHGetFileInfo uses
        ' for the display name and type name.
        shfi.szDisplayName = New String(CType(vbNullChar, Char), 260)
        shfi.szTypeName = New String(CType(vbNullChar, Char), 80)

        ' Only a full redraw clears the area; a partial redraw relies on the previous image
        ' staying in place.
        If Module1.LineNOa1 = 1 Then
            gfsf.FillRectangle(New SolidBrush(Color.LemonChiffon), 0, 0 _
                      , Module1.WideNO, Module1.SubWideNO)
        End If

        For looper = 0 To 55
            LineText(looper) = ""
        Next

        looper = 0
        TextBrush2 = New SolidBrush(Color.Black)
        ' Rows are 18 pixels high and sit below the 20-pixel header band. Slot looper has its
        ' separator at 18 * looper + 20 and its content from 18 * looper + 21, so slot 2 has its
        ' separator at 56 and content from 57.
        RowNO1 = 18
        looper = 0
        Dim Block1 As Integer = 0
        ' looper is the on-screen slot 0 to 5, while Parts1 is the RemoteRows index; looper
        ' advances for skipped rows too, so each row keeps its own slot.
        For Parts1 As Short = thisnumber To thisnumber + 5
            If (Module1.LineNOa1 = 1) Or (Module1.LineNOa1 = 2 And _
              (Parts1 = Module1.Hz1 Or Parts1 = Module1.Hz2)) Then

                ' On a partial redraw the Hz1 row is blanked, unless Hz1 equals Hz2, so its old
                ' highlight is gone before the Hz2 row is repainted below.
                If Module1.LineNOa1 = 2 Then
                    If Parts1 = Module1.Hz1 Then
                        If Module1.Hz1 <> Module1.Hz2 Then
                            TextBrush2 = New SolidBrush(Color.LemonChiffon)
                            gfsf.FillRectangle(TextBrush2, 0, (RowNO1 * looper) + 21 _
                                , Module1.WideNO, RowNO1 - 1)
                        End If
                    End If
                End If

                gfsf.DrawLine(blackPen, 0, (RowNO1 * looper) + 20 _
                , Module1.WideNO, (RowNO1 * looper) + 20)

                ' An empty row string leaves only the separator line drawn for that slot.
                If Not Module1.RemoteRows(Parts1) = "" Then
                    Block1 = Block1 + 1

                    LineX = Module1.RemoteRows(Parts1)

                    Dim Start1 As Integer
                    Dim End1 As Integer
                    Dim Loc1 As Integer
                    Dim Loc2 As Integer

                    Start1 = 0
                    End1 = 0
                    Loc1 = 0

                    ' Only text followed by a caret becomes a field, and at most 50 fields are
                    ' kept. "B^fa.txt^" yields LineText(0) = "B" and LineText(1) = "fa.txt", and
                    ' anything after the last caret is dropped.
                    Do

                        Loc2 = LineX.IndexOf("^", Start1)
                        If Loc2 >= 0 Then

                            If Loc2 = Start1 Then
                                LineText(Loc1) = ""
                            Else
                                LineText(Loc1) = LineX.Substring(Start1, Loc2 - Start1)
                            End If

                            Loc1 = Loc1 + 1
                            Start1 = Loc2 + 1
                        End If
                        If (Loc2 < 0) Or (Loc1 > 49) Then
                            Exit Do
                        End If
                    Loop

                    TextBrush1 = New SolidBrush(Color.DarkBlue)

                    sizeFont = gfsf.MeasureString(v1, f)
                    sizeFont1 = gfsf.MeasureString(v2, f)


                    ' Field 0 = "B" marks a highlighted row painted light green; during a partial
                    ' redraw only the Hz2 row gets this fill.
                    If LineText(0) = "B" Then
                        If (Module1.LineNOa1 = 1) Or (Module1.LineNOa1 = 2 _
                               And Parts1 = Module1.Hz2) Then

                            TextBrush2 = New SolidBrush(Color.LightGreen)
                            gfsf.FillRectangle(TextBrush2, 0, (RowNO1 * looper) + 21 _
                            , Module1.WideNO, RowNO1 - 1)
                        End If
                    End If

                    ' Field 5 = "S" draws a pink right-pointing triangle of eight vertical lines
                    ' at x = 19 to 26. The first spans the row offset +21 to +37, and each next
                    ' line is a pixel shorter at both ends, ending at +28 to +30. The loop stops
                    ' when i2 reaches 9, since 19 is not below 18.
                    If LineText(5) = "S" Then
                        Dim i3 As Integer
                        Dim i2 As Integer
                        i3 = 19
                        i2 = 1
                        Do
                            gfsf.DrawLine(grayPen, i3 _
                                 , (RowNO1 * looper) + 20 + i2 _
                            , i3, (RowNO1 * looper) + 20 + (RowNO1 - i2))
                            i3 = i3 + 1
                            i2 = i2 + 1
                        Loop While (i2 * 2 + 1) < RowNO1

                    End If


                    ' Field 1 is a one-character type code followed by the name, so "fa.txt" gives
                    ' type "f" and name "a.txt". The field must be non-empty or Substring throws.
                    v1 = LineText(1)
                    v2 = v1.Substring(0, 1)
                    v1 = Trim(v1.Substring(1))
                    LineX = v1

                    ' Type "f" picks an icon from the first listed extension found in the
                    ' lower-cased name at any index above 0, checked in this order. Any other type
                    ' code gets the directory icon.
                    If v2 = "f" Then

                        If v1.ToLower.IndexOf(".jpg") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".png") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".bmp") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".gif") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".2bp") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".png") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".ico") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\picturebmp.jpg"

                        ElseIf v1.ToLower.IndexOf(".exe") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\extbmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".dll") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\dllbmp.jpg"

                        ElseIf v1.ToLower.IndexOf(".zip") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\zipbmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".cab") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\zipbmp.jpg"
                        ElseIf v1.ToLower.IndexOf(".rar") > 0 Then
                            ReadFileS = Module1.OpenDataDirData & "\zipbmp.jpg"

                        Else ' files

                            ReadFileS = Module1.OpenDataDirData & "\textbmp.jpg"
                        End If
                        ' Icons are loaded from the Data folder for every row and released once
                        ' drawn, and a missing file makes the Bitmap constructor throw.
                        Bmp2 = New Bitmap(ReadFileS.Replace("\", "/"))
                        gfsf.DrawImage(Bmp2, 1, (RowNO1 * looper) + 21)
                        Bmp2.Dispose()
                        Try
                        Catch ex As Exception

                        End Try

                    Else '--- folder sign


                        ' The first entry of Module1.AryFile1 is split on carets. When it starts
                        ' with "a", it needs at least four caret-terminated fields, or Values(3)
                        ' throws.
                        ReadFileS = Module1.AryFile1(0)
                        x1 = ReadFileS.Substring(0, 1)
                        Dim Values As New ArrayList
                        tete = System.Text.Encoding.UTF8.GetBytes(ReadFileS).Length
                        ReDim LineY(tete)
                        LineY = System.Text.Encoding.UTF8.GetBytes(ReadFileS)
                        Values = SplitFields(LineY, 2)


                        If x1 = "a" Then
                            ReadFileS = Values(3) & "\" & v1
                        Else

                            ReadFileS = "\" & v1
                        End If

                        ReadFileS = Module1.OpenDataDirData & "\directorybmp.jpg"

                        Bmp2 = New Bitmap(ReadFileS.Replace("\", "/"))
                        gfsf.DrawImage(Bmp2, 1, (RowNO1 * looper) + 21)
                        Bmp2.Dispose()
                        Try

                        Catch ex As Exception

                        End Try
                    End If

                    ' Type "a" rows draw the name at x = 17 in dark red. Field 4, with its line
                    ' breaks removed, follows at the name's measured width plus 19.
                    If v2 = "a" Then

                        sizeFont = gfsf.MeasureString(v1, f)
                        TextBrush1 = New SolidBrush(Color.DarkRed)
                        v2 = LineText(4)
                        For i = 0 To v2.Length - 1
                            tete = Asc(v2.Substring(i, 1))
                        Next
                        v2 = v2.Replace(vbCrLf, "")
                        gfsf.DrawString(v2, f, TextBrush1, sizeFont.Width + 19, (RowNO1 * looper) + 21)
                        gfsf.DrawString(v1, f, TextBrush1, 17, (RowNO1 * looper) + 21)

                    Else
                        ' Other rows show the name in dark blue, or dark green for type "f",
                        ' followed by the size and field 2 in the smaller font.
                        If v2 = "f" Then
                            TextBrush1 = New SolidBrush(Color.DarkGreen)
                        End If
                        gfsf.DrawString(v1, f, TextBrush1, 17, (RowNO1 * looper) + 21)

                        If v2 = "f" Then

                            v1 = LineText(3)

                            ' Sizes are rounded up to whole kilobytes: 1500 bytes is 1 KB with 476
                            ' bytes left over, so it shows as 2KB. Field 3 must be an integer, or
                            ' CLng throws out of the constructor.
                            i = Fix(CLng(v1) / 1024)
                            tete = CLng(v1) Mod 1024
                            If tete > 0 Then
                                i = i + 1
                            End If
                            ' The size is right-aligned to end at x = 325, just left of field 2,
                            ' which starts at x = 330.
                            v2 = Format(i, "###,###,###,##0")
                            v1 = v2 & "KB"
                            sizeFont = gfsf.MeasureString(v1, textFont12)
                            TextBrush1 = New SolidBrush(Color.DarkRed)
                            gfsf.DrawString(v1, textFont12, TextBrush1 _
                                 , 325 - sizeFont.Width, (RowNO1 * looper) + 23)
                        End If

                        v1 = LineText(2)
                        ' Field 2 is drawn with the brush left in TextBrush1: dark red after a
                        ' size on type "f" rows, dark blue otherwise.
                        gfsf.DrawString(v1, textFont12, TextBrush1, 330, (RowNO1 * looper) + 23)
                    End If
                End If
            End If
            looper = looper + 1
        Next

        ' After six slots looper is 6, so the closing line lies at 18 * 6 + 20 - 1 = 127.
        gfsf.DrawLine(blackPen, 0, (RowNO1 * looper) + 20 - 1 _
        , Module1.WideNO, (RowNO1 * looper) + 20 - 1)
        TextBrush2 = New SolidBrush(Color.LightPink)
        ' The header band fills y = 0 to 19, just above the first separator at y = 20.
        gfsf.FillRectangle(TextBrush2, 0, 0, Module1.WideNO, 20)
        ' The header text is RemoteRows(10), drawn with the brush left from the last row drawn.
        gfsf.DrawString(Module1.RemoteRows(10), textFont, TextBrush1, 0, 1)

        number = thisnumber
        f.Dispose()


        gfsf.Dispose()
    End Sub

    ''' <summary>
    ''' Loads the image at Rs1 and draws its whole area, scaled, into the top-left 24 by 24 pixels
    ''' of that same bitmap. It then returns the full-size bitmap, which the caller owns and
    ''' disposes.
    ''' </summary>
    Public Function Sr(ByVal Rs1 As String) As Image


        Dim gfs5 As System.Drawing.Graphics
        Dim gfs6 As System.Drawing.Rectangle
        Dim gfs7 As System.Drawing.Rectangle
        Dim LenX As Integer
        Dim LenY As Integer

        Dim boo2 As Bitmap = New Bitmap(Rs1)
        gfs5 = Graphics.FromImage(boo2)
        gfs6 = New Rectangle(0, 0, 24, 24)
        LenX = boo2.Width
        LenY = boo2.Height
        gfs7 = New Rectangle(0, 0, LenX, LenY)
        gfs5.DrawImage(boo2, gfs6, gfs7, GraphicsUnit.Pixel)
        gfs5.Dispose()

        gfs5 = Nothing
        Return boo2
    End Function

    Public Sub draw(ByVal g As Graphics)
        ' Paints the shared bitmap, so every instance shows the image left by the most recent
        ' constructor run, each at its own offset.
        g.DrawImage(Module1.Bmp2, chords.X, chords.Y)
    End Sub

    ''' <summary>
    ''' Splits a UTF-8 byte array on "," when Dot1 is 1 or on "^" when Dot1 is 2. Each separator
    ''' ends one field, empty fields come back as "", and bytes after the last separator are not
    ''' returned, so "a^^bc" gives "a" and "". ThisValue has one more slot than list, so a field
    ''' cannot overrun it.
    ''' </summary>
    Public Function SplitFields(ByVal list() As Byte, ByVal Dot1 As Short) As ArrayList
        Dim Values As New ArrayList
        Dim LenValue As Integer
        Dim Counter As Integer
        Dim ThisValue() As Byte
        Dim Key1() As Byte = New Byte(1) {}
        Dim ValueX As String
        LenValue = list.Length
        ReDim ThisValue(LenValue)
        If Dot1 = 1 Then
            Key1 = System.Text.Encoding.UTF8.GetBytes(",")
        ElseIf Dot1 = 2 Then
            Key1 = System.Text.Encoding.UTF8.GetBytes("^")
        End If

        Counter = 0
        For i As Integer = 0 To list.Length - 1
            ' Only the first byte of Key1 is compared, which covers both separators since each is
            ' a single byte in UTF-8.
            If list(i) = Key1(0) Then
                If Counter = 0 Then
                    ValueX = ""
                    Values.Add(ValueX)
                Else
                    ValueX = System.Text.Encoding.UTF8.GetString(ThisValue, 0, Counter)
                    Values.Add(ValueX)
                End If
                Counter = 0
            Else
                ThisValue(Counter) = list(i)
                Counter = Counter + 1
            End If
        Next
        Return Values
    End Function

End Class
