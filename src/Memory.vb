' Declares the Windows CE local-heap allocator from coredll.dll and runs a self-test of it.
' TestProc allocates a fixed 1024-byte block, fills every byte with &HF0, reads each back and
' frees the block. It reports each stage through showLine, so the caller sees the text of the last
' stage reached.
Imports System.Runtime.InteropServices

Public Class Memory

    Public Const LMEM_FIXED As Integer = &H0
    Public Const LMEM_ZEROINIT As Integer = &H40
    Public Const LMEM_MOVEABLE As Integer = &H2
    Public Const LMEM_MODIFY As Integer = &H80

    <DllImport("coredll.dll")> Public Shared Function LocalAlloc( _
     ByVal uFlags As Int32, _
     ByVal uBytes As Int32 _
    ) As IntPtr
    End Function

    <DllImport("coredll.dll")> Public Shared Function LocalFree( _
     ByVal hMem As IntPtr _
    ) As IntPtr
    End Function

    <DllImport("coredll.dll")> Public Shared Function LocalReAlloc( _
     ByVal hMem As IntPtr, _
     ByVal uBytes As Int32, _
     ByVal fuFlags As Int32 _
    ) As IntPtr
    End Function

    Public Shared Sub TestProc(ByRef showLine As String)
        Dim myPointer As System.IntPtr = IntPtr.Zero
        Dim x As Integer

        showLine = "Allocating 1KB..."
        myPointer = LocalAlloc(LMEM_FIXED, 1024)
        ' A zero pointer means LocalAlloc failed, so nothing is written or freed.
        If myPointer.ToInt32() <> IntPtr.Zero.ToInt32() Then
            showLine = "Marshalling bytes to pointer..."
            For x = 0 To 1023
                Marshal.WriteByte(myPointer, x, &HF0)
            Next

            showLine = "Testing marshalled bytes..."
            For x = 0 To 1023
                If Marshal.ReadByte(myPointer, x) <> &HF0 Then
                    showLine = "FAILURE: Data not marshalled properly"
                    Exit For
                End If
            Next

            showLine = "Freeing allocated pointer..."
            ' LocalFree returns zero once the block is freed, so a zero result here means success.
            myPointer = LocalFree(myPointer)
            If myPointer.ToInt32() = IntPtr.Zero.ToInt32() Then
                showLine = "Freed successfully"
            Else
                showLine = "FAILURE: Failed to free memory"
            End If
        Else
            showLine = "FAILURE: Allocation of 1KB failed"
        End If

    End Sub

End Class
