' Wraps the Windows CE local-heap functions from coredll.dll in shared helpers that allocate,
' resize and free unmanaged blocks and copy a string into one. AllocHLocal hands out zero-filled
' fixed blocks that the string helpers build on, and blocks handed out are released with
' FreeHLocal. The private constructor keeps the class from being instantiated.
Imports System
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

''' <summary>
'''		Compact Framework equivalent of Marshal class
''' </summary>
Public NotInheritable Class MarshalPda
    Private Sub New()
    End Sub

#Region "WinApi"
    ''' <summary>
    '''		Win32 API Declarations
    ''' </summary>
    Private Class WinApi
        '' With Pocket PC 2003 we have no new or delete operator, so we have to use the heap allocator
        '' functions.
        Public Const LMEM_FIXED As Long = 0
        Public Const LMEM_MOVEABLE As Long = 2
        Public Const LMEM_ZEROINIT As Long = 64
        ''' <summary>
        ''' LPTR has the same value as LMEM_ZEROINIT, so blocks from AllocHLocal come back filled
        ''' with zeros.
        ''' </summary>
        Public Const LPTR As Long = 64

        <DllImport("coredll.dll", SetLastError:=True)>
        Public Shared Function LocalAlloc(ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
        End Function
        <DllImport("coredll.dll", SetLastError:=True)>
        Public Shared Function LocalFree(ByVal hMem As IntPtr) As IntPtr
        End Function
        <DllImport("coredll.dll", SetLastError:=True)>
        Public Shared Function LocalReAlloc(ByVal hMem As IntPtr, ByVal uBytes As Integer, ByVal fuFlags As Integer) As IntPtr
        End Function
    End Class
#End Region

    ' Now implement the methods we use in our test application.
    Public Shared Function AllocHLocal(ByVal cb As Integer) As IntPtr
        ' An exception here is swallowed and the function returns IntPtr.Zero, the same value
        ' LocalAlloc gives on failure, so callers test for zero.
        Try
            Return WinApi.LocalAlloc(WinApi.LPTR, cb)
        Catch e As Exception

        End Try
    End Function

    Public Shared Sub FreeHLocal(ByVal hlocal As IntPtr)
        ' LocalFree returns zero on success; a non-zero result is raised with the error code the
        ' call recorded.
        If hlocal.ToInt32 <> 0 Then
            If WinApi.LocalFree(hlocal).ToInt32 <> 0 Then
                Throw New Win32Exception(Marshal.GetLastWin32Error())
            End If
            hlocal = IntPtr.Zero
        End If
    End Sub

    Public Shared Function ReAllocHLocal(ByVal pv As IntPtr, ByVal cb As Integer) As IntPtr
        ' LMEM_MOVEABLE lets the block move. After the call, only the returned
        ' pointer is valid.
        Dim result As IntPtr = WinApi.LocalReAlloc(pv, cb, WinApi.LMEM_MOVEABLE)
        If result.ToInt32 = 0 Then
            ' On failure the original block pv is left in place and still belongs to the caller.
            Throw New OutOfMemoryException
        End If
        Return result
    End Function

    Public Shared Function StringToHLocalUni(ByVal s As String) As IntPtr
        If s Is Nothing Then
            Return IntPtr.Zero
        End If

        Dim result As IntPtr

        Dim len As Integer = s.Length
        ' Two bytes per UTF-16 character plus two for the terminator. "abc" needs 8 bytes, 6 are
        ' copied and the last 2 stay zero from the zero-filled allocation, ending the string.
        Dim bytes As Integer = 2 * (1 + len)

        result = AllocHLocal(bytes)
        If result.ToInt32 = 0 Then
            Throw New OutOfMemoryException
        End If

        Marshal.Copy(s.ToCharArray, 0, result, s.Length)

        Return result

    End Function

    Public Shared Function IntToHLocalUni(ByVal s As Integer) As IntPtr
        If s = 0 Then
            Return IntPtr.Zero
        End If

        Dim result As IntPtr

        Dim len As Integer = Marshal.SizeOf(s)
        ' Marshal.SizeOf of an Integer is 4, so a non-zero s gets a 10-byte zero-filled block.
        Dim bytes As Integer = 2 * (1 + len)

        result = AllocHLocal(bytes)
        If result.ToInt32 = 0 Then
            Throw New OutOfMemoryException
        End If

        Return result

    End Function

End Class
