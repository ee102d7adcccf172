' Renders a six-row file listing into the shared bitmap Bmp1, and later paints that bitmap onto a
' caller's Graphics. The constructor reads caret-separated rows from LocalRows, starting at the
' index it is given. For each row it draws a type icon, the name, a size and extra text, an
' optional highlight and marker, and a small thumbnail for image files. LineNOa1 selects either a
' full redraw or a refresh of only the rows Hz1 and Hz2. setLocation sets where draw places the
' bitmap, so it should run before draw; SplitFields breaks AryFile(0) into fields to build the
' local path that thumbnails are loaded from.
Imports System.IO
Imports System.Math
Imports System.Net.Sockets
Imports System.Runtime.InteropServices


Public Class DataDraw1
    Const SHGFI_ICON = &H100
    Const SHGFI_SMALLICON = &H1
    Const SHGFI_LARGEICON = &H0
    ''' <summary>
    ''' Platform call into coredll, the Windows CE shell library; it fills psfi with icon and name
    ''' data for a path, and uFlags takes the SHGFI constants above.
    ''' </summary>
    Public Declare Function SHGetFileInfo Lib "coredll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
    Private nIndex As Object = 0

    ''' <summary>
    ''' Mirrors the native structure; the constructor pads szDisplayName to 260 and szTypeName to 80
    ''' Chr(0) characters before use.
    ''' </summary>
    Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        Public szDisplayName As String
        Public szTypeName As String
    End Structure
    Public Position As Integer = 0

    ''' <summary>
    ''' Dividing by 1 leaves no remainder, so xPos is always 0 and only the row offset matters: loc
    ''' 3 puts the bitmap at (0, 3 * SubWideNO).
    ''' </summary>
    Public Sub setLocation(ByVal loc As Integer)
        Dim yPos As Object
        Dim xPos As Object

        yPos = Int(loc / 1)
        xPos = loc - (yPos * 1)

        yPos = yPos * SubWideNO
        xPos = xPos * WideNO

        chords = New Point(xPos, yPos)

        Position = loc

    End Sub

    ''' <summary>
    ''' Holds the first LocalRows index that the constructor rendered.
    ''' </summary>
    Public number As Integer
    Private f As New Font("Impact", 14, FontStyle.Regular)
    ''' <summary>
    ''' Top-left point used by draw; it stays at (0, 0) until setLocation runs.
    ''' </summary>
    Private chords As New Point

    ''' <summary>
    ''' Paints LocalRows entries thisnumber to thisnumber + 5 into six slots of Bmp1, then the title
    ''' bar.
    ''' </summary>
    Sub New(ByVal thisnumber As Integer)
        'drawing a slot in image and fill as the dirs &files transferred 
        'From server LIST command

        Dim strings(55) As String
        Dim arr(20) As String
        Dim newarr(20) As Int16
        Dim total1 As Integer
        Dim graph1 As Graphics
        ' All drawing goes to the shared Bmp1, so what is painted here persists after this
        ' instance and is seen by draw.
        graph1 = Graphics.FromImage(Bmp1)


        Dim str2, str4 As String
        Dim Arraylist1 As ArrayList
        Dim j1, j2, j3 As Integer
        Dim mPEN, mPEN1 As Pen
        Dim myBrush, BackBrush As SolidBrush
        Dim myfont2 As Font
        Dim currentindex As Integer
        Dim HZgpFont As New Font("Arial", 9, FontStyle.Regular)
        f = New Font("Arial", 12, FontStyle.Regular)
        myfont2 = New Font("Arial", 14, FontStyle.Regular)
        myBrush = New SolidBrush(Color.Blue)
        mPEN = New Pen(Color.Red)
        mPEN1 = New Pen(Color.LightPink)


        Dim mybmp1 As New Bitmap(16, 16)

        Dim imgSize, imgSize1 As SizeF
        Dim Ret As Rectangle
        Dim Fs1 As FileStream
        Dim img1 As Bitmap
        Dim rect1 As Rectangle
        Dim theinfo As New SHFILEINFO(), info As SHFILEINFO

        info = theinfo
        info.szDisplayName = New String(Chr(0), 260)
        info.szTypeName = New String(Chr(0), 80)


        ' Mode 1 clears the area and repaints every row; mode 2 repaints only the rows whose index
        ' is Hz1 or Hz2.
        If LineNOa1 = 1 Then
            graph1.FillRectangle(New SolidBrush(Color.White), 0, 0, WideNO, SubWideNO)
        End If

        Dim dirno As Int16
        ' strings is emptied once, not per row, so a row with fewer fields keeps the later fields
        ' left by the previous row.
        For dirno = 0 To 55
            strings(dirno) = ""
        Next


        Dim Prev As Int16
        Prev = 0

        BackBrush = New SolidBrush(Color.Black)
        Dim iEntry As Int16

        ' Each slot is 18 pixels tall below a 20-pixel title strip: slot 2 has its separator line
        ' at y = 18*2+20 = 56 and its fill from y 57, 17 pixels high.
        iEntry = 18
        Dim slotno As Int16
        slotno = 0

        Dim index As Int16
        Dim name, size1, begin1 As Integer
        Dim vartemp1, vartemp2, filedir As String

        total1 = 0
        For index = thisnumber To (thisnumber + 5)
            If LineNOa1 = 1 Or (LineNOa1 = 2 And (index = Hz1 Or index = Hz2)) Then

                ' In mode 2, Hz1 is the row losing its highlight, so it is painted white unless it
                ' is also Hz2.
                If LineNOa1 = 2 And index = Hz1 And Hz1 <> Hz2 Then
                    BackBrush = New SolidBrush(Color.White)
                    graph1.FillRectangle(BackBrush, 0, (iEntry * slotno) + 21, WideNO, iEntry - 1)
                End If

                graph1.DrawLine(mPEN, 0, (iEntry * slotno) + 20, WideNO, (iEntry * slotno) + 20)

                If LocalRows(index) <> "" Then

                    total1 += 1
                    str4 = LocalRows(index)

                    begin1 = 0
                    name = 0

                    currentindex = 0
                    ' Only text followed by a caret becomes a field, and at most 50 fields are
                    ' taken; "B^fx.txt^d^1500^^S^" gives fields 0 to 5 as B, fx.txt, d, 1500,
                    ' empty and S.
                    Do
                        currentindex = str4.IndexOf("^", begin1)
                        If currentindex >= 0 Then
                            If currentindex = begin1 Then
                                strings(name) = ""
                            Else
                                strings(name) = str4.Substring(begin1, currentindex - begin1)
                            End If
                            name += 1
                            begin1 = currentindex + 1
                        End If
                    Loop Until (currentindex < 0 Or name > 49)

                    myBrush = New SolidBrush(Color.DarkBlue)
                    imgSize = graph1.MeasureString(vartemp1, f)
                    imgSize1 = graph1.MeasureString(vartemp2, f)

                    ' A field 0 of "B" marks a highlighted row, shaded light blue on a full redraw
                    ' or when the row is Hz2.
                    If strings(0) = "B" Then
                        If LineNOa1 = 1 Or (LineNOa1 = 2 And index = Hz2) Then
                            BackBrush = New SolidBrush(Color.LightBlue)
                            graph1.FillRectangle(BackBrush, 0, (iEntry * slotno) + 21, WideNO, iEntry - 1)
                        End If
                    End If
                    ' j2 runs from 1 to 8 (it stops when 2*9+1 = 19 reaches 18), drawing eight
                    ' vertical lines at x 19 to 26, each shortened by j2 at both ends, which forms
                    ' a right-pointing triangle.
                    If strings(5) = "S" Then
                        j3 = 19
                        j2 = 1
                        Do
                            graph1.DrawLine(mPEN1, j3, (iEntry * slotno) + 20 + j2, j3, (iEntry * slotno) + 20 + (iEntry - j2))
                            j3 += 1
                            j2 += 1
                        Loop Until (j2 * 2) + 1 >= iEntry
                    End If

                    ' The first character of field 1 is a type code and the rest, trimmed, is the
                    ' name; str4 keeps the name for the thumbnail test below.
                    vartemp1 = strings(1)
                    vartemp2 = vartemp1.Substring(0, 1)
                    vartemp1 = Trim(vartemp1.Substring(1))
                    str4 = vartemp1

                    If vartemp2 = "f" Then
                        str2 = AryFile(0)

                        filedir = str2.Substring(0, 1)

                        Arraylist1 = New ArrayList
                        j1 = System.Text.Encoding.UTF8.GetBytes(str2).Length
                        Dim Assert3(j1) As Byte
                        Assert3 = System.Text.Encoding.UTF8.GetBytes(str2)

                        Arraylist1 = SplitFields(Assert3, 2)

                        If filedir = "a" Then
                            str2 = Arraylist1(3) & "\" & vartemp1
                        Else
                            str2 = "\" & vartemp1
                        End If
                        Arraylist1.Clear()

                        ' The match is a substring test with IndexOf > 0, so "a.jpg.txt" gets the
                        ' picture icon, while a name starting with the extension, such as ".zip",
                        ' falls through to the text icon.
                        If vartemp1.ToLower.IndexOf(".jpg") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".png") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".bmp") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".gif") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".2bp") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".png") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"

                        ElseIf vartemp1.ToLower.IndexOf(".ico") > 0 Then
                            str2 = OpenDataDirData & "\picturebmp.jpg"

                        ElseIf vartemp1.ToLower.IndexOf(".exe") > 0 Then
                            str2 = OpenDataDirData & "\extbmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".dll") > 0 Then
                            str2 = OpenDataDirData & "\dllbmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".zip") > 0 Then
                            str2 = OpenDataDirData & "\zipbmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".cab") > 0 Then
                            str2 = OpenDataDirData & "\zipbmp.jpg"
                        ElseIf vartemp1.ToLower.IndexOf(".rar") > 0 Then
                            str2 = OpenDataDirData & "\zipbmp.jpg"

                        Else
                            str2 = OpenDataDirData & "\textbmp.jpg"

                        End If

                        ' Backslashes become forward slashes before loading, and each row's icon
                        ' bitmap is disposed right after drawing.
                        mybmp1 = New Bitmap(str2.Replace("\", "/"))

                        graph1.DrawImage(mybmp1, 1 + 0, (iEntry * slotno) + 20 + 1)
                        mybmp1.Dispose()
                    Else
                        ' Every type code other than "f" gets the directory icon.
                        str2 = AryFile(0)

                        filedir = str2.Substring(0, 1)

                        Arraylist1 = New ArrayList
                        j1 = System.Text.Encoding.UTF8.GetBytes(str2).Length
                        Dim Assert3(j1) As Byte
                        Assert3 = System.Text.Encoding.UTF8.GetBytes(str2)

                        Arraylist1 = SplitFields(Assert3, 2)

                        If filedir = "a" Then
                            str2 = Arraylist1(3) & "\" & vartemp1
                        Else
                            str2 = "\" & vartemp1
                        End If
                        Arraylist1.Clear()

                        str2 = OpenDataDirData & "\directorybmp.jpg"
                        mybmp1 = New Bitmap(str2.Replace("\", "/"))

                        graph1.DrawImage(mybmp1, 1 + 0, (iEntry * slotno) + 20 + 1)
                        mybmp1.Dispose()

                    End If

                    ' For code "a", the name is drawn in dark red at x 17, and field 4 follows it
                    ' at the measured name width plus 19.
                    If vartemp2 = "a" Then
                        imgSize = graph1.MeasureString(vartemp1, f)

                        myBrush = New SolidBrush(Color.DarkRed)

                        vartemp2 = strings(4)
                        graph1.DrawString(vartemp2, f, myBrush, imgSize.Width + 19, (iEntry * slotno) + 20 + 1)
                        graph1.DrawString(vartemp1, f, myBrush, 15 + 2, (iEntry * slotno) + 20 + 1)
                    Else
                        ' Files are drawn in green; other codes keep the dark blue brush set at
                        ' the start of the row.
                        If vartemp2 = "f" Then
                            myBrush = New SolidBrush(Color.DarkGreen)
                        End If

                        graph1.DrawString(vartemp1, f, myBrush, 15 + 2, (iEntry * slotno) + 20 + 1)
                        If vartemp2 = "f" Then
                            vartemp1 = strings(3)

                            ' The size is rounded up to whole KB. 1500 bytes gives 1 with a
                            ' remainder of 476, so it shows as 2KB. A size field that is not
                            ' numeric makes CLng throw here.
                            size1 = Fix(CLng(vartemp1) / 1024)

                            begin1 = CLng(vartemp1) Mod 1024
                            If begin1 > 0 Then size1 += 1

                            ' The format adds group separators and always shows one digit: 0 bytes
                            ' gives "0KB", and 2,500,000 bytes is 2441 with a remainder of 416, so
                            ' it shows as "2,442KB".
                            vartemp2 = Format(size1, "###,###,###,##0")

                            vartemp1 = vartemp2 & "KB"
                            imgSize = graph1.MeasureString(vartemp1, HZgpFont)

                            myBrush = New SolidBrush(Color.DarkRed)
                            ' Subtracting the measured width right-aligns the size so that it ends
                            ' at x 325.
                            graph1.DrawString(vartemp1, HZgpFont, myBrush, 325 - imgSize.Width, (iEntry * slotno) + 20 + 3)
                        End If

                        ' Field 2 is drawn at x 330 with the current brush: dark red after a file
                        ' size, dark blue for other codes.
                        vartemp1 = strings(2)
                        graph1.DrawString(vartemp1, HZgpFont, myBrush, 348 - 18, (iEntry * slotno) + 20 + 3)
                    End If

                    ' Image names get a thumbnail; the folder is the fourth caret field of
                    ' AryFile(0) when it starts with "a", and the root otherwise.
                    If str4.ToLower.IndexOf(".jpg") > 0 Or str4.ToLower.IndexOf(".bmp") > 0 Or str4.ToLower.IndexOf(".png") > 0 _
                       Or str4.ToLower.IndexOf(".2bp") > 0 Or str4.ToLower.IndexOf(".gif") > 0 Then
                        str2 = AryFile(0)

                        filedir = str2.Substring(0, 1)

                        Arraylist1 = New ArrayList
                        j1 = System.Text.Encoding.UTF8.GetBytes(str2).Length
                        Dim Assert3(j1) As Byte
                        Assert3 = System.Text.Encoding.UTF8.GetBytes(str2)

                        Arraylist1 = SplitFields(Assert3, 2)

                        If filedir = "a" Then
                            str2 = Arraylist1(3) & "\" & str4
                        Else
                            str2 = "\" & str4
                        End If
                        Arraylist1.Clear()

                        ' The thumbnail is scaled to 16x16 at x 208 (16 * 13); files of 100200
                        ' bytes or more are not decoded and get a placeholder image instead.
                        If File.Exists(str2.Replace("\", "/")) Then
                            Ret = New Rectangle(16 * 13, (iEntry * slotno) + 20 + 1, 16, 16)
                            Try
                                Fs1 = New System.IO.FileStream(str2, System.IO.FileMode.Open, FileAccess.Read)
                                If Fs1.Length < 100200 Then
                                    img1 = New Bitmap(Fs1)
                                    rect1 = New Rectangle(0, 0, img1.Width, img1.Height)
                                    graph1.DrawImage(img1, Ret, rect1, GraphicsUnit.Pixel)
                                Else

                                    mybmp1 = New Bitmap((OpenDataDirData & "\morethan10016.jpg").Replace("\", "/"))
                                    graph1.DrawImage(mybmp1, 16 * 13, (iEntry * slotno) + 20 + 1)
                                    mybmp1.Dispose()
                                End If

                                Fs1.Close()
                                If Not img1 Is Nothing Then img1.Dispose()
                                img1 = Nothing
                            Catch ex As Exception
                                ' A failure to open or decode leaves the row without a thumbnail,
                                ' and the stream is closed if it was opened.
                                If Not Fs1 Is Nothing Then Fs1.Close()
                            End Try
                        End If
                    End If

                End If
            End If
            slotno += 1
        Next

        ' After six slots slotno is 6, so the closing line falls at y = 18*6+20 = 128.
        graph1.DrawLine(mPEN, 0, (iEntry * slotno) + 20 - 0, WideNO, (iEntry * slotno) + 20 - 0)

        ' The title bar is painted after the rows, so it covers the 0-20 strip. It shows entry 10
        ' of LocalRows in the last brush colour used.
        BackBrush = New SolidBrush(Color.LightGray)
        graph1.FillRectangle(BackBrush, 0, 0, WideNO, 20)
        graph1.DrawString(LocalRows(10), myfont2, myBrush, 0, 1)
        number = thisnumber

        f.Dispose()
        graph1.Dispose()
    End Sub
    ''' <summary>
    ''' Loads the image at Rs1, draws a 24x24 scaled copy of the whole image over its own top-left
    ''' corner, and returns that same bitmap at its original size.
    ''' </summary>
    Function Sr(ByVal Rs1 As String) As Image
        Dim bmp11 As Bitmap
        Dim gfx11 As System.Drawing.Graphics
        bmp11 = New Bitmap(Rs1)
        gfx11 = Graphics.FromImage(bmp11)
        Dim destRect As Rectangle = New Rectangle(0, 0, 24, 24)
        Dim width1 As Integer = bmp11.Width
        Dim height1 As Integer = bmp11.Height
        Dim sourceRect As Rectangle = New Rectangle(0, 0, width1, height1)
        gfx11.DrawImage(bmp11, destRect, sourceRect, GraphicsUnit.Pixel)
        gfx11.Dispose()
        gfx11 = Nothing
        Sr = bmp11
    End Function

    ''' <summary>
    ''' Paints the shared Bmp1 at chords, so the result reflects the most recent constructor run and
    ''' the last setLocation call.
    ''' </summary>
    Sub draw(ByVal g As Graphics)
        g.DrawImage(Bmp1, chords.X, chords.Y)
    End Sub
    ''' <summary>
    ''' Dot1 1 splits on a comma and 2 on a caret. Each separator emits the bytes gathered since the
    ''' previous one, decoded as UTF-8. Adjacent separators give empty strings, and bytes after the
    ''' last separator are dropped: "a^^b^c" gives a, an empty string and b.
    ''' </summary>
    Public Function SplitFields(ByVal list() As Byte, ByVal Dot1 As Int16) As ArrayList
        'Splits a byte array at every separator byte into a list of strings.

        Dim start As Integer = 0
        Dim idx As Integer = 0
        Dim end1 As Integer = 0
        Dim str As String

        Dim dotassert(1) As Byte
        Dim total As Integer = list.Length

        ' c1 is one byte longer than the input, so it can hold the longest possible field.
        Dim c1(total) As Byte
        Dim array1 As New ArrayList

        If Dot1 = 1 Then
            dotassert = System.Text.Encoding.UTF8.GetBytes(",")
        ElseIf Dot1 = 2 Then
            dotassert = System.Text.Encoding.UTF8.GetBytes("^")

        End If

        end1 = 0

        For idx = 0 To list.Length - 1
            ' Only the first separator byte is compared, which is enough because a comma and a
            ' caret are each one byte in UTF-8.
            If (list(idx) = dotassert(0)) Then
                If end1 = 0 Then
                    str = ""
                    array1.Add(str)

                Else
                    str = System.Text.Encoding.UTF8.GetString(c1, 0, end1)
                    array1.Add(str)
                End If

                end1 = 0
            Else
                c1(end1) = list(idx)
                end1 = end1 + 1
            End If
        Next
        SplitFields = array1
    End Function
End Class
