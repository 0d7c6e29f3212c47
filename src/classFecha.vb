''' <summary>
''' One end of the time selection kept as text in the two forms btnGenerarNew builds:
''' strDate as "#dd/MM/yyyy#" and strString as "yyyy-MM-dd".
''' </summary>
Public Class classFecha
    Public strDate As String = ""
    Public strString As String = ""
End Class
