' Stand-in for DalderixPhotoDll's HtcCamera, the phone's camera (a device). The program only
' declares a field of this type, so it has no members.

Namespace Global.DalderixPhotoDll

    Public Class HtcCamera
    End Class

End Namespace
