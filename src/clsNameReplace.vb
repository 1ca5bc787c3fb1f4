''' <summary>
''' Pairs two strings, CurrentName and ReplaceWith, both starting empty.
''' </summary>
Public Class clsNameReplace
    Public CurrentName As String = ""
    Public ReplaceWith As String = ""

End Class
