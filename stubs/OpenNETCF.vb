' Stand-in for the parts of OpenNETCF (the Smart Device Framework) that the program calls; no
' package serves it here. Registry hands on to Microsoft.Win32.Registry, which Mono keeps in
' files, and Process hands on to System.Diagnostics.Process.

Namespace Global.OpenNETCF.Win32

    ''' <summary>
    ''' Each RegistryKey wraps one Microsoft.Win32 key and forwards every call to it; OpenSubKey and
    ''' CreateSubKey wrap the key they get back, and give Nothing when that key is Nothing.
    ''' </summary>
    Public NotInheritable Class Registry
        Public Shared ReadOnly LocalMachine As New RegistryKey(Microsoft.Win32.Registry.LocalMachine)
        Public Shared ReadOnly CurrentUser As New RegistryKey(Microsoft.Win32.Registry.CurrentUser)
    End Class

    Public Class RegistryKey
        Private ReadOnly Key As Microsoft.Win32.RegistryKey

        Friend Sub New(ByVal inner As Microsoft.Win32.RegistryKey)
            Key = inner
        End Sub

        Private Shared Function Wrap(ByVal inner As Microsoft.Win32.RegistryKey) As RegistryKey
            If inner Is Nothing Then Return Nothing
            Return New RegistryKey(inner)
        End Function

        Public Function OpenSubKey(ByVal name As String, ByVal writable As Boolean) As RegistryKey
            Return Wrap(Key.OpenSubKey(name, writable))
        End Function

        Public Function CreateSubKey(ByVal subkey As String) As RegistryKey
            Return Wrap(Key.CreateSubKey(subkey))
        End Function

        Public Function GetValue(ByVal name As String) As Object
            Return Key.GetValue(name)
        End Function

        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Key.SetValue(name, value)
        End Sub

        Public Sub DeleteValue(ByVal name As String)
            Key.DeleteValue(name)
        End Sub

        Public Sub Close()
            Key.Close()
        End Sub
    End Class

End Namespace

Namespace Global.OpenNETCF.Diagnostics

    Public NotInheritable Class Process
        Public Shared Function Start(ByVal fileName As String) As System.Diagnostics.Process
            Return System.Diagnostics.Process.Start(fileName)
        End Function
    End Class

End Namespace
