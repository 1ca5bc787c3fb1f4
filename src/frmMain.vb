' Polls an authenticated scores feed, turns its games into a list and sends that list page by
' page, as numbered variable slots, to a server through a persistent TCP client. tmrStart loads
' the saved settings into the controls and loads the exclusion and replacement files. It then
' writes placeholder slots, does a first download and parse, and starts tmrGetXML and tmrStepper.
' Each tmrGetXML tick saves the feed to a local XML file with RequestScoresXML2 and rebuilds
' _lstRSSScores with getGameBySport; each tmrStepper tick sends the next page through
' WriteRegistryVBL and BuildSetVBLCMD. The parser and stepper share _lstRSSScores and the
' bListIsBusy flag, while settings, exclusions and replacements persist as files in the user's
' local application data folder.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Text
Imports System.Net

Public Class frmMain

    ''' <summary>
    ''' Full path of the downloaded feed copy; blank until frmMain_Load points it at ots.xml in the
    ''' settings folder, so downloads and parses depend on the form having loaded.
    ''' </summary>
    Dim _SaveScoresPath As String = ""

    ''' <summary>
    ''' Games parsed from the last download, in feed order; cleared and refilled by getGameBySport
    ''' and read by index in tmrStepper_Tick. Clear and Add are wrapped in SyncLock on the list
    ''' itself.
    ''' </summary>
    Dim _lstRSSScores As New System.Collections.Generic.List(Of clsGame)
    ''' <summary>
    ''' Replacement rules as "feed name&gt;display name" lines, loaded from replace.txt and written
    ''' back by SaveReplacements after every change.
    ''' </summary>
    Dim _lstReplaceNames As New System.Collections.Generic.List(Of String)
    Dim _LastTimeServerWasHit As New DateTime
    ''' <summary>
    ''' Live settings; replaced by a new instance when ReadGlobProgramSettings deserialises the
    ''' saved file, so no other code should keep a reference to the old object.
    ''' </summary>
    Dim _OTSSettings As New clsTSNSettings
    ''' <summary>
    ''' Set while getGameBySport is clearing or adding to _lstRSSScores; tmrStepper_Tick skips its
    ''' tick while this is True, so a page is not read from a half-built list.
    ''' </summary>
    Dim bListIsBusy As Boolean = False
    ''' <summary>
    ''' Picks the tag LOG puts in front of a message: IsError gives "[ERROR]", anything else
    ''' "[INFO]".
    ''' </summary>
    Public Enum MessageType
        Information = 1
        IsError = 2
    End Enum
#Region "RSS Read Methods"

#Region "New Methods"

    Enum FileTypes
        None = 0
        TextFile = 1
        CSV = 2
        Twitter = 3
        RSS = 4
        HTML = 5
        XML = 6
    End Enum

    Dim MyFileType As FileTypes

    ''' <summary>
    ''' Downloads the feed into _SaveScoresPath. URL, user name and password must all be non-blank.
    ''' Returns False on a blank field, a WebException, a status other than OK, a blank body or a
    ''' copy that can't be written.
    ''' </summary>
    Private Function RequestScoresXML2() As Boolean
        '***********************************************************************
        'Purpose: Use WebRequest to Download Scores 
        'Returns: True if successful. 
        '               Descr: Downloads XML to file
        '************************************************************************
        Dim SrcURL As String

        LOG("Generating WebRequest", MessageType.Information)
        ' Each field is trimmed before the test, so a field holding only spaces counts as blank.
        If String.IsNullOrEmpty(txtURL.Text.Trim) = True Then
            LOG("URL is Null", MessageType.IsError)
            Return False
        End If
        If String.IsNullOrEmpty(txtUserName.Text.Trim) = True Then
            LOG("UserName is Null", MessageType.IsError)
            Return False
        End If
        If String.IsNullOrEmpty(txtPassword.Text.Trim) = True Then
            LOG("Password is Null", MessageType.IsError)
            Return False
        End If

        SrcURL = txtURL.Text.Trim
        Dim UserName As String = txtUserName.Text.Trim
        Dim Password As String = txtPassword.Text.Trim
        'Create a new HttpWebRequest Object to the mentioned URL. 
        Dim myHttpWebRequest As HttpWebRequest = DirectCast(WebRequest.Create(SrcURL), HttpWebRequest)
        myHttpWebRequest.Method = "GET"
        ' Basic authentication is sent with the first request rather than after a challenge:
        ' "user:password" is encoded as ASCII, then Base64. Characters outside ASCII in either
        ' field become '?' before encoding.
        Dim UsernPassEncoded As String = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(UserName & ":" & Password))
        myHttpWebRequest.Headers(HttpRequestHeader.Authorization) = "Basic " & UsernPassEncoded

        Dim failure As Boolean = False
        Try
            ' HttpWebRequest reports most error statuses as a WebException, which the Catch below
            ' handles. The StatusCode test turns away any other response that is not 200 OK.
            Using myHttpWebResponse As HttpWebResponse = DirectCast(myHttpWebRequest.GetResponse(), HttpWebResponse)
                If (myHttpWebResponse.StatusCode = HttpStatusCode.OK) Then
                    Using sr As StreamReader = New StreamReader(myHttpWebResponse.GetResponseStream())
                        Dim sResponse As String = sr.ReadToEnd
                        If String.IsNullOrEmpty(sResponse.Trim) = False Then
                            ' The body is written only when it is non-blank, so an empty reply
                            ' leaves the last good file on disk while the method still returns
                            ' False.
                            If WriteResponsetoXML(sResponse) = False Then
                                LOG("Error Writing Local XML Copy.", MessageType.IsError)
                                Return False
                            Else
                                failure = False
                            End If
                        Else

                            LOG("Error Writing Local XML Copy.", MessageType.IsError)
                            failure = True
                        End If
                    End Using
                Else
                    LOG("HttpStatusCode Error: " & myHttpWebResponse.StatusDescription, MessageType.IsError)
                    failure = True
                End If
            End Using

        Catch IOEX As WebException

            ' The message and any inner message are both logged. Whatever was logged, a
            ' WebException always makes the method return False.
            If IOEX.Message IsNot Nothing Then
                LOG(IOEX.Message, MessageType.IsError)
                failure = True
            End If
            If IOEX.InnerException IsNot Nothing Then
                If IOEX.InnerException.Message IsNot Nothing Then
                    LOG(IOEX.InnerException.Message, MessageType.IsError)
                    failure = True
                End If
            End If
            Return False
        End Try

        If failure = True Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Replaces the local copy with sRSP in three steps: delete any old file, write the text, then
    ''' confirm that the file on disk has bytes. Returns False at the first step that throws, or
    ''' when the written file is empty, and logs which step failed.
    ''' </summary>
    Private Function WriteResponsetoXML(sRSP As String) As Boolean

        LOG("Checking for existing file", MessageType.Information)
        If File.Exists(_SaveScoresPath) = True Then
            LOG("XML file exists. Attempting delete..", MessageType.Information)
            Try
                File.Delete(_SaveScoresPath)
                ' A half-second pause after the delete and before the same path is written again.
                Threading.Thread.Sleep(500)
                LOG("XML File Delete Complete.", MessageType.Information)
            Catch ex As Exception
                If ex Is Nothing = False Then
                    If ex.Message IsNot Nothing Then
                        LOG("GenerateWebRequest->DeleteError " & ex.Message, MessageType.IsError)
                    End If
                End If
                Return False
            End Try

        End If

        Try
            File.WriteAllText(_SaveScoresPath, sRSP)

        Catch ex As Exception
            If ex Is Nothing = False Then
                If ex.Message IsNot Nothing Then
                    LOG("Writing file... " & ex.Message, MessageType.IsError)
                End If
            End If
            Return False
        End Try

        LOG("RequestScoresXML->XMLFile Build Complete.", MessageType.Information)

        Dim fInfo As FileInfo
        Try
            fInfo = New FileInfo(_SaveScoresPath)
        Catch ex As Exception
            If ex Is Nothing = False Then
                If ex.Message IsNot Nothing Then
                    LOG("Getting file size info.. " & ex.Message, MessageType.IsError)
                End If
            End If
            Return False
        End Try


        ' FileInfo is built after the write, so Length reflects what actually reached disk; text
        ' that writes as zero bytes counts as a failure.
        If fInfo.Length > 0 Then
            LOG("RequestScoresXML->Output XML file is " & fInfo.Length.ToString & " bytes", MessageType.Information)
            Return True
        Else
            LOG("RequestScoresXML->Output XML file is 0 bytes", MessageType.IsError)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Decides whether a game involving sTeam is dropped. A null or empty name is always excluded.
    ''' Any other name is excluded only when its trimmed form matches an entry of lstExclusions
    ''' exactly, case included, because List.Contains uses default string equality. Example: with
    ''' "Boston" listed, " Boston " is excluded but "boston" is not.
    ''' </summary>
    Private Function ExcludeThisTeam(ByVal sTeam As String) As Boolean
        If String.IsNullOrEmpty(sTeam) = False Then
            If lstExclusions IsNot Nothing Then
                If lstExclusions.Contains(sTeam.Trim) = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Rebuilds _lstRSSScores from the saved feed file. sRootNode is an XPath whose matches are
    ''' game elements; each one's date, time, gamestate, home-team and visiting-team children are
    ''' read and filtered by settings and exclusions. Name replacements are then applied and a
    ''' clsGame is added. Returns False when the path is blank, the file is missing or empty, or the
    ''' XML or XPath fails. Returns True otherwise, including when nothing matches.
    ''' </summary>
    Private Function getGameBySport(sRootNode As String) As Boolean
        If sRootNode.Trim = "" Then Return False

        Dim fFileName As String = _SaveScoresPath
        Dim iHour As Integer

        Dim bGetOut As Boolean
        If (File.Exists(fFileName) = False) Then
            LOG("xml is MISSING", MessageType.IsError)
            Return False
        Else
            Dim fInfo As FileInfo = New FileInfo(fFileName)
            If fInfo.Length < 1 Then
                LOG("xml is EMPTY", MessageType.IsError)
                Return False
            End If
        End If

        bGetOut = False
        Dim xpNav As XPathNavigator
        Try
            ' XPathDocument loads the whole file at once; a malformed file throws here, is logged,
            ' and the method returns False.
            Dim xpDoc = New XPath.XPathDocument(fFileName)
            xpNav = xpDoc.CreateNavigator()
        Catch ex As Exception
            If ex Is Nothing = False Then
                If ex.Message IsNot Nothing Then
                    LOG("Error creating XPath Document / Navigator", MessageType.IsError)
                    LOG(ex.Message, MessageType.IsError)
                End If
            End If
            bGetOut = True
        End Try

        If xpNav Is Nothing Then
            bGetOut = True
        End If
        If bGetOut = True Then
            Return False
        End If

        Dim xpItr As XPathNodeIterator
        Try
            xpItr = xpNav.Select(sRootNode) 'select root node for sport
        Catch ex As Exception
            If ex.Message IsNot Nothing Then
                LOG("getGameBySport -> " & ex.Message, MessageType.IsError)
            End If
            bGetOut = True
        End Try

        If bGetOut = True Or xpItr Is Nothing Then
            Return False
        Else
            ' The list is cleared only once at least one node has matched. A feed with no games
            ' therefore leaves the previous games in place for the stepper.
            If xpItr.Count > 0 Then
                LOG(xpItr.Count.ToString & " Scores found. Scorelist wil be cleared and rebuilt", MessageType.Information)
                bListIsBusy = True
                SyncLock _lstRSSScores
                    _lstRSSScores.Clear()
                End SyncLock

            Else
                LOG("Scores are 0 - Exit", MessageType.Information)
                bListIsBusy = False
                Return True
            End If
        End If

        Dim xpGame As XPathNavigator
        Do While xpItr.MoveNext

            xpGame = xpItr.Current
            ' Every SelectChildren result in this loop is advanced once, so only the first child
            ' with each name is read.
            Dim xpGameChild = xpGame.SelectChildren("date", "")
            xpGameChild.MoveNext()


            Dim GameYear As String = ""
            Dim GameMonth As String = ""
            Dim GameDate As String = ""

            GameYear = xpGameChild.Current.GetAttribute("year", "")
            GameMonth = xpGameChild.Current.GetAttribute("month", "")
            GameDate = xpGameChild.Current.GetAttribute("date", "")

            Dim dtThisGame As DateTime = Nothing

            ' All three date parts must be present and numeric before a DateTime is built.
            If GameYear.Trim <> "" And GameMonth.Trim <> "" And GameDate.Trim <> "" Then
                If IsNumeric(GameYear.Trim) And IsNumeric(GameMonth.Trim) And IsNumeric(GameDate.Trim) Then


                    Try
                        ' The strings are converted implicitly to integers. An impossible date
                        ' such as month "13" throws, the exception is swallowed and dtThisGame
                        ' keeps its default value, whose year 1 the next test treats as having no
                        ' date.
                        dtThisGame = New DateTime(GameYear.Trim, GameMonth.Trim, GameDate.Trim)
                    Catch ex As Exception

                    End Try

                    If dtThisGame.Year <> 1 Then
                        Dim bDateValid As Boolean = False
                        ' With OnlyGamesToday set, only games dated on the machine's current local
                        ' day pass; with it cleared, every dated game passes.
                        If _OTSSettings.OnlyGamesToday = True And dtThisGame.Date = Now.Date Then
                            bDateValid = True
                        ElseIf _OTSSettings.OnlyGamesToday = False Then
                            bDateValid = True
                        End If


                        If bDateValid = True Then
                            LOG("Date is valid based on settings-Parse", MessageType.Information)
                            xpGameChild.Current.MoveToParent()
                            'GetTime
                            Dim Hour As String = ""
                            Dim Minute As String = ""
                            Dim sStartTime As String = ""
                            Dim GameAMPM As String = "A"
                            xpGameChild = xpGame.SelectChildren("time", "")
                            xpGameChild.MoveNext()
                            Hour = xpGameChild.Current.GetAttribute("hour", "")
                            Minute = xpGameChild.Current.GetAttribute("minute", "")

                            If Hour.Trim <> "" And Minute.Trim <> "" Then
                                If IsNumeric(Hour) And IsNumeric(Minute) Then
                                    ' Example: hour "18", minute "05" and GameTimeAdjust -1 give
                                    ' iHour 17, which is above 12, so 12 is taken off and
                                    ' sStartTime becomes "5:05P". Hour "9" with no adjustment
                                    ' gives "9:05A", and hour "12" gives "12:05P". The minute text
                                    ' is used exactly as the feed gives it.
                                    iHour = Hour.Trim
                                    iHour = iHour + _OTSSettings.GameTimeAdjust

                                    ' An adjusted hour of 0 or below leaves sStartTime blank, so a
                                    ' pregame entry then shows "PreGame" instead of a time.
                                    If iHour > 0 Then
                                        If iHour >= 12 Then
                                            If iHour > 12 Then iHour = iHour - 12
                                            GameAMPM = "P"
                                        End If
                                        sStartTime = iHour.ToString & ":" & Minute & GameAMPM
                                    End If

                                End If
                            End If

                            xpGameChild.Current.MoveToParent()

                            Dim GameStatus As String = ""
                            Dim sQ As String = ""


                            xpGameChild = xpGame.SelectChildren("gamestate", "")
                            xpGameChild.MoveNext()
                            GameStatus = xpGameChild.Current.GetAttribute("status-id", "") 'get current game status)
                            sQ = xpGameChild.Current.GetAttribute("quarter", "")

                            ' Quarter numbers 1 to 8 become ordinal labels; any other value, blank
                            ' included, stays as the feed gave it.
                            Select Case sQ.Trim

                                Case "1"
                                    sQ = "1st Qtr"
                                Case "2"
                                    sQ = "2nd Qtr"
                                Case "3"
                                    sQ = "3rd Qtr"
                                Case "4"
                                    sQ = "4th Qtr"

                                Case "5"
                                    sQ = "5th Qtr"
                                Case "6"
                                    sQ = "6th Qtr"
                                Case "7"
                                    sQ = "7th Qtr"
                                Case "8"
                                    sQ = "8th Qtr"

                            End Select

                            Dim bGetOut2 As Boolean = False
                            ' Status 1 is kept only with ShowPreGame and shows the start time, or
                            ' "PreGame" where the feed gives no usable time. Status 4
                            ' is kept only with ShowFinalGame and shows "Final". Status 2, status
                            ' 3 and any other id are kept with the quarter text.
                            Select Case GameStatus.Trim
                                Case "1"
                                    'Game Has not started / pregame
                                    If _OTSSettings.ShowPreGame = True Then
                                        bGetOut2 = False
                                        sQ = If(sStartTime <> "", sStartTime, "PreGame")
                                    Else
                                        bGetOut2 = True
                                    End If

                                Case "2"
                                    bGetOut2 = False
                                    'Game In Progress
                                Case "3"
                                    'halftime or TBD
                                Case "4"
                                    'Final
                                    If _OTSSettings.ShowFinalGame = True Then
                                        sQ = "Final"
                                        bGetOut2 = False
                                    Else
                                        bGetOut2 = True
                                    End If
                            End Select
                            ' A game turned away by its status skips the rest of the parsing and
                            ' jumps to CloseLoops1, moving on to the next node.
                            If bGetOut2 = False Then


                                xpGameChild.Current.MoveToParent()
                                xpGameChild = xpGame.SelectChildren("home-team", "")
                                xpGameChild.MoveNext()
                                Dim sNameSrc As String = ""
                                ' Only "city", "name" and "alias" are honoured; any other setting
                                ' falls back to "city". "city" reads the city attribute of
                                ' team-city, while "name" and "alias" read those attributes of
                                ' team-name.
                                If _OTSSettings.XPathNameSrc.Trim = "city" Or _OTSSettings.XPathNameSrc.Trim = "name" Or _OTSSettings.XPathNameSrc.Trim = "alias" Then
                                    sNameSrc = _OTSSettings.XPathNameSrc.Trim
                                Else
                                    sNameSrc = "city"
                                End If
                                Dim HomeName As String = ""
                                Select Case sNameSrc
                                    Case "city"
                                        ' MoveToChild moves the navigator returned by Current.
                                        ' Each branch therefore steps back up with MoveToParent
                                        ' before the linescore child is looked for.
                                        xpGameChild.Current.MoveToChild("team-city", "")
                                        HomeName = xpGameChild.Current.GetAttribute("city", "")
                                    Case "name"
                                        xpGameChild.Current.MoveToChild("team-name", "")
                                        HomeName = xpGameChild.Current.GetAttribute("name", "")
                                    Case "alias"
                                        xpGameChild.Current.MoveToChild("team-name", "")
                                        HomeName = xpGameChild.Current.GetAttribute("alias", "")
                                End Select

                                xpGameChild.Current.MoveToParent()
                                xpGameChild.Current.MoveToChild("linescore", "")
                                Dim HomeScore As String = ""
                                ' A missing score attribute or linescore child gives a blank
                                ' value, which is then stored as "0".
                                HomeScore = xpGameChild.Current.GetAttribute("score", "")
                                If HomeScore.Trim = "" Then
                                    HomeScore = "0"
                                End If
                                ' Two MoveToParent calls climb back from linescore past home-team;
                                ' the visiting team is then selected afresh from xpGame.
                                xpGameChild.Current.MoveToParent()
                                xpGameChild.Current.MoveToParent()


                                xpGameChild = xpGame.SelectChildren("visiting-team", "")
                                xpGameChild.MoveNext()
                                Dim VisitorName As String = ""
                                Select Case sNameSrc
                                    Case "city"
                                        xpGameChild.Current.MoveToChild("team-city", "")
                                        VisitorName = xpGameChild.Current.GetAttribute("city", "")
                                    Case "name"
                                        xpGameChild.Current.MoveToChild("team-name", "")
                                        VisitorName = xpGameChild.Current.GetAttribute("name", "")
                                    Case "alias"
                                        xpGameChild.Current.MoveToChild("team-name", "")
                                        VisitorName = xpGameChild.Current.GetAttribute("alias", "")
                                End Select
                                xpGameChild.Current.MoveToParent()
                                xpGameChild.Current.MoveToChild("linescore", "")
                                Dim VisitorScore As String = ""
                                VisitorScore = xpGameChild.Current.GetAttribute("score", "")
                                If VisitorScore.Trim = "" Then
                                    VisitorScore = "0"
                                End If
                                'HAS A GAME QUARTER
                                'If the quarter has ended, then Status id chages to one. 
                                If HomeName.Trim <> "" And VisitorName.Trim <> "" And HomeScore.Trim <> "" And VisitorScore.Trim <> "" Then

                                    ' A blank period text is stored as "0".
                                    If sQ.Trim = "" Then
                                        sQ = "0"
                                    End If

                                    Dim cGameData As New clsGame

                                    With cGameData

                                        .HomeName = HomeName.Trim
                                        .VisitorName = VisitorName.Trim
                                        .HomeScore = HomeScore.Trim
                                        .VisitorScore = VisitorScore.Trim
                                        .Status = sQ.Trim

                                    End With

                                    ' Both names are offered to the pick lists in their feed
                                    ' spelling, before any exclusion or replacement is applied, so
                                    ' the editors always list the names the feed uses.
                                    AddTeamName(HomeName.Trim)
                                    AddTeamName(VisitorName.Trim)

                                    Dim bExclusions As Boolean = False
                                    ' Exclusions are checked against the feed names, not the
                                    ' replaced ones, so exclusion entries must use the feed's
                                    ' spelling.
                                    bExclusions = ExcludeThisTeam(cGameData.HomeName.Trim)
                                    If bExclusions = False Then bExclusions = ExcludeThisTeam(cGameData.VisitorName.Trim)

                                    If bExclusions = True Then
                                        'Skip this one
                                        LOG("Skipping Game. Contains Excluded Name [" & cGameData.HomeName.Trim & "] OR [" & cGameData.VisitorName.Trim & "]", MessageType.Information)

                                    End If

                                    If bExclusions = False Then
                                        'No exclusions found - add to list.
                                        Dim sModName As String
                                        bListIsBusy = True

                                        ' SearchReplacementList returns its input when no rule
                                        ' matches, so the name becomes either the trimmed feed
                                        ' name or the rule's target.
                                        sModName = SearchReplacementList(cGameData.HomeName.Trim)
                                        If sModName.Trim <> "" Then
                                            cGameData.HomeName = sModName
                                        End If
                                        sModName = ""

                                        sModName = SearchReplacementList(cGameData.VisitorName.Trim)
                                        If sModName.Trim <> "" Then
                                            cGameData.VisitorName = sModName
                                        End If
                                        sModName = ""

                                        SyncLock _lstRSSScores
                                            _lstRSSScores.Add(cGameData)
                                        End SyncLock

                                        bListIsBusy = False

                                    Else
                                        LOG("Team Exclusion Skip", MessageType.Information)
                                    End If

                                Else
                                    LOG("Failed to extract required elements", MessageType.IsError)
                                End If ' 'end data check before save

                            Else ' status error
                                GoTo CloseLoops1
                            End If 'bgetout2 
                        End If 'year valid
                    Else
                        'DateTime was set to 0 Kill
                    End If
                End If
            End If
' Target of the GoTo above; control falls through to the next MoveNext.
CloseLoops1:
        Loop

        ' The flag is cleared once the whole feed has been walked, releasing tmrStepper_Tick.
        bListIsBusy = False
        Return True

    End Function

    ''' <summary>
    ''' Appends a timestamped, tagged line to lstStatus and selects it, so the box scrolls to the
    ''' newest entry.
    ''' </summary>
    Private Sub LOG(ByVal sMessage As String, ByVal _MessageType As MessageType)
        ' Once 5000 lines have built up, the whole log is cleared before the new line is added;
        ' old lines are not trimmed one by one.
        If lstStatus.Items.Count >= 5000 Then
            lstStatus.Items.Clear()
        End If

        ' "HH:mm:ss tt" gives a 24-hour clock followed by the AM/PM designator, for example
        ' "17:05:09 PM ".
        Dim sMsg As String = System.DateTime.Now.ToString("HH:mm:ss tt") & " "
        If _MessageType = MessageType.IsError Then
            sMsg = sMsg & "[ERROR] "
        Else
            sMsg = sMsg & "[INFO] "
        End If
        lstStatus.Items.Add(sMsg & sMessage)
        lstStatus.SelectedIndex = lstStatus.Items.Count - 1
    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Both timers are stopped first so no tick runs during shutdown. Placeholder values are then
    ''' written to every slot through InitRegistryValues, and only after that is the client
    ''' disconnected, so the placeholders are queued before DisconnectFromServer.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        tmrGetXML.Enabled = False
        tmrStepper.Enabled = False

        InitRegistryValues()
        _TCPClient.DisconnectFromServer()
    End Sub

    ''' <summary>
    ''' A single client serves the whole life of the form; it connects in frmMain_Load, and every
    ''' slot write is queued on it with EnqueueCommand.
    ''' </summary>
    Private _TCPClient As New clsPersistantTCPClient

    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

    End Sub

    ''' <summary>
    ''' Creates the settings folder, sets the feed copy path, connects the TCP client and reads the
    ''' saved settings. tmrStart runs only when ReadGlobProgramSettings returns True, which includes
    ''' a first run with no settings file. A settings file that fails to deserialise leaves all
    ''' timers off.
    ''' </summary>
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Dim sFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots"

        If System.IO.Directory.Exists(sFolder) = False Then
            System.IO.Directory.CreateDirectory(sFolder)
        End If

        _SaveScoresPath = sFolder & "\ots.xml"

        ' The server address and port are fixed in code.
        _TCPClient.Server_IPAddress = "127.0.0.1"
        _TCPClient.Server_Port = 1001
        _TCPClient.ConnectToServer()

        Dim bSettingsRead As Boolean = ReadGlobProgramSettings()

        If bSettingsRead = True Then
            tmrStart.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Minimising hides the form and shows the tray icon; any other size change shows the form and
    ''' hides the icon. _NotifyIcon_MouseClick brings the form back.
    ''' </summary>
    Private Sub frmMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Hide()
            _NotifyIcon.Visible = True
        Else
            Me.Show()
            _NotifyIcon.Visible = False
        End If
    End Sub

#Region "Registry Methods"
    Private _VblsPerGame As Integer = 5
    ''' <summary>
    ''' Index in _lstRSSScores of the first game on the next page; tmrStepper_Tick advances it and
    ''' sets it back to 0 after the last page.
    ''' </summary>
    Private iStepperBookmark As Integer = 0
    Private _RegValueOffset As Integer = 0

    ''' <summary>
    ''' Writes placeholder values to every slot the configured page uses. For each game the slots in
    ''' order are: home name (the game number), home score ("###"), visitor name (the game number),
    ''' visitor score ("###") and status ("#:" plus the game number). A sixth slot, written only
    ''' when VBLsPerGame is at least 6, gets a "GamePeriod:" description; any further per-game slots
    ''' get nothing. Nothing is written when either setting is zero or negative.
    ''' </summary>
    Private Sub InitRegistryValues()

        Dim NumGames As Integer = _OTSSettings.GamesPerPage
        Dim NumOfVBLsPerGame As Integer = _OTSSettings.VBLsPerGame
        If NumOfVBLsPerGame <= 0 Or NumGames <= 0 Then
            LOG("Invalid values for Variables per Game", MessageType.IsError)
            Exit Sub
        End If

        ' With 2 games of 5 slots, LastVbl is 9: x runs 0 and 5, so slots 0-4 are OTS0_* and
        ' slots 5-9 are OTS1_*.
        Dim LastVbl As Integer = (NumOfVBLsPerGame * NumGames) - 1
        Dim x, GameNum, VblNum As Integer

        For x = 0 To LastVbl Step NumOfVBLsPerGame 'based on number of Vbls
            For VblNum = 0 To (NumOfVBLsPerGame - 1)
                ' x is always a multiple of NumOfVBLsPerGame here, so the division is exact; with
                ' 5 slots per game, x = 10 gives game 2.
                GameNum = CInt(x / NumOfVBLsPerGame)

                Select Case VblNum
                    Case 0
                        WriteRegistryVBL(x + VblNum, GameNum.ToString, "OTS" & GameNum.ToString & "_HomeName")
                    Case 1
                        WriteRegistryVBL(x + VblNum, "###", "OTS" & GameNum.ToString & "_HomeScore")
                    Case 2
                        WriteRegistryVBL(x + VblNum, GameNum.ToString, "OTS" & GameNum.ToString & "_VisitorName")
                    Case 3
                        WriteRegistryVBL(x + VblNum, "###", "OTS" & GameNum.ToString & "_VisitorScore")
                    Case 4
                        WriteRegistryVBL(x + VblNum, "#:" & GameNum.ToString, "OTS" & GameNum.ToString & "_Status")
                    Case 5
                        WriteRegistryVBL(x + VblNum, "#:" & GameNum.ToString, "GamePeriod:" & GameNum.ToString)
                End Select

            Next

        Next

    End Sub

    ''' <summary>
    ''' Logs the write, then queues the ASCII bytes of the command from BuildSetVBLCMD on
    ''' _TCPClient. It always returns True, and whether or when the bytes go out is up to the
    ''' client's queue. When BuildSetVBLCMD returns "" for a negative slot, an empty byte array is
    ''' queued.
    ''' </summary>
    Private Function WriteRegistryVBL(ByVal RegistryVblNumber As Integer, ByVal VblValue As String, Optional ByVal VblDesc As String = "") As Boolean
        LOG("VBL[" & RegistryVblNumber.ToString & "] Value: [" & VblValue.Trim & "] Desc[" & VblDesc & "]", MessageType.Information)

        Dim sCmdString As String = BuildSetVBLCMD(RegistryVblNumber, VblValue, VblDesc)

        _TCPClient.EnqueueCommand(Encoding.ASCII.GetBytes(sCmdString))

        Return True
    End Function
    ''' <summary>
    ''' Builds one slot command from these parts in order: two fixed leading bytes, the slot number
    ''' in decimal, a separator byte, the trimmed value, the same separator, the trimmed
    ''' description, the separator again and a fixed closing byte. Example: slot 7, value " 12 " and
    ''' description "OTS1_HomeScore" give 2 + 1 + 1 + 2 + 1 + 14 + 1 + 1 = 23 characters. A negative
    ''' slot number returns "".
    ''' </summary>
    Function BuildSetVBLCMD(RegistryVblNumber As Integer, VblValue As String, Optional VblDesc As String = "") As String


        ' IsNumeric on an Integer is always True, so only the negative test can reject a slot.
        If IsNumeric(RegistryVblNumber) = False Then Return ""
        If RegistryVblNumber < 0 Then Return ""

        ' Each part is encoded as UTF-8 but the result is decoded as ASCII, so any byte above 127
        ' comes back as '?' in the returned string.
        Dim bVblNumber As Byte() = System.Text.Encoding.UTF8.GetBytes(CStr(RegistryVblNumber))
        Dim bVblDesc As Byte() = System.Text.Encoding.UTF8.GetBytes(VblDesc.Trim)
        Dim bVblValue As Byte() = System.Text.Encoding.UTF8.GetBytes(VblValue.Trim)

        Dim bArr() As Byte = {91, 80}
        Dim UB As Integer
        UB = bArr.GetUpperBound(0)
        ' Each append grows the array with ReDim Preserve to the new upper bound and copies the
        ' part in just after the old one. UB is read again before every step because the previous
        ' step moved it.
        ReDim Preserve bArr(UB + bVblNumber.Length)
        bVblNumber.CopyTo(bArr, UB + 1)

        UB = bArr.GetUpperBound(0)
        ReDim Preserve bArr(UB + 1)
        bArr(UB + 1) = 42

        UB = bArr.GetUpperBound(0)
        ReDim Preserve bArr(UB + bVblValue.Length)
        bVblValue.CopyTo(bArr, UB + 1)

        UB = bArr.GetUpperBound(0)
        ReDim Preserve bArr(UB + 1)
        bArr(UB + 1) = 42

        UB = bArr.GetUpperBound(0)
        ReDim Preserve bArr(UB + bVblDesc.Length)
        bVblDesc.CopyTo(bArr, UB + 1)

        UB = bArr.GetUpperBound(0)
        ReDim Preserve bArr(UB + 1)
        bArr(UB + 1) = 42

        UB = bArr.GetUpperBound(0)
        ReDim Preserve bArr(UB + 1)
        bArr(UB + 1) = 93


        Return Encoding.ASCII.GetString(bArr)

    End Function

    ''' <summary>
    ''' The timer is disabled during the download and parse, so a slow request cannot overlap the
    ''' next tick, and re-enabled afterwards. The feed is parsed only after a successful download;
    ''' on failure the last list stays in use. Every tick also minimises the form, which
    ''' frmMain_Resize turns into hiding it in the tray.
    ''' </summary>
    Private Sub tmrGetXML_Tick(sender As System.Object, e As System.EventArgs) Handles tmrGetXML.Tick
        tmrGetXML.Enabled = False
        LOG("Download timer started", MessageType.Information)
        If RequestScoresXML2() = True Then
            LOG("Download sucessful. Building gamelist", MessageType.Information)

            ' Every grandchild of sports-scores is taken as a game, whatever name the sport
            ' element between them has.
            getGameBySport("sports-statistics/sports-scores/*/*")
        Else
            LOG("Error getting XML", MessageType.IsError)
        End If
        tmrGetXML.Enabled = True
        Me.WindowState = FormWindowState.Minimized

    End Sub

#End Region

    ''' <summary>
    ''' Sends one page of games to the slots and moves the bookmark on. A tick that finds
    ''' bListIsBusy set is skipped and retried on the next interval. The delay is read from txtDelay
    ''' again on every tick: the first tick after tmrStart_Tick comes after one second, later ones
    ''' at the configured delay. If the delay or page size cannot be read, the method returns with
    ''' the timer still disabled, and paging stays stopped until the timers are started again.
    ''' </summary>
    Private Sub tmrStepper_Tick(sender As System.Object, e As System.EventArgs) Handles tmrStepper.Tick

        tmrStepper.Enabled = False
        If bListIsBusy = True Then
            tmrStepper.Enabled = True
            Exit Sub
        End If

        Dim iDelay As Integer = -1
        Try
            iDelay = CInt(txtDelay.Text.Trim)
        Catch ex As Exception
            LOG("Conversion to integer failed - ReDefine Delay, Save and Restart", MessageType.IsError)
            Exit Sub
        End Try
        ' Only delays of 1 to 9 seconds are accepted; 0, negative values and 10 or more become 5
        ' seconds.
        If (iDelay > 0 And iDelay < 10) Then

            tmrStepper.Interval = iDelay * 1000
        Else
            LOG("Delay Value was either lower than 1 or higher than 10, value of 5 has been assigned", MessageType.Information)
            tmrStepper.Interval = 5000
        End If

        Dim iGameIndex As Integer = 0
        Dim NumberOfGamesPerPage As Integer
        If IsNumeric(txtGamesPerPage.Text) = False Then
            LOG("Games Per Page Setting is INVALID", MessageType.IsError)
            Exit Sub
        Else

            NumberOfGamesPerPage = CInt(txtGamesPerPage.Text)
            ' The page size from the text box is capped at the saved GamesPerPage, which
            ' btnSave_Click keeps between 1 and 5.
            If NumberOfGamesPerPage > _OTSSettings.GamesPerPage Then
                NumberOfGamesPerPage = _OTSSettings.GamesPerPage
            End If
        End If

        ' Example with 7 games and 3 per page: bookmark 0 sends games 0-2 and moves to 3, and
        ' bookmark 3 sends games 3-5 and moves to 6. At bookmark 6, 3 + 6 = 9 exceeds 7, so the
        ' Else branch sends game 6, blanks the other two positions and resets the bookmark to 0.
        If (NumberOfGamesPerPage + iStepperBookmark) <= _lstRSSScores.Count Then
            'Has Enough Rows
            Dim iRow As Integer = 0
            Dim iGameCount As Integer = 0
            ' Each game takes five consecutive slots from 0 upward whatever VBLsPerGame says, and
            ' the descriptions are numbered from OTS0 again on every page.
            For iGameIndex = iStepperBookmark To (iStepperBookmark + (NumberOfGamesPerPage - 1))
                WriteRegistryVBL(iRow, _lstRSSScores.Item(iGameIndex).HomeName, "OTS" & iGameCount.ToString & "_HomeName")
                WriteRegistryVBL(iRow + 1, _lstRSSScores.Item(iGameIndex).HomeScore, "OTS" & iGameCount.ToString & "_HomeScore")
                WriteRegistryVBL(iRow + 2, _lstRSSScores.Item(iGameIndex).VisitorName, "OTS" & iGameCount.ToString & "_VisitorName")
                WriteRegistryVBL(iRow + 3, _lstRSSScores.Item(iGameIndex).VisitorScore, "OTS" & iGameCount.ToString & "_VisitorScore")
                WriteRegistryVBL(iRow + 4, _lstRSSScores.Item(iGameIndex).Status, "OTS" & iGameCount.ToString & "_Status")

                iRow = iRow + 5
                iGameCount = iGameCount + 1
            Next
            ' A page that ends exactly at the end of the list wraps straight back to 0; with 6
            ' games and 3 per page the bookmark runs 0, 3, 0.
            If (NumberOfGamesPerPage + iStepperBookmark) <> _lstRSSScores.Count Then
                iStepperBookmark = iStepperBookmark + NumberOfGamesPerPage
            Else
                iStepperBookmark = 0
            End If

        Else
            'Data is not there. Fill in Gap
            Dim iRow As Integer = 0
            Dim iGameCount As Integer = 0

            For iGameIndex = iStepperBookmark To (iStepperBookmark + (NumberOfGamesPerPage - 1))
                If iGameIndex < _lstRSSScores.Count Then
                    WriteRegistryVBL(iRow, _lstRSSScores.Item(iGameIndex).HomeName, "OTS" & iGameCount.ToString & "_HomeName")
                    WriteRegistryVBL(iRow + 1, _lstRSSScores.Item(iGameIndex).HomeScore, "OTS" & iGameCount.ToString & "_HomeScore")
                    WriteRegistryVBL(iRow + 2, _lstRSSScores.Item(iGameIndex).VisitorName, "OTS" & iGameCount.ToString & "_VisitorName")
                    WriteRegistryVBL(iRow + 3, _lstRSSScores.Item(iGameIndex).VisitorScore, "OTS" & iGameCount.ToString & "_VisitorScore")
                    WriteRegistryVBL(iRow + 4, _lstRSSScores.Item(iGameIndex).Status, "OTS" & iGameCount.ToString & "_Status")

                    iRow = iRow + 5
                    iGameCount = iGameCount + 1
                Else

                    ' Positions past the end of the list are filled with single spaces so the
                    ' previous page's games do not linger. With a page size of 1, nothing is
                    ' written for such a position.
                    If NumberOfGamesPerPage > 1 Then
                        WriteRegistryVBL(iRow, " ", "OTS" & iGameCount.ToString & "_HomeName")
                        WriteRegistryVBL(iRow + 1, " ", "OTS" & iGameCount.ToString & "_HomeScore")
                        WriteRegistryVBL(iRow + 2, " ", "OTS" & iGameCount.ToString & "_VisitorName")
                        WriteRegistryVBL(iRow + 3, " ", "OTS" & iGameCount.ToString & "_VisitorScore")
                        WriteRegistryVBL(iRow + 4, " ", "OTS" & iGameCount.ToString & "_Status")
                        iRow = iRow + 5
                        iGameCount = iGameCount + 1
                    End If

                End If

            Next
            ' Any partial page, an empty list included, sends the bookmark back to 0.
            iStepperBookmark = 0
        End If

        LOG("Stepping timer complete", MessageType.Information)
        tmrStepper.Enabled = True
        Exit Sub

    End Sub

#Region "Save Methods"
    ''' <summary>
    ''' Stops both timers, copies the valid control values into _OTSSettings, writes them to disk
    ''' and starts tmrStart, whose tick reloads the controls and restarts everything. Saving needs a
    ''' non-blank URL and a numeric delay and page size; without them a message box appears and the
    ''' timers stay stopped.
    ''' </summary>
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        tmrStepper.Stop()
        tmrGetXML.Stop()
        Dim sNameSrc As String = ""
        ' SelectedText is the highlighted part of the combo box's edit text. sNameSrc is only used
        ' when no item is selected, and any value other than "city", "name" or "alias" becomes
        ' "city".
        sNameSrc = cbox_NameSRC.SelectedText.Trim
        If sNameSrc = "city" Or sNameSrc = "name" Or sNameSrc = "alias" Then
            'name is legit
        Else
            sNameSrc = "city"
        End If
        If txtURL.Text.Trim <> "" And IsNumeric(txtDelay.Text.Trim) = True And IsNumeric(txtGamesPerPage.Text.Trim) = True Then
            _OTSSettings.rssURL = txtURL.Text.Trim
            _OTSSettings.HTTP_Username = txtUserName.Text.Trim
            _OTSSettings.HTTP_Pswd = txtPassword.Text.Trim
            _OTSSettings.XPathNameSrc = If(cbox_NameSRC.SelectedItem IsNot Nothing, cbox_NameSRC.SelectedItem.ToString, sNameSrc)
            If IsNumeric(txtTimeAdj.Text.Trim) Then
                ' A non-numeric time adjustment keeps the previous value.
                _OTSSettings.GameTimeAdjust = CInt(txtTimeAdj.Text.Trim)
            End If

            Dim iDelay As Integer
            If IsNumeric(txtDelay.Text.Trim) = True Then
                iDelay = CInt(txtDelay.Text.Trim)
                If (iDelay > 0 And iDelay < 10) Then
                    tmrStepper.Interval = iDelay * 1000
                Else
                    LOG("Delay Value was either lower than 1 or higher than 10, value of 5 has been assigned", MessageType.Information)
                    tmrStepper.Interval = 5000
                End If

                LOG("Setting Stepping timer to " & tmrStepper.Interval.ToString, MessageType.Information)
                ' PageDelay is stored from the clamped interval, so an out-of-range delay is saved
                ' as 5 and shown back in txtDelay.
                _OTSSettings.PageDelay = CInt(tmrStepper.Interval / 1000)
                txtDelay.Text = CStr(tmrStepper.Interval / 1000)
            End If

            Dim iNGames As Integer
            If IsNumeric(txtGamesPerPage.Text.Trim) Then
                iNGames = CInt(txtGamesPerPage.Text.Trim)
                ' Page sizes from 1 to 5 are kept; any other value is replaced by 5 in the text
                ' box before it is stored.
                If iNGames > 0 And iNGames <= 5 Then

                Else
                    LOG("Number of games per page was either lower than 1 or higher than 5, value of 5 has been assigned", MessageType.Information)
                    txtGamesPerPage.Text = "5"
                End If
                _OTSSettings.GamesPerPage = CInt(txtGamesPerPage.Text.Trim)

            End If
            _OTSSettings.ShowFinalGame = chkShowFinalGames.Checked
            _OTSSettings.ShowPreGame = chkShowPreGame.Checked

            _OTSSettings.OnlyGamesToday = chkOnlyGamesFromToday.Checked

            SaveGlobProgramSettings()
            LOG("Settings Saved - Restart Timers", MessageType.Information)
            tmrStart.Enabled = True

        Else
            MsgBox("Invalid values for Delay and or Number of variables per page")

        End If

    End Sub


    ''' <summary>
    ''' Each of these check boxes changes the live settings at once, so the next parse uses the new
    ''' value without Save. The value reaches disk only with the next SaveGlobProgramSettings.
    ''' </summary>
    Private Sub chkShowPreGame_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkShowPreGame.CheckedChanged

        _OTSSettings.ShowPreGame = chkShowPreGame.Checked

    End Sub

    Private Sub chkShowFinalGames_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkShowFinalGames.CheckedChanged
        _OTSSettings.ShowFinalGame = chkShowFinalGames.Checked

    End Sub

    Private Sub chkOnlyGamesFromToday_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkOnlyGamesFromToday.CheckedChanged
        _OTSSettings.OnlyGamesToday = chkOnlyGamesFromToday.Checked

    End Sub


    ''' <summary>
    ''' Only the text box is cleared; the saved settings keep the old URL until Save is pressed.
    ''' </summary>
    Private Sub btnClearURL_Click(sender As System.Object, e As System.EventArgs) Handles btnClearURL.Click
        Dim rsp As MsgBoxResult = MsgBox("Are you sure?", MsgBoxStyle.YesNo)
        If rsp = MsgBoxResult.Yes Or rsp = MsgBoxResult.Ok Then
            txtURL.Text = ""

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Serialises _OTSSettings with XmlSerializer into otssettings.pgm in the settings folder,
    ''' deleting any old file and pausing a quarter second before writing. Every exception is
    ''' swallowed, so a failed save is silent. It leaves either the earlier file or, if the delete
    ''' had already succeeded, no file.
    ''' </summary>
    Public Sub SaveGlobProgramSettings()
        Try
            Dim x As New System.Xml.Serialization.XmlSerializer(_OTSSettings.GetType)
            Dim c As New System.IO.StringWriter
            x.Serialize(c, _OTSSettings)
            Dim s As String = c.ToString

            Dim sFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots"
            If Directory.Exists(sFolder) = False Then Directory.CreateDirectory(sFolder)
            sFolder = sFolder & "\otssettings.pgm"
            If File.Exists(sFolder) Then
                File.Delete(sFolder)
                Threading.Thread.Sleep(250)
            End If

            File.WriteAllText(sFolder, s)

            c.Close()
            c.Dispose()
            GC.Collect()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads _OTSSettings from otssettings.pgm when that file exists. Returns True when the file is
    ''' absent, keeping the current settings object, or when it deserialises. Returns False only
    ''' when opening or deserialising throws, and _OTSSettings is then left unchanged.
    ''' </summary>
    Public Function ReadGlobProgramSettings() As Boolean
        Dim sFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots"
        If Directory.Exists(sFolder) = False Then Directory.CreateDirectory(sFolder)

        sFolder = sFolder & "\otssettings.pgm"
        Dim x As System.Xml.Serialization.XmlSerializer
        Dim c As System.IO.StreamReader
        If File.Exists(sFolder) = True Then
            Try
                x = New System.Xml.Serialization.XmlSerializer(_OTSSettings.GetType)
                c = New System.IO.StreamReader(sFolder)
                _OTSSettings = CType(x.Deserialize(c), clsTSNSettings)
                c.Close()
            Catch ex As Exception
                ' c is still Nothing when the serializer constructor or the StreamReader throws,
                ' hence the check before Close.
                If c IsNot Nothing Then c.Close()
                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' One-shot start sequence. It fills the controls from _OTSSettings, loads the exclusions and
    ''' replacements, and checks the URL and delay. It then writes placeholder slots, does the first
    ''' download and parse, and starts both repeating timers. Any failed check logs and returns
    ''' before the timers start.
    ''' </summary>
    Private Sub tmrStart_Tick(sender As System.Object, e As System.EventArgs) Handles tmrStart.Tick
        tmrStart.Stop()
        tmrStart.Enabled = False

        If _OTSSettings Is Nothing = True Then Exit Sub

        txtURL.Text = _OTSSettings.rssURL.ToString
        txtDelay.Text = _OTSSettings.PageDelay.ToString
        txtGamesPerPage.Text = _OTSSettings.GamesPerPage.ToString
        txtUserName.Text = _OTSSettings.HTTP_Username.Trim
        txtPassword.Text = _OTSSettings.HTTP_Pswd.Trim
        chkShowPreGame.Checked = _OTSSettings.ShowPreGame
        chkShowFinalGames.Checked = _OTSSettings.ShowFinalGame
        chkOnlyGamesFromToday.Checked = _OTSSettings.OnlyGamesToday
        ' FindStringExact returns -1 when the saved name source is not among the combo box items,
        ' which leaves no item selected.
        cbox_NameSRC.SelectedIndex = cbox_NameSRC.FindStringExact(_OTSSettings.XPathNameSrc.Trim)
        txtTimeAdj.Text = _OTSSettings.GameTimeAdjust.ToString

        ' lstExclusions is filled from exclusions.txt and mirrored, trimmed and without
        ' duplicates, into lstCurrentExclusions, which btnSaveExclusions_Click later writes back.
        LoadExclusions(lstExclusions)

        lstCurrentExclusions.Items.Clear()
        If lstExclusions Is Nothing = False Then
            For Each sExclusion In lstExclusions
                If sExclusion Is Nothing = False And sExclusion.Trim <> "" Then
                    If lstCurrentExclusions.Items.Contains(sExclusion.Trim) = False Then
                        lstCurrentExclusions.Items.Add(sExclusion.Trim)
                    End If
                End If
            Next

        End If
        LoadReplacements(_lstReplaceNames)

        If txtURL.Text = "" Then
            LOG("URL is Null - Define URL, Save and Restart", MessageType.IsError)
            Exit Sub
        End If

        If txtDelay.Text.Trim = "" Then
            LOG("Delay value is Null - Define Delay, Save and Restart", MessageType.IsError)
            Exit Sub
        End If
        If IsNumeric(txtDelay.Text.Trim) = False Then
            LOG("Delay value is not numeric - Define Delay, Save and Restart", MessageType.IsError)
            Exit Sub
        End If

        Dim iDelay As Integer = -1
        Try
            iDelay = CInt(txtDelay.Text.Trim)
        Catch ex As Exception
            LOG("Conversion to integer failed - ReDefine Delay, Save and Restart", MessageType.IsError)
            Exit Sub
        End Try
        If (iDelay > 0 And iDelay < 10) Then

            tmrStepper.Interval = iDelay * 1000
        Else
            LOG("Delay Value was either lower than 1 or higher than 10, value of 5 has been assigned", MessageType.Information)
            tmrStepper.Interval = 5000
        End If

        LOG("Setting Stepping timer to " & tmrStepper.Interval.ToString, MessageType.Information)
        LOG("Clearing Values", MessageType.Information)
        InitRegistryValues()
        LOG("Getting Initial Copy of XML", MessageType.Information)

        If RequestScoresXML2() = True Then
            'Download OK. Build list
            getGameBySport("sports-statistics/sports-scores/*/*")
        End If

        tmrGetXML.Enabled = True
        ' The first stepper tick comes after one second; tmrStepper_Tick then switches to the
        ' configured interval.
        tmrStepper.Interval = 1000
        tmrStepper.Enabled = True

    End Sub

#Region "Exclusion Load/Write"

    ''' <summary>
    ''' In-memory exclusion names used by ExcludeThisTeam; filled by LoadExclusions and changed by
    ''' the exclusion buttons.
    ''' </summary>
    Private lstExclusions As New List(Of String)
    ''' <summary>
    ''' Replaces the contents of _lst with the trimmed, non-blank, distinct lines of exclusions.txt,
    ''' sorted. Returns False and leaves _lst untouched when the file is absent, unreadable or has
    ''' no lines. A file of only blank lines empties _lst and still returns True.
    ''' </summary>
    Private Function LoadExclusions(ByRef _lst As List(Of String)) As Boolean
        Dim filepath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots\exclusions.txt"
        If File.Exists(filepath) Then
            Dim sWorking() As String
            Try
                sWorking = File.ReadAllLines(filepath)
            Catch ex As Exception
                Return False
            End Try
            If sWorking Is Nothing = False Then
                If sWorking.Length > 0 Then
                    _lst.Clear()
                    For Each line In sWorking
                        If String.IsNullOrEmpty(line.Trim) = False Then
                            If _lst.Contains(line.Trim) = False Then
                                _lst.Add(line.Trim)
                            End If

                        End If
                    Next
                    _lst.Sort()
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Removes the selected names from lstExclusions, then rebuilds lstCurrentExclusions from that
    ''' list. Only memory changes here; exclusions.txt is rewritten by btnSaveExclusions_Click.
    ''' </summary>
    Private Sub btnDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnDelete.Click
        Dim sTeamText As String
        If lstCurrentExclusions.SelectedIndex >= 0 Then
            If lstExclusions Is Nothing = False Then
                If lstCurrentExclusions.SelectedItems.Count > 1 Then
                    sTeamText = ""
                    For Each item In lstCurrentExclusions.SelectedItems
                        sTeamText = CType(item, String)
                        If String.IsNullOrEmpty(sTeamText.Trim) = False Then

                            SyncLock lstExclusions
                                lstExclusions.Remove(sTeamText.Trim)
                            End SyncLock
                        End If

                    Next
                Else

                    Dim sTextOnly As String = lstCurrentExclusions.Items(lstCurrentExclusions.SelectedIndex).ToString.Trim
                    SyncLock lstExclusions
                        lstExclusions.Remove(sTextOnly)
                    End SyncLock
                End If

                lstCurrentExclusions.Items.Clear()
                If lstExclusions Is Nothing = False Then
                    For Each excl In lstExclusions
                        lstCurrentExclusions.Items.Add(excl.Trim)
                    Next
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Treats lstCurrentExclusions as the master copy: lstExclusions is cleared, refilled with its
    ''' trimmed distinct items, sorted and written to exclusions.txt, one line per name. File.Create
    ''' truncates any existing file before writing.
    ''' </summary>
    Private Sub btnSaveExclusions_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveExclusions.Click
        If lstExclusions Is Nothing = False Then
            SyncLock lstExclusions
                lstExclusions.Clear()
            End SyncLock
        End If

        'Get lstcurrentExclusions
        Dim i As Integer
        Dim Item As String
        For i = 0 To lstCurrentExclusions.Items.Count - 1
            Item = lstCurrentExclusions.Items(i).ToString.Trim
            If String.IsNullOrEmpty(Item) = False Then
                SyncLock lstExclusions
                    If lstExclusions.Contains(Item.Trim) = False Then
                        lstExclusions.Add(Item.Trim)
                    End If
                End SyncLock
            End If


        Next

        If lstExclusions Is Nothing = False Then
            SyncLock lstExclusions
                lstExclusions.Sort()
            End SyncLock

            'rewrite file
        End If
        Dim filepath As String
        filepath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots\exclusions.txt"
        Dim outputstream As FileStream
        SyncLock lstExclusions
            outputstream = File.Create(filepath)
            For Each strItem In lstExclusions
                If strItem Is Nothing = False Then
                    If strItem.Trim() <> "" Then
                        ' ASCII encoding writes any character outside ASCII as '?'.
                        Dim stringdata As Byte() = System.Text.Encoding.ASCII.GetBytes(strItem & vbNewLine)
                        outputstream.Write(stringdata, 0, stringdata.Length)
                    End If
                End If

            Next
            outputstream.Close()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Offers a parsed name to two pick lists: the team list, unless the name is already in the
    ''' exclusion box, and the replacement list. Both checks compare the trimmed name exactly, so
    ''' each spelling is listed once.
    ''' </summary>
    Private Sub AddTeamName(ByVal Name As String)
        'Exclusions List
        If String.IsNullOrEmpty(Name) = False Then
            If lstCurrentTeamNames.Items.Contains(Name.Trim) = False And lstCurrentExclusions.Items.Contains(Name.Trim) = False Then
                lstCurrentTeamNames.Items.Add(Name.Trim)
            End If

            'Replace List
            If lstReplaceCurrNames.Items.Contains(Name.Trim) = False Then
                lstReplaceCurrNames.Items.Add(Name.Trim)
            End If
        End If


    End Sub


    ''' <summary>
    ''' Copies the selected team names into lstCurrentExclusions and adds every item of that box to
    ''' lstExclusions, so the next parse skips those teams. It then removes them from
    ''' lstCurrentTeamNames. Nothing is written to disk here.
    ''' </summary>
    Private Sub btnAdd2Exclude_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd2Exclude.Click
        If lstCurrentTeamNames.SelectedIndex >= 0 Then
            'Get Name
            If lstCurrentTeamNames.SelectedItems Is Nothing = False Then
                If lstCurrentTeamNames.SelectedItems.Count > 1 Then
                    Dim sTeamText As String = ""
                    For Each item In lstCurrentTeamNames.SelectedItems
                        sTeamText = CType(item, String)
                        If String.IsNullOrEmpty(sTeamText.Trim) = False Then
                            If lstCurrentExclusions.Items.Contains(sTeamText.Trim) = False Then
                                lstCurrentExclusions.Items.Add(sTeamText.Trim)
                            End If
                        End If


                    Next

                Else
                    Dim teamtext As String = lstCurrentTeamNames.Items(lstCurrentTeamNames.SelectedIndex).ToString
                    teamtext = teamtext.Trim
                    If String.IsNullOrEmpty(teamtext) = False Then
                        If lstCurrentExclusions.Items.Contains(teamtext) = False Then
                            lstCurrentExclusions.Items.Add(teamtext.Trim)
                        End If
                    End If
                End If
            Else
                Dim teamtext As String = lstCurrentTeamNames.Items(lstCurrentTeamNames.SelectedIndex).ToString
                teamtext = teamtext.Trim
                If String.IsNullOrEmpty(teamtext) = False Then
                    If lstCurrentExclusions.Items.Contains(teamtext) = False Then
                        lstCurrentExclusions.Items.Add(teamtext.Trim)
                    End If
                End If
            End If

            'Add to Exclusions
            Dim sWork As String
            sWork = ""

            For Each itm In lstCurrentExclusions.Items
                sWork = CType(itm, String)
                If sWork.Trim <> "" Then
                    If lstExclusions Is Nothing = False Then
                        If lstExclusions.Contains(sWork) = False Then
                            lstExclusions.Add(sWork.Trim)
                        End If
                    End If
                End If
            Next

            'Remove names from the team names that are in exclusions.
            For Each itm In lstCurrentExclusions.Items

                sWork = CType(itm, String)
                If sWork.Trim <> "" Then
                    Dim iIndex As Integer = -1
                    ' FindStringExact returns the item that is sWork, ignoring case.
                    iIndex = lstCurrentTeamNames.FindStringExact(sWork)
                    If iIndex >= 0 Then
                        lstCurrentTeamNames.Items.RemoveAt(iIndex)
                    End If
                End If
            Next

        End If

    End Sub


#End Region

#Region "Replacement Table Methods"
    ''' <summary>
    ''' Loads the trimmed, non-blank lines of replace.txt into _lst and sorts them. Unlike
    ''' LoadExclusions, duplicates are kept, and SearchReplacementList uses the first matching rule
    ''' in list order. Returns False and leaves _lst unchanged when the file is missing, unreadable
    ''' or empty.
    ''' </summary>
    Private Function LoadReplacements(ByRef _lst As List(Of String)) As Boolean
        Dim filepath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots\replace.txt"
        If File.Exists(filepath) Then
            Dim sWorking() As String
            Try
                sWorking = File.ReadAllLines(filepath)
            Catch ex As Exception
                Return False
            End Try
            If sWorking Is Nothing = False Then
                If sWorking.Length > 0 Then
                    _lst.Clear()
                    For Each line In sWorking
                        If String.IsNullOrEmpty(line.Trim) = False Then
                            _lst.Add(line.Trim)
                        End If
                    Next
                    _lst.Sort()
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the selected name's replacement in txtReplaceWith. With no matching rule
    ''' SearchReplacementList returns the name itself, so the box shows that name; with no rules
    ''' loaded at all, the box is cleared.
    ''' </summary>
    Private Sub lstReplaceCurrNames_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstReplaceCurrNames.SelectedIndexChanged
        If lstReplaceCurrNames.SelectedIndex >= 0 Then
            If _lstReplaceNames Is Nothing = False Then
                If _lstReplaceNames.Count > 0 Then
                    Dim sResult As String = ""
                    sResult = lstReplaceCurrNames.Items(lstReplaceCurrNames.SelectedIndex).ToString
                    If sResult.Trim <> "" Then
                        txtReplaceWith.Text = SearchReplacementList(sResult.Trim)
                    End If
                Else
                    txtReplaceWith.Text = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the text box as the replacement for the selected name; a blank box removes that
    ''' name's rule instead.
    ''' </summary>
    Private Sub btnUpdateReplace_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdateReplace.Click
        If lstReplaceCurrNames.SelectedIndex >= 0 Then
            Dim sResult As String = ""
            sResult = lstReplaceCurrNames.Items(lstReplaceCurrNames.SelectedIndex).ToString
            If sResult.Trim <> "" Then
                If txtReplaceWith.Text.Trim = "" Then
                    'Returned Empty value
                    UpdateReplacementList(sResult, "")

                Else
                    'Text Was Provided
                    UpdateReplacementList(sResult, txtReplaceWith.Text.Trim)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes any rule for the selected name and clears the text box.
    ''' </summary>
    Private Sub btnRemoveReplace_Click(sender As System.Object, e As System.EventArgs) Handles btnRemoveReplace.Click
        If lstReplaceCurrNames.SelectedIndex >= 0 Then
            UpdateReplacementList(lstReplaceCurrNames.Items(lstReplaceCurrNames.SelectedIndex).ToString, "")
            txtReplaceWith.Text = ""
        End If
    End Sub

#Region "Appended Data Management Methods"
    ''' <summary>
    ''' Returns the display name for sFindThisName. A rule counts only when its line has exactly one
    ''' '&gt;', a non-blank name part and a non-empty replacement. The name part is compared trimmed
    ''' and case-insensitively. Example: with "Los Angeles&gt;LA", " los angeles" returns "LA",
    ''' while "Boston" comes back unchanged.
    ''' </summary>
    Private Function SearchReplacementList(ByVal sFindThisName As String) As String

        'if lstreplacenames is null or zero, return same string
        'otherwise search list for sfindthisname, 
        'if found, return value after the >, 
        'if not found, return same string

        If sFindThisName.Trim = "" Then Return sFindThisName

        If _lstReplaceNames Is Nothing = False Then

            If _lstReplaceNames.Count > 0 Then
                Dim sWorking As String = ""
                Dim bFound As Boolean = False
                For Each sWorking In _lstReplaceNames
                    If sWorking.Trim <> "" Then
                        If sWorking.Contains(">") Then
                            Dim sArr() As String = sWorking.Split(">"c)
                            If sArr Is Nothing = False Then
                                If sArr.Length = 2 Then
                                    If sArr(0).Trim <> "" And sArr(1) <> "" Then
                                        If sFindThisName.Trim.ToLower = sArr(0).Trim.ToLower Then
                                            bFound = True
                                            Return sArr(1).Trim
                                        End If

                                    End If
                                End If
                            Else
                                'any other format - ignore
                            End If
                        End If
                    End If
                Next
                If bFound = False Then
                    Return sFindThisName
                End If

            Else
                Return sFindThisName
            End If
        Else
            Return sFindThisName
        End If
    End Function

    ''' <summary>
    ''' Updates, removes or adds the rule for sFindThisName, saving replace.txt after any change. A
    ''' matching rule, found as in SearchReplacementList, gets sReplaceWith as its new target, or is
    ''' removed when sReplaceWith is blank. The method exits right after that, so RemoveAt cannot
    ''' upset the loop's indexing. When the list has rules but none match, a new rule is appended
    ''' only when both parts are non-blank.
    ''' </summary>
    Private Sub UpdateReplacementList(ByVal sFindThisName As String, ByVal sReplaceWith As String)

        If sFindThisName.Trim <> "" Then

            If _lstReplaceNames Is Nothing = False Then
                If _lstReplaceNames.Count > 0 Then
                    Dim bFound As Boolean = False
                    Dim i As Integer
                    For i = 0 To _lstReplaceNames.Count - 1 Step 1
                        If _lstReplaceNames(i).Contains(">") Then
                            Dim sArr() As String = _lstReplaceNames(i).Split(">"c)
                            If sArr Is Nothing = False Then
                                If sArr.Length = 2 Then
                                    If sArr(0).Trim <> "" And sArr(1) <> "" Then
                                        If sFindThisName.Trim.ToLower = sArr(0).Trim.ToLower Then
                                            bFound = True
                                            If sReplaceWith.Trim <> "" Then
                                                _lstReplaceNames(i) = sArr(0).Trim & ">" & sReplaceWith.Trim
                                            Else
                                                _lstReplaceNames.RemoveAt(i)

                                            End If
                                            SaveReplacements()

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            Else
                                'any other format - ignore
                            End If
                        End If

                    Next
                    If bFound = False And sFindThisName.Trim <> "" And sReplaceWith.Trim <> "" Then
                        'nothing was found - add replacement entry
                        _lstReplaceNames.Add(sFindThisName & ">" & sReplaceWith)
                        SaveReplacements()
                    End If
                Else
                    _lstReplaceNames.Add(sFindThisName & ">" & sReplaceWith)
                    SaveReplacements()
                End If

            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Rewrites replace.txt from _lstReplaceNames, one ASCII line per non-blank entry, while
    ''' holding a lock on the list. File.Create truncates the file before writing.
    ''' </summary>
    Private Sub SaveReplacements()
        Dim filepath As String
        filepath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\ots\replace.txt"
        SyncLock _lstReplaceNames

            Dim outputstream As FileStream = File.Create(filepath)
            For Each strItem In _lstReplaceNames
                If strItem Is Nothing = False Then
                    If strItem.Trim <> "" Then
                        Dim stringdata As Byte() = System.Text.Encoding.ASCII.GetBytes(strItem & vbNewLine)
                        outputstream.Write(stringdata, 0, stringdata.Length)
                    End If
                End If

            Next
            outputstream.Close()
        End SyncLock
    End Sub

#End Region

    ''' <summary>
    ''' Brings the form back from the tray in its normal size; frmMain_Resize then hides the icon.
    ''' </summary>
    Private Sub _NotifyIcon_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles _NotifyIcon.MouseClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Toggles both repeating timers together, taking tmrGetXML's state as the current one.
    ''' </summary>
    Private Sub btnStartStop_Click(sender As System.Object, e As System.EventArgs) Handles btnStartStop.Click
        Dim bstate As Boolean = tmrGetXML.Enabled
        If bstate = True Then
            tmrGetXML.Enabled = False
            tmrStepper.Enabled = False
        Else
            tmrGetXML.Enabled = True
            tmrStepper.Enabled = True
        End If

    End Sub

    Private Sub btnClearLog_Click(sender As System.Object, e As System.EventArgs) Handles btnClearLog.Click
        lstStatus.Items.Clear()
    End Sub
End Class
