''' <summary>
''' A ListView column header that also carries its sort direction.
''' </summary>
Public Class ColHeader
    Inherits ColumnHeader

    Public ascending As Boolean

    Public Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)
        Me.Text = text
        Me.Width = width
        Me.TextAlign = align
        Me.ascending = asc
    End Sub

End Class

''' <summary>
''' Buffers for the power and memory calls declared on the form; nothing reads their fields.
''' </summary>
Public Class SYSTEM_POWER_STATUS_EX
End Class

Public Class SYSTEM_POWER_STATUS_EX2
End Class

Public Class MEMORYSTATUS
End Class
