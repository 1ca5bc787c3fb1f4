''' <summary>
''' Holds two team names with their scores, a status and a sport description, all as strings that
''' start empty.
''' </summary>
Public Class clsGame
    Public HomeName As String = ""
    Public VisitorName As String = ""
    Public HomeScore As String = ""
    Public VisitorScore As String = ""
    Public Status As String = ""
    Public SportDescription As String = ""

End Class
