' Holds display and feed settings as read-write properties. Each property is backed by one private
' field that its getter returns and its setter overwrites unchanged. No setter checks ranges or
' formats, so zero, negative or empty values are stored as given. Any rules on those values lie
' with the callers that read these properties.
Imports Microsoft.Win32
Imports System
Imports System.Xml.XPath

Public Class clsTSNSettings

    ''' <summary>
    ''' Defaults to 5, while page delay, games per page and the time adjustment all default to 0.
    ''' </summary>
    Private _VBLsPerGame As Integer = 5
    Private _PageDelay As Integer = 0
    Private _GamesPerPage As Integer = 0
    Private _rssURL As String = ""
    ''' <summary>
    ''' These two flags have no initializer, so both start False until set.
    ''' </summary>
    Private _ShowPreGame As Boolean
    Private _ShowFinalGame As Boolean
    Private _GameTimeAdjust As Integer = 0
    ''' <summary>
    ''' Defaults to True, unlike the two flags above.
    ''' </summary>
    Private _OnlyGamesToday As Boolean = True
    Private _un As String = ""
    Private _pswd As String = ""
    ''' <summary>
    ''' Starts as "city", while every other string field starts empty.
    ''' </summary>
    Private _xpNameSrc As String = "city"

    Property VBLsPerGame() As Integer
        Get
            Return _VBLsPerGame
        End Get
        Set(ByVal value As Integer)
            _VBLsPerGame = value
        End Set
    End Property

    Property PageDelay() As Integer
        Get
            Return _PageDelay
        End Get
        Set(ByVal value As Integer)
            _PageDelay = value
        End Set
    End Property

    Property GamesPerPage() As Integer
        Get
            Return _GamesPerPage
        End Get
        Set(ByVal value As Integer)
            _GamesPerPage = value
        End Set
    End Property

    Property rssURL() As String
        Get
            Return _rssURL
        End Get
        Set(ByVal value As String)
            _rssURL = value
        End Set
    End Property

    Property ShowPreGame() As Boolean
        Get
            Return _ShowPreGame
        End Get
        Set(ByVal value As Boolean)
            _ShowPreGame = value
        End Set
    End Property

    Property ShowFinalGame() As Boolean
        Get
            Return _ShowFinalGame
        End Get
        Set(ByVal value As Boolean)
            _ShowFinalGame = value
        End Set
    End Property

    'How many hours out of sync is the game time from the computer's time?
    Property GameTimeAdjust() As Integer
        Get
            Return _GameTimeAdjust
        End Get
        Set(ByVal value As Integer)
            _GameTimeAdjust = value
        End Set
    End Property

    'Only show games where the game start time is today.
    Property OnlyGamesToday() As Boolean
        Get
            Return _OnlyGamesToday
        End Get
        Set(ByVal value As Boolean)
            _OnlyGamesToday = value
        End Set
    End Property

    ''' <summary>
    ''' The username and password are kept as plain strings in memory and are set and returned
    ''' without change.
    ''' </summary>
    Property HTTP_Username() As String
        Get
            Return _un
        End Get
        Set(ByVal value As String)
            _un = value
        End Set
    End Property

    Property HTTP_Pswd() As String
        Get
            Return _pswd
        End Get
        Set(ByVal value As String)
            _pswd = value
        End Set
    End Property

    Property XPathNameSrc() As String
        Get
            Return _xpNameSrc
        End Get
        Set(ByVal value As String)
            _xpNameSrc = value
        End Set
    End Property

End Class
