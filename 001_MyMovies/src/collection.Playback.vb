' Answers playback questions for titles stored in the Jet database mymovies.mdb and registers the
' application with Media Center AutoPlay. The parental check maps a title's certification name
' onto an ordered rating list and compares its position with a caller-supplied limit.
' GetFirstCompatibleVideo reads a title's folder from the database, then picks by a fixed priority
' among an existing playlist, a generated hidden WPL, a DVD IFO file, a disc image or a single
' video; GetPerceivedType classifies extensions through the registry and caches each answer in
' dicExtentions. Settings come from appSettings entries in mymovies.exe.config, read through
' GetNodeAttribute. Each database method opens and closes its own connection, so no connection is
' shared between calls.
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.ComponentModel

Imports System.Data                                                             'ADO.NET core components
Imports System.Data.OleDb                                                       'OLE db specific components
Imports System.IO

Imports System.Web.HttpServerUtility
Imports System.Web


Imports System.Management

Imports System.Xml
Imports Microsoft.Win32
Imports System.Text


Partial Public Class collection



#Region "Content Advisor"

    ''' <summary>
    ''' Decides whether a title passes the content filter by looking up its certification name and
    ''' turning it into a rank, its position in arrCertificationsOrder. The title is allowed when
    ''' that rank is no higher than intMaxAllowed. A title that is explicitly "Unrated" is instead
    ''' governed by bolBlockUnrated.
    ''' </summary>
    Public Function ParentalTitleAllowed(ByVal intTitle As Integer, ByVal bolBlockUnrated As Boolean, ByVal intMaxAllowed As Integer) As Boolean

        Dim cnnTitles _
     As OleDbConnection    'Dichiara la connessione al database
        ' A new connection is built on every call from GetDatabasePath plus the fixed file name
        ' mymovies.mdb.
        cnnTitles = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        cnnTitles.Open()
        Dim cmmProperty _
     As OleDbCommand
        Dim drProperty _
     As OleDbDataReader

        cmmProperty = cnnTitles.CreateCommand
        ' The join returns one row with the certification name, or no row when the title id does
        ' not exist or the title has no matching certification id.
        cmmProperty.CommandText = "SELECT tblCertifications.nvcName FROM tblCertifications, tblTitles WHERE tblTitles.intCertification = tblCertifications.intId AND tblTitles.intId = " & intTitle & ";"

        drProperty = cmmProperty.ExecuteReader                    'Create a reader to get relative title
        ' With no row the Else branch runs. Return Nothing in a Boolean function yields False, so
        ' an unknown title is reported as not allowed.
        If drProperty.Read = True Then
            ' List positions are the ranks: g=1, pg=3, pg-13=4, r=6, nc-17=7, and IndexOf gives
            ' the first match. For example, "PG-13" has rank 4, so it is allowed with
            ' intMaxAllowed 4 or higher and blocked with 3. The empty slots keep the ranks at
            ' these fixed numbers, and IndexOf("") resolves to slot 0.
            Dim arrCertificationsOrder As New ArrayList
            arrCertificationsOrder.Add("")
            arrCertificationsOrder.Add("g")
            arrCertificationsOrder.Add("")
            arrCertificationsOrder.Add("pg")
            arrCertificationsOrder.Add("pg-13")
            arrCertificationsOrder.Add("")
            arrCertificationsOrder.Add("r")
            arrCertificationsOrder.Add("nc-17")
            arrCertificationsOrder.Add("")

            Dim strCertification As String = "Unrated"

            ' A NULL certification becomes "", which is not "unrated" and matches slot 0. Such a
            ' title is therefore allowed whenever intMaxAllowed is 0 or more, whatever
            ' bolBlockUnrated says.
            If drProperty.IsDBNull(0) = False Then
                strCertification = drProperty.GetString(0)
            Else
                strCertification = ""
            End If

            ' The reader and the connection are closed here, before any of the returns below.
            drProperty.Close()
            cnnTitles.Close()

            ' All comparisons go through LCase, so "Unrated", "UNRATED" and "unrated" are treated
            ' alike, and so are "PG" and "pg".
            If LCase(strCertification) <> "unrated" Then
                ' A name that is not in the list, for example "TV-MA", gives -1 and is blocked
                ' whatever the limit.
                If arrCertificationsOrder.IndexOf(LCase(strCertification)) > -1 Then
                    If arrCertificationsOrder.IndexOf(LCase(strCertification)) <= intMaxAllowed Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                If bolBlockUnrated = False Then
                    Return True
                Else
                    Return False
                End If
            End If

        Else
            drProperty.Close()
            cnnTitles.Close()
            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Returns the name of one filter row by id. The connection is closed before returning.
    ''' </summary>
    Public Function GetFilterTitle(ByVal intId As Integer) As String
        Dim cnnTitles As OleDbConnection

        cnnTitles = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        cnnTitles.Open()

        Dim cmmFilter As OleDbCommand
        cmmFilter = cnnTitles.CreateCommand

        cmmFilter.CommandText = "SELECT nvcName FROM tblFilters WHERE intId = " & intId
        ' ExecuteScalar gives Nothing when no row matches, so an unknown id returns Nothing.
        Dim strName As String = cmmFilter.ExecuteScalar()

        cnnTitles.Close()

        Return strName

    End Function


#End Region

#Region "TheaterTek"

    ''' <summary>
    ''' Reads the D-Tools entry from the application's own config file in the install folder. Load
    ''' throws if the file is absent, because nothing here catches it.
    ''' </summary>
    Private Function GetDaemonInstallPath() As String

        Dim daemonConfigDoc As New XmlDocument
        ' With no resolver, external references such as DTDs in the config file are not fetched
        ' while loading.
        daemonConfigDoc.XmlResolver = Nothing
        daemonConfigDoc.Load(GetInstallPath() & "mymovies.exe.config")


        'This sets the root for the checks
        Dim daemonConfigNode As XmlNode

        ' Matches an element like <add key="D-Tools" value="..."/> under
        ' configuration/appSettings. The key comparison is case-sensitive XPath equality.
        daemonConfigNode = daemonConfigDoc.SelectSingleNode("configuration/appSettings/add[@key = 'D-Tools']")

        If daemonConfigNode Is Nothing = False Then
            'Use the settings as defined by the administrator

            Return GetNodeAttribute(daemonConfigNode, "value", "")
        Else
            ' Callers can tell the two outcomes apart: Nothing means the entry is missing, while
            ' "" means the entry exists without a value attribute.
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Derives the player's executable from the shell open command registered under
    ''' HKEY_CLASSES_ROOT for TheaterTek.playback, read from its default value.
    ''' </summary>
    Public Function GetTheaterTekInstallPath() As String
        Dim rkClassesRoot As RegistryKey = Registry.ClassesRoot
        Dim rkKey = rkClassesRoot.OpenSubKey("TheaterTek.playback\shell\open\command")
        If rkKey Is Nothing = False Then
            Dim strCommand As String = rkKey.GetValue("")
            ' Removes the file-argument placeholder; for example, "player.exe %1" becomes
            ' "player.exe". A command that writes the placeholder in any other form, such as
            ' quoted, is returned unchanged.
            Return strCommand.Replace(" %1", "")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reads the TrailerQuality appSettings entry from mymovies.exe.config in the same way as
    ''' GetDaemonInstallPath, but falls back to a fixed default instead of Nothing.
    ''' </summary>
    Public Function GetTrailerQuality() As String

        Dim trailerConfigDoc As New XmlDocument
        trailerConfigDoc.XmlResolver = Nothing
        trailerConfigDoc.Load(GetInstallPath() & "mymovies.exe.config")


        'This sets the root for the checks
        Dim trailerConfigNode As XmlNode

        trailerConfigNode = trailerConfigDoc.SelectSingleNode("configuration/appSettings/add[@key = 'TrailerQuality']")

        If trailerConfigNode Is Nothing = False Then
            'Use the settings as defined by the administrator

            Return GetNodeAttribute(trailerConfigNode, "value", "")
        Else
            ' "56" is used only when the entry is missing. An entry without a value attribute
            ' yields "" through GetNodeAttribute.
            Return "56"
        End If

    End Function

    ''' <summary>
    ''' Shared helper used by the config readers. It returns DefaultValue both for a Nothing node
    ''' and for a node lacking the named attribute, so callers never receive Nothing unless they
    ''' pass it as the default.
    ''' </summary>
    Public Shared Function GetNodeAttribute(ByVal Node As System.Xml.XmlNode, ByVal AttributeName As String, ByVal DefaultValue As String) As String
        If Not Node Is Nothing Then
            Dim Attributes As XmlAttributeCollection = Node.Attributes
            Dim xmlAttribute As XmlAttribute = CType(Attributes.GetNamedItem(AttributeName), XmlAttribute)
            If xmlAttribute Is Nothing Then
                Return DefaultValue
            Else
                Return xmlAttribute.Value
            End If
        Else
            Return DefaultValue
        End If
    End Function

    ''' <summary>
    ''' Sets or overwrites one attribute on a node and reports False, without changes, when the node
    ''' is Nothing.
    ''' </summary>
    Private Function SetNodeAttribute(ByRef Node As XmlNode, ByVal AttributeName As String, ByVal Value As String) As Boolean
        If Not Node Is Nothing Then
            ' The attribute has to be created by the node's own document before it can be
            ' attached. SetNamedItem then replaces any existing attribute of the same name, so
            ' repeated calls do not add duplicates.
            Dim xmlAttribute As XmlAttribute = Node.OwnerDocument.CreateAttribute(AttributeName)
            xmlAttribute.Value = Value
            Node.Attributes.SetNamedItem(xmlAttribute)
            Return True
        Else
            Return False
        End If
    End Function


#End Region

#Region "Playback"

    ''' <summary>
    ''' Classifies a file extension such as ".avi" as "Video", "Image", "Music" or "None". The
    ''' function has no declared return type, so it returns Object, and callers compare the result
    ''' with strings.
    ''' </summary>
    Public Function GetPerceivedType(ByVal strExtention As String)
        Dim strType As String = "None"

        ' The cache is checked first, so the registry is read at most once for each distinct
        ' extension string as passed in. GetFirstCompatibleVideo passes lowercased extensions that
        ' include the dot.
        If dicExtentions.Contains(strExtention) Then
            Return dicExtentions(strExtention)
        End If

        ' Extension keys live directly under HKEY_CLASSES_ROOT, for example HKCR\.avi, and Windows
        ' stores the PerceivedType value there.
        Dim rkExtention As RegistryKey = Registry.ClassesRoot.OpenSubKey(strExtention)
        If Not rkExtention Is Nothing Then
            Dim obPerceivedType = rkExtention.GetValue("PerceivedType")

            If Not obPerceivedType Is Nothing Then
                Dim strPerceivedType As String = obPerceivedType.ToString()

                ' The registry word "audio" is mapped to "Music". Any other perceived type, such
                ' as "text", leaves the default "None".
                If LCase(strPerceivedType) = "video" Then
                    strType = "Video"
                ElseIf LCase(strPerceivedType) = "image" Then
                    strType = "Image"
                ElseIf LCase(strPerceivedType) = "audio" Then
                    strType = "Music"
                End If
            End If

            rkExtention.Close()
        End If

        ' Negative answers are cached as well, so an unregistered extension is not looked up
        ' again. Add throws if the key was already present.
        dicExtentions.Add(strExtention, strType)
        Return strType

    End Function

    ''' <summary>
    ''' Returns a playable path for a title, or a status string. "-5" means no folder was found for
    ''' the title, "-4" an empty folder value, "-2|message" a folder that does not exist,
    ''' "-3|message" an exception, and "" an existing folder with nothing playable. The extender and
    ''' intensiveRendering flags choose the search strategy. internalPlayer only affects how UNC DVD
    ''' paths are returned.
    ''' </summary>
    Public Function GetFirstCompatibleVideo(ByVal intTitle As Integer, ByVal bolExtender As Boolean, ByVal internalPlayer As Boolean, ByVal intensiveRendering As Boolean) As String
        Dim cnnTitles As OleDbConnection
        Dim cmmTitle As OleDbCommand
        Dim strFolder As String

        WriteLog("Play Request.")

        cnnTitles = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        cnnTitles.Open()

        cmmTitle = cnnTitles.CreateCommand
        cmmTitle.Connection = cnnTitles

        cmmTitle.CommandText = "SELECT nvcFolder FROM tblTitles WHERE intId = " & intTitle

        ' ExecuteScalar yields Nothing when the title id has no row, which leads to the "-5"
        ' result below.
        strFolder = cmmTitle.ExecuteScalar()

        ' The database is released before any file-system work, so the slow directory scans below
        ' hold no connection.
        cnnTitles.Close()

        If Not strFolder Is Nothing Then
            If strFolder <> "" Then

                Try
                    If System.IO.Directory.Exists(strFolder) Then
                        ' Extender playback never returns a VIDEO_TS.IFO file. It returns a
                        ' prepared .asx, a playlist or a single video file instead.
                        If bolExtender = True Then

                            WriteLog("Playback unit is an extender.")

                            If intensiveRendering = True Then
                                WriteLog("Playback unit is an Xbox 360 extender.")

                                Dim strAsx As String = Nothing
                                Dim strVideoTsFolder As String = Nothing
                                Dim strFile As String

                                ' Three layouts are accepted, in this order: a VIDEO_TS subfolder
                                ' holding VIDEO_TS.IFO, a folder that is itself named VIDEO_TS, or
                                ' any folder that holds VIDEO_TS.IFO directly.
                                If System.IO.File.Exists(strFolder & "\VIDEO_TS\VIDEO_TS.IFO") = True Then
                                    strVideoTsFolder = strFolder & "\VIDEO_TS"
                                ElseIf UCase(Right(UCase(strFolder), 8)) = "VIDEO_TS" And System.IO.File.Exists(strFolder & "\VIDEO_TS.IFO") = True Then
                                    strVideoTsFolder = strFolder
                                ElseIf System.IO.File.Exists(strFolder & "\VIDEO_TS.IFO") = True Then
                                    strVideoTsFolder = strFolder
                                End If

                                ' A prepared Extender-MyMovies\mymovies.asx inside the DVD folder
                                ' takes priority over every other choice for this extender.
                                If Not strVideoTsFolder Is Nothing AndAlso System.IO.File.Exists(strVideoTsFolder & "\Extender-MyMovies\mymovies.asx") Then
                                    strAsx = strVideoTsFolder & "\Extender-MyMovies\mymovies.asx"
                                    GetFirstCompatibleVideo = strAsx
                                    Exit Function
                                End If

                                Dim strPLS As String

                                ' The hidden playlist from an earlier request is removed so that a
                                ' fresh one is built from the current files. If deletion fails,
                                ' the file stays in the listing below and the playlist scan
                                ' returns it.
                                If System.IO.File.Exists(strFolder & "\mymovies.wpl") Then
                                    Try
                                        System.IO.File.Delete(strFolder & "\mymovies.wpl")
                                    Catch ex As Exception
                                        'We'll just come back and reuse it
                                    End Try
                                End If

                                ' Directory.GetFiles lists only the top level of the folder, and
                                ' its order decides which file "first" means in every loop below.
                                Dim strFiles() As String = System.IO.Directory.GetFiles(strFolder)


                                ' A playlist already present in the folder, either .m3u or .wpl,
                                ' is returned before anything is generated.
                                For Each strFile In strFiles
                                    ' Takes everything from the last dot to the end, then
                                    ' lowercases it. For example, "film.part1.AVI" has its last
                                    ' dot at position 11, so the length is 14 - 10 = 4 and the
                                    ' result is ".avi".
                                    Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                    If fileExtension = ".m3u" Or fileExtension = ".wpl" Then
                                        strPLS = strFile
                                        GetFirstCompatibleVideo = strPLS
                                        Exit Function
                                    End If
                                Next

                                'Use WPL when and if possible, best user experience :)

                                Dim strWPLTemplate = "<?wpl version=""1.0""?><smil><head><title>{0}</title></head><body><seq>{1}</seq></body></smil>"
                                Dim strWPLFileTemplate = "<media src=""{0}""/>"

                                Dim intItems As Integer = 0
                                Dim strWPLFiles As String = ""

                                For Each strFile In strFiles

                                    Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                    ' Recorded-TV extensions are accepted directly; any other file
                                    ' counts only when the registry perceives it as video.
                                    If fileExtension = ".dvr-ms" Or fileExtension = ".dvr" Or GetPerceivedType(fileExtension) = "Video" Then
                                        intItems = intItems + 1
                                        ' Escape turns characters such as & and quotes into XML
                                        ' entities, so "Tom & Jerry.avi" is written as "Tom &amp;
                                        ' Jerry.avi" and the src attribute stays well-formed.
                                        strWPLFiles = strWPLFiles + String.Format(strWPLFileTemplate, System.Security.SecurityElement.Escape(strFile))
                                    End If

                                Next

                                ' A playlist is generated only for two or more videos. A single
                                ' video falls through to the loop below, which returns that file
                                ' itself.
                                If intItems > 1 Then
                                    strPLS = strFolder & "\mymovies.wpl"
                                    Dim strPLSWriter As New System.IO.StreamWriter(strPLS)
                                    strPLSWriter.Write(strWPLTemplate, "My Movies Playlist", strWPLFiles)
                                    strPLSWriter.Close()

                                    ' The generated mymovies.wpl is marked hidden so it does not
                                    ' clutter the folder. The deletion step above clears it on the
                                    ' next request.
                                    System.IO.File.SetAttributes(strPLS, FileAttributes.Hidden)
                                    GetFirstCompatibleVideo = strPLS
                                    Exit Function
                                End If

                                ' The first recorded-TV or video file in listing order wins.
                                For Each strFile In strFiles
                                    Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                    If fileExtension = ".dvr-ms" Or fileExtension = ".dvr" Then
                                        strPLS = strFile
                                        GetFirstCompatibleVideo = strPLS
                                        Exit Function
                                    End If

                                    If GetPerceivedType(fileExtension) = "Video" Then
                                        GetFirstCompatibleVideo = strFile
                                        Exit Function
                                    End If

                                Next

                            Else

                                WriteLog("Playback unit is a set-top box extender.")

                                'Just returns the first video file
                                Dim strFile As String

                                ' For this extender no playlist is built: the first .dvr-ms, .dvr
                                ' or registry-video file in listing order is logged and returned.
                                Dim strFiles() As String = System.IO.Directory.GetFiles(strFolder)

                                For Each strFile In strFiles
                                    Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                    If fileExtension = ".dvr-ms" Or fileExtension = ".dvr" Then
                                        WriteLog("Found a compatible file, returning: " & strFile)
                                        GetFirstCompatibleVideo = strFile
                                        Exit Function
                                    End If

                                    If GetPerceivedType(fileExtension) = "Video" Then
                                        WriteLog("Found a compatible file, returning: " & strFile)
                                        GetFirstCompatibleVideo = strFile
                                        Exit Function
                                    End If
                                Next

                            End If

                        ElseIf System.IO.File.Exists(strFolder & "\VIDEO_TS\VIDEO_TS.IFO") = True Then
                            ' In the non-extender path, DVD folders are returned as the path of
                            ' their VIDEO_TS.IFO file, before any other file in the folder is
                            ' considered.
                            Dim VideoTSFolder As String
                            VideoTSFolder = strFolder & "\VIDEO_TS"

                            ' With the internal player, a UNC path loses its two leading
                            ' backslashes. For example, "\\nas\share\Film\VIDEO_TS" becomes
                            ' "nas\share\Film\VIDEO_TS" before the file name is appended.
                            If VideoTSFolder.StartsWith("\\") And internalPlayer = True Then
                                'Trim \\ from the beginning!!!
                                VideoTSFolder = VideoTSFolder.Remove(0, 2)
                            End If

                            GetFirstCompatibleVideo = VideoTSFolder & "\VIDEO_TS.IFO"
                            Exit Function
                        ElseIf UCase(Right(UCase(strFolder), 8)) = "VIDEO_TS" And System.IO.File.Exists(strFolder & "\VIDEO_TS.IFO") = True Then
                            ' This case covers a stored folder that is itself the VIDEO_TS
                            ' directory, for example one ending in "\VIDEO_TS".
                            If strFolder.StartsWith("\\") And internalPlayer = True Then
                                'Trim \\ from the beginning!!!
                                strFolder = strFolder.Remove(0, 2)
                            End If

                            GetFirstCompatibleVideo = strFolder & "\VIDEO_TS.IFO"
                            Exit Function
                        ElseIf System.IO.File.Exists(strFolder & "\VIDEO_TS.IFO") = True Then
                            ' This case covers any folder holding VIDEO_TS.IFO directly, whatever
                            ' the folder is named.
                            If strFolder.StartsWith("\\") And internalPlayer = True Then
                                'Trim \\ from the beginning!!!
                                strFolder = strFolder.Remove(0, 2)
                            End If

                            GetFirstCompatibleVideo = strFolder & "\VIDEO_TS.IFO"
                            Exit Function
                        Else

                            Dim strPLS As String
                            Dim strFile As String

                            ' This follows the same rebuild-or-reuse handling of the hidden
                            ' mymovies.wpl as in the extender path above.
                            If System.IO.File.Exists(strFolder & "\mymovies.wpl") Then
                                Try
                                    System.IO.File.Delete(strFolder & "\mymovies.wpl")
                                Catch ex As Exception
                                    'We'll just come back and reuse it
                                End Try
                            End If

                            Dim strFiles() As String = System.IO.Directory.GetFiles(strFolder)

                            For Each strFile In strFiles

                                Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                ' In this non-DVD folder the priority is: existing playlist, then
                                ' a generated WPL for two or more videos, then a disc image, then
                                ' a single video.
                                If fileExtension = ".m3u" Or fileExtension = ".wpl" Then
                                    strPLS = strFile
                                    GetFirstCompatibleVideo = strPLS
                                    Exit Function
                                End If
                            Next

                            'Use WPL when and if possible, best user experience :)

                            Dim strWPLTemplate = "<?wpl version=""1.0""?><smil><head><title>{0}</title></head><body><seq>{1}</seq></body></smil>"
                            Dim strWPLFileTemplate = "<media src=""{0}""/>"

                            Dim intItems As Integer = 0
                            Dim strWPLFiles As String = ""

                            For Each strFile In strFiles

                                Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                If fileExtension = ".dvr-ms" Or fileExtension = ".dvr" Or GetPerceivedType(fileExtension) = "Video" Then
                                    intItems = intItems + 1
                                    strWPLFiles = strWPLFiles + String.Format(strWPLFileTemplate, System.Security.SecurityElement.Escape(strFile))
                                End If

                            Next

                            ' For example, a folder with two .avi files and an .iso gets the
                            ' generated playlist, because the disc-image scan only runs when fewer
                            ' than two videos were counted.
                            If intItems > 1 Then
                                strPLS = strFolder & "\mymovies.wpl"
                                Dim strPLSWriter As New System.IO.StreamWriter(strPLS)
                                strPLSWriter.Write(strWPLTemplate, "My Movies Playlist", strWPLFiles)
                                strPLSWriter.Close()

                                System.IO.File.SetAttributes(strPLS, FileAttributes.Hidden)
                                GetFirstCompatibleVideo = strPLS
                                Exit Function
                            End If

                            For Each strFile In strFiles

                                Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                ' A disc image is preferred over a lone video file; matching uses
                                ' only the lowercased extension.
                                If fileExtension = ".img" Or fileExtension = ".iso" Or fileExtension = ".nrg" Or fileExtension = ".cue" Or fileExtension = ".ccd" Or fileExtension = ".cdi" Or fileExtension = ".pdi" Then
                                    GetFirstCompatibleVideo = strFile
                                    Exit Function
                                End If
                            Next

                            For Each strFile In strFiles

                                Dim fileExtension As String = LCase(Mid(strFile, InStrRev(strFile, "."), (Len(strFile) - (InStrRev(strFile, ".") - 1))))

                                ' If no playlist, DVD structure or disc image was found, the first
                                ' recorded-TV or registry-video file in listing order is returned.
                                If fileExtension = ".dvr-ms" Or fileExtension = ".dvr" Then
                                    GetFirstCompatibleVideo = strFile
                                    Exit Function
                                ElseIf GetPerceivedType(fileExtension) = "Video" Then
                                    GetFirstCompatibleVideo = strFile
                                    Exit Function
                                End If

                            Next

                        End If

                        ' This line is reached by every search path that found nothing, including
                        ' the extender ones, so an existing folder without playable content yields
                        ' "".
                        GetFirstCompatibleVideo = ""
                        Exit Function

                    Else
                        ' "-2|" is followed by a localized message whose %1 is replaced by the
                        ' folder path, escaped for use in JavaScript.
                        GetFirstCompatibleVideo = "-2|" & EscapeJavaScript(Replace(LocalizationString(10127, ""), "%1", strFolder))
                    End If
                Catch ex As Exception
                    ' File-system errors from any branch, such as access denied or a failed write
                    ' of the playlist, are reported as "-3|" plus a localized text and the
                    ' exception message.
                    GetFirstCompatibleVideo = "-3|" & EscapeJavaScript(LocalizationString(10128, "")) & " " & ex.Message
                End Try
            Else
                ' The folder column exists for the title but is empty.
                Return "-4"
            End If
        Else
            Return "-5"
        End If

    End Function

    ''' <summary>
    ''' Registers the application as a Media Center AutoPlay handler for DVD, VCD and SVCD arrival.
    ''' Every missing key on the way is created. Nothing is written when the Media Center key itself
    ''' is absent. There is no Try here, so registry permission errors reach the caller.
    ''' </summary>
    Public Sub RegisterPlayback()

        Dim rkKey As RegistryKey = Registry.LocalMachine

        ' The parent key is opened writable because the child keys below are created through it.
        Dim rkMovieAppData As RegistryKey = rkKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center", True)
        If Not rkMovieAppData Is Nothing Then

            Dim rkPlaybackTestAutoPlayHandlers As RegistryKey = rkMovieAppData.OpenSubKey("AutoPlayHandlers", True)
            If rkPlaybackTestAutoPlayHandlers Is Nothing Then
                rkPlaybackTestAutoPlayHandlers = rkMovieAppData.CreateSubKey("AutoPlayHandlers")
            End If

            If Not rkPlaybackTestAutoPlayHandlers Is Nothing Then
                Dim rkPlaybackTestEventHandlers As RegistryKey = rkPlaybackTestAutoPlayHandlers.OpenSubKey("EventHandlers", True)
                If rkPlaybackTestEventHandlers Is Nothing Then
                    rkPlaybackTestEventHandlers = rkPlaybackTestAutoPlayHandlers.CreateSubKey("EventHandlers")
                End If

                If Not rkPlaybackTestEventHandlers Is Nothing Then

                    Dim rkPlaybackTestDVD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlayDVDMovieOnArrival", True)
                    If rkPlaybackTestDVD Is Nothing Then
                        rkPlaybackTestDVD = rkPlaybackTestEventHandlers.CreateSubKey("PlayDVDMovieOnArrival")
                    End If
                    If Not rkPlaybackTestDVD Is Nothing Then
                        ' The value name "MyMovies", with empty data, is what links this arrival
                        ' event to the Handlers\MyMovies definition written further down. The same
                        ' name is used for all three disc types.
                        rkPlaybackTestDVD.SetValue("MyMovies", "")
                    End If

                    Dim rkPlaybackTestVCD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlayVCDMovieOnArrival", True)
                    If rkPlaybackTestVCD Is Nothing Then
                        rkPlaybackTestVCD = rkPlaybackTestEventHandlers.CreateSubKey("PlayVCDMovieOnArrival")
                    End If
                    If Not rkPlaybackTestVCD Is Nothing Then
                        rkPlaybackTestVCD.SetValue("MyMovies", "")
                    End If

                    Dim rkPlaybackTestSVCD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlaySVCDMovieOnArrival", True)
                    If rkPlaybackTestSVCD Is Nothing Then
                        rkPlaybackTestSVCD = rkPlaybackTestEventHandlers.CreateSubKey("PlaySVCDMovieOnArrival")
                    End If
                    If Not rkPlaybackTestSVCD Is Nothing Then
                        rkPlaybackTestSVCD.SetValue("MyMovies", "")
                    End If

                End If


                ' And below, the actual handler definition

                Dim rkPlaybackTestActivation As RegistryKey = rkPlaybackTestAutoPlayHandlers.OpenSubKey("Handlers", True)
                If rkPlaybackTestActivation Is Nothing Then
                    rkPlaybackTestActivation = rkPlaybackTestAutoPlayHandlers.CreateSubKey("Handlers")
                End If

                If Not rkPlaybackTestActivation Is Nothing Then
                    Dim rkPlaybackTestAction As RegistryKey = rkPlaybackTestActivation.OpenSubKey("MyMovies", True)
                    If rkPlaybackTestAction Is Nothing Then
                        rkPlaybackTestAction = rkPlaybackTestActivation.CreateSubKey("MyMovies")
                    End If

                    If Not rkPlaybackTestAction Is Nothing Then
                        ' Action holds the localized label shown for the handler, and InvokeMCL
                        ' points at mymovies.mcl in the install folder.
                        rkPlaybackTestAction.SetValue("Action", LocalizationString(10224, ""))
                        rkPlaybackTestAction.SetValue("InvokeMCL", GetInstallPath() & "mymovies.mcl")
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Reverses RegisterPlayback. It removes the three "MyMovies" arrival values and the
    ''' Handlers\MyMovies key, leaving the AutoPlayHandlers, EventHandlers and Handlers keys in
    ''' place. Each step, and the whole routine, swallows its own failures, so a partial or repeated
    ''' unregister completes quietly.
    ''' </summary>
    Public Sub UnregisterPlayback()
        Try

            Dim rkKey As RegistryKey = Registry.LocalMachine

            ' Only the child keys are opened writable, since values and subkeys are deleted there
            ' and nothing is changed on this parent.
            Dim rkMovieAppData As RegistryKey = rkKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")
            If Not rkMovieAppData Is Nothing Then

                Dim rkPlaybackTestAutoPlayHandlers As RegistryKey = rkMovieAppData.OpenSubKey("AutoPlayHandlers", True)
                If Not rkPlaybackTestAutoPlayHandlers Is Nothing Then

                    Dim rkPlaybackTestEventHandlers As RegistryKey = rkPlaybackTestAutoPlayHandlers.OpenSubKey("EventHandlers", True)
                    If Not rkPlaybackTestEventHandlers Is Nothing Then

                        Dim rkPlaybackTestDVD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlayDVDMovieOnArrival", True)
                        If Not rkPlaybackTestDVD Is Nothing Then
                            Try
                                ' DeleteValue throws when the value is absent; that error is
                                ' ignored so the remaining disc types are still processed.
                                rkPlaybackTestDVD.DeleteValue("MyMovies")
                            Catch ex As Exception
                            End Try
                        End If

                        Dim rkPlaybackTestVCD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlayVCDMovieOnArrival", True)
                        If Not rkPlaybackTestVCD Is Nothing Then
                            Try
                                rkPlaybackTestVCD.DeleteValue("MyMovies")
                            Catch ex As Exception
                            End Try
                        End If

                        Dim rkPlaybackTestSVCD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlaySVCDMovieOnArrival", True)
                        If Not rkPlaybackTestSVCD Is Nothing Then
                            Try
                                rkPlaybackTestSVCD.DeleteValue("MyMovies")
                            Catch ex As Exception
                            End Try
                        End If

                    End If


                    ' And below, the actual handler definition

                    Dim rkPlaybackTestActivation As RegistryKey = rkPlaybackTestAutoPlayHandlers.OpenSubKey("Handlers", True)
                    If Not rkPlaybackTestActivation Is Nothing Then

                        Dim rkPlaybackTestAction As RegistryKey = rkPlaybackTestActivation.OpenSubKey("MyMovies", True)
                        If Not rkPlaybackTestAction Is Nothing Then

                            Try
                                ' The open handle to the handler key is closed before the key is
                                ' deleted through its parent. The "MyMoviesCopy" entries from
                                ' RegisterCopy are left untouched.
                                rkPlaybackTestAction.Close()
                                rkPlaybackTestActivation.DeleteSubKey("MyMovies")
                            Catch ex As Exception
                            End Try

                        End If

                    End If

                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "CopyMovieHandler"

    ''' <summary>
    ''' Registers a second DVD-arrival AutoPlay handler, named "MyMoviesCopy", using the same key
    ''' walk as RegisterPlayback. It registers only for DVD arrival, not for VCD or SVCD.
    ''' </summary>
    Public Sub RegisterCopy()

        Dim rkKey As RegistryKey = Registry.LocalMachine

        Dim rkMovieAppData As RegistryKey = rkKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center", True)
        If Not rkMovieAppData Is Nothing Then

            Dim rkPlaybackTestAutoPlayHandlers As RegistryKey = rkMovieAppData.OpenSubKey("AutoPlayHandlers", True)
            If rkPlaybackTestAutoPlayHandlers Is Nothing Then
                rkPlaybackTestAutoPlayHandlers = rkMovieAppData.CreateSubKey("AutoPlayHandlers")
            End If

            If Not rkPlaybackTestAutoPlayHandlers Is Nothing Then
                Dim rkPlaybackTestEventHandlers As RegistryKey = rkPlaybackTestAutoPlayHandlers.OpenSubKey("EventHandlers", True)
                If rkPlaybackTestEventHandlers Is Nothing Then
                    rkPlaybackTestEventHandlers = rkPlaybackTestAutoPlayHandlers.CreateSubKey("EventHandlers")
                End If

                If Not rkPlaybackTestEventHandlers Is Nothing Then

                    Dim rkPlaybackTestDVD As RegistryKey = rkPlaybackTestEventHandlers.OpenSubKey("PlayDVDMovieOnArrival", True)
                    If rkPlaybackTestDVD Is Nothing Then
                        rkPlaybackTestDVD = rkPlaybackTestEventHandlers.CreateSubKey("PlayDVDMovieOnArrival")
                    End If
                    If Not rkPlaybackTestDVD Is Nothing Then
                        ' This uses a distinct value name, so it sits beside the playback
                        ' "MyMovies" value under PlayDVDMovieOnArrival instead of replacing it.
                        rkPlaybackTestDVD.SetValue("MyMoviesCopy", "")
                    End If


                End If


                ' And below, the actual handler definition

                Dim rkPlaybackTestActivation As RegistryKey = rkPlaybackTestAutoPlayHandlers.OpenSubKey("Handlers", True)
                If rkPlaybackTestActivation Is Nothing Then
                    rkPlaybackTestActivation = rkPlaybackTestAutoPlayHandlers.CreateSubKey("Handlers")
                End If

                If Not rkPlaybackTestActivation Is Nothing Then
                    Dim rkPlaybackTestAction As RegistryKey = rkPlaybackTestActivation.OpenSubKey("MyMoviesCopy", True)
                    If rkPlaybackTestAction Is Nothing Then
                        rkPlaybackTestAction = rkPlaybackTestActivation.CreateSubKey("MyMoviesCopy")
                    End If

                    If Not rkPlaybackTestAction Is Nothing Then
                        rkPlaybackTestAction.SetValue("Action", LocalizationString(10401, ""))
                        ' The copy handler carries its own localized label and points InvokeMCL at
                        ' copydvd.mcl in the install folder.
                        rkPlaybackTestAction.SetValue("InvokeMCL", GetInstallPath() & "copydvd.mcl")
                    End If

                End If

            End If

        End If

    End Sub

#End Region

End Class
