Imports System.IO
Imports System.Web
Imports System.Data.OleDb

Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upgrades mymovies.mdb one step at a time. Each block runs when the stored version is at or
    ''' below its threshold, in ascending order, and ends by writing the next version number. So an
    ''' old database passes through every later block, and a run stopped partway resumes at the
    ''' first block that never wrote its version. intVersion is read once and never refreshed, so
    ''' the version written by one block does not skip the blocks after it.
    ''' </summary>
    Private Sub UpgradeDatabase()
        ' objCmd and objDataReader are shared by every block below. Each new query replaces the
        ' previous command object, and each reader has to be closed before objConn can run its
        ' next command, which is why every reader loop ends with an explicit Close.
        Dim objConn As System.Data.OleDb.OleDbConnection
        Dim objCmd As System.Data.OleDb.OleDbCommand
        Dim objDataReader As System.Data.OleDb.OleDbDataReader
        Dim intVersion As Integer
        ' Every connection in this method opens mymovies.mdb in the folder returned by
        ' GetDatabasePath, through the Jet 4.0 OLE DB provider. UpdateTitle uses the same file and
        ' provider through an ADODB connection. The string is built again for each second
        ' connection.
        objConn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        ' objConn stays open for the whole upgrade and is closed by the method's last statement.
        ' The schema changes and the version writes run on it.
        objConn.Open()
        ' The blocks below test intVersion with "=" or "<=". Starting at 0 therefore lets the
        ' first block and every later block run when nothing better can be read.
        intVersion = 0
        Try
            objCmd = objConn.CreateCommand
            ' Only the first row of tblDatabase is read. Every version write below updates all
            ' rows without a WHERE clause, so any rows there are kept at the same version.
            objCmd.CommandText = "SELECT intVersion FROM tblDatabase"
            objDataReader = objCmd.ExecuteReader
            ' Finding no row, or any failure such as tblDatabase not existing, leaves intVersion
            ' at 0, which sends the database through every block starting with the first.
            If objDataReader.Read = True Then intVersion = CInt(objDataReader.GetValue(0))
            ' The reader is closed here so that objConn is free for the CREATE and ALTER
            ' statements of the first block.
            objDataReader.Close()
        Catch ex As Exception
        End Try
        ' Each DDL statement has its own empty Catch, so a column or table that already exists
        ' does not stop the statements after it. Every block below uses the same pattern.
        If intVersion = 0 Then
            Try
                objCmd = objConn.CreateCommand
                ' nvcTagLine is the column UpdateTitle fills from txtTagLine, cut to 255
                ' characters to match the TEXT(255) size set here.
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcTagLine TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                ' COUNTER makes intID an auto-numbered key. UpdateTitle and the version 3 block
                ' both insert a name and then select it again to learn the new intID, because they
                ' take it from this column.
                objCmd.CommandText = "CREATE TABLE tblCertifications (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255))"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                ' intCertification holds the intID of a tblCertifications row. UpdateTitle writes
                ' it from its certification lookup, and the version 3 block fills it for every
                ' existing title.
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN intCertification NUMBER"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcCertificationCause TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                ' tblDatabase is created only in this block. A database that has never passed
                ' through here has no version table, so the SELECT at the top throws and
                ' intVersion stays at 0.
                objCmd.CommandText = "CREATE TABLE tblDatabase (intVersion NUMBER)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                ' This writes version 1, but the local intVersion stays 0, so the blocks for 2 and
                ' up still run in this same call.
                objCmd.CommandText = "INSERT INTO tblDatabase (intVersion) VALUES (1)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        End If
        If intVersion <= 2 Then
            ' MsgBox is modal, so the upgrade waits until the user closes the notice. Me.Focus
            ' then brings the form back in front before the long network loop starts.
            MsgBox(LocalizationString(10081))
            Me.Focus()
            ' Updates go through a second connection because objConn holds an open data reader for
            ' the whole loop below, and an OleDb connection cannot run another command while its
            ' reader is open. Later blocks use the same two-connection pattern.
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            Try
                ' The trailer column is added on objConn before the reader below opens on the same
                ' connection. After that point objConn runs nothing else until the reader is
                ' closed.
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcTrailerUrl TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand
            ' In SQL a NULL nvcUrl fails the "<> ''" test as well, so only titles with a non-empty
            ' stored URL are visited.
            objCmd.CommandText = "SELECT intId, nvcUrl FROM tblTitles WHERE tblTitles.nvcUrl <> ''"
            objDataReader = objCmd.ExecuteReader
            ' The whole row runs inside one Try. A malformed URL, a failed parse or a failed
            ' update skips only this title, and Read moves on to the next one.
            While objDataReader.Read
                Try
                    Dim strUrl As String
                    Dim strTrailerUrl As String
                    ' Column 1 is nvcUrl. The WHERE clause has already excluded NULL, so GetString
                    ' is safe to call here.
                    strUrl = objDataReader.GetString(1)
                    ' A URL with a query string is rebuilt from the number after "?", followed by
                    ' a fixed site prefix and "tt". CInt drops leading zeros, so "?0012345" gives
                    ' 12345. A non-numeric tail makes CInt throw, and the row's Try catches it.
                    If InStr(strUrl, "?") > 0 Then
                        Dim intImdbId As Integer
                        intImdbId = CInt(Mid(strUrl, InStr(strUrl, "?") + 1))
                        strUrl = "http://www.imdb.com/title/tt" & intImdbId
                    End If
                    ' The value is reset for each row, so a trailer found for one title can never
                    ' be written to the next title.
                    strTrailerUrl = ""
                    Dim strReply As String
                    Dim intIndex As Integer
                    Dim intIndex2 As Integer
                    strReply = ""
                    Try
                        ' Trailer links are looked up on the title's "/trailers" page. A failed
                        ' download leaves strReply empty and the title is skipped.
                        strReply = DownloadWebDataString(strUrl & "/trailers", 5, 1000, 0)
                        ' The status text changes only after the download returns without
                        ' throwing. DoEvents lets the form repaint and handle input while this
                        ' loop holds the UI thread.
                        sbpStatus.Text = LocalizationString(10063)
                        Application.DoEvents()
                    Catch ex As Exception
                    End Try
                    If strReply <> "" Then
                        ' Only one form of trailer link is recognised. A page without that marker
                        ' leaves strTrailerUrl empty, and the title is then left untouched below.
                        If InStr(strReply, "http://videodetective.com/home.asp?PublishedID=") > 0 Then
                            Dim intPublishedId As Integer
                            Dim strTempUrl As String
                            ' Cuts the link from the PublishedID marker to the closing quote, then
                            ' keeps the digits between "=" and the first "&" or the end.
                            ' "...PublishedID=1234&x=1" gives 1234.
                            intIndex = InStr(strReply, "http://videodetective.com/home.asp?PublishedID=")
                            intIndex2 = InStr(intIndex, strReply, """")
                            ' Mid copies intIndex2 - intIndex characters, so the link runs up to
                            ' the closing quote but does not include it.
                            strTempUrl = Mid(strReply, intIndex, intIndex2 - intIndex)
                            intIndex = InStr(strTempUrl, "=") + 1
                            If InStr(strTempUrl, "&") <> 0 Then
                                intIndex2 = InStr(strTempUrl, "&")
                            Else
                                ' With no "&", intIndex2 points one past the last character, so
                                ' Mid takes everything after "=". "...PublishedID=77" gives 77.
                                intIndex2 = Len(strTempUrl) + 1
                            End If
                            ' CInt throws when the text between "=" and "&" is not numeric. The
                            ' row's Try catches that, and the title keeps no trailer.
                            intPublishedId = CInt(Mid(strTempUrl, intIndex, intIndex2 - intIndex))
                            Dim sPublishedIdUrl As String
                            ' The numeric id is put into a second request. The body of its reply
                            ' is searched below for the actual trailer address.
                            sPublishedIdUrl = "http://www.videodetective.net/videoad/adredir.asp?publishedid=" & intPublishedId
                            Dim sTempReply As String
                            sTempReply = ""
                            Try
                                sTempReply = DownloadWebDataString(sPublishedIdUrl, 5, 1000, 0)
                            Catch ex As Exception
                            End Try
                            If sTempReply <> "" Then
                                ' The reply is expected to hold a reference element. Skipping the
                                ' 11 characters of "<REF HREF=\"" lands on the first character of
                                ' the address, which then runs to the next quote.
                                If InStr(sTempReply, "<REF HREF=""http://") > 0 Then
                                    intIndex = InStr(sTempReply, "<REF HREF=""http://") + 11
                                    intIndex2 = InStr(intIndex, sTempReply, """")
                                    strTrailerUrl = Mid(sTempReply, intIndex, intIndex2 - intIndex)
                                End If
                            End If
                        End If
                    End If
                    ' Titles with no trailer found are left untouched rather than written with an
                    ' empty value.
                    If strTrailerUrl <> "" Then
                        Dim objCmd2 As System.Data.OleDb.OleDbCommand
                        objCmd2 = objConn2.CreateCommand
                        ' The address goes through SecureSQL, which doubles single quotes and also
                        ' turns any "|" into "/". The title id is read from column 0 of the row
                        ' still open on objConn.
                        objCmd2.CommandText = "UPDATE tblTitles SET nvcTrailerUrl = '" & SecureSQL(strTrailerUrl) & "' WHERE intId = " & objDataReader.GetInt32(0)
                        objCmd2.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                End Try
            End While
            ' Both the reader and the second connection are closed before the version is written,
            ' so objConn is free for its UPDATE.
            objDataReader.Close()
            objConn2.Close()
            objCmd = objConn.CreateCommand
            ' This is outside any Try. If it fails, the exception leaves the method, the version
            ' stays below 3, and this block runs again on the next start.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 3"
            objCmd.ExecuteNonQuery()
            ' This completion notice appears only when the version 3 write above succeeded.
            MsgBox(LocalizationString(10082))
            Me.Focus()
        End If
        If intVersion <= 3 Then
            Dim objDataReader2 As System.Data.OleDb.OleDbDataReader
            Dim sURL As String
            Dim sCertification As String
            Dim sCertificationCause As String
            Dim intCertification As Integer
            Dim intTitleId As Integer
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            MsgBox(LocalizationString(10083))
            Me.Focus()
            ' Unlike the trailer block, every title is read here, including titles without a URL,
            ' because each title has to end up with a certification row.
            objCmd = objConn.CreateCommand
            objCmd.CommandText = "SELECT intId, nvcLocalTitle, nvcUrl, intCertification FROM tblTitles"
            objDataReader = objCmd.ExecuteReader
            ' The second connection is opened after the reader. The certification lookups, inserts
            ' and title updates below run on it while objDataReader holds objConn.
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            Dim strLocalTitle2 As String
            Dim intCertificationId As Integer
            While objDataReader.Read
                intTitleId = objDataReader.GetInt32(0)
                sURL = ""
                ' nvcLocalTitle is read without an IsDBNull check. Columns 2 and 3 are checked, so
                ' this loop expects every title to have a local title.
                strLocalTitle2 = objDataReader.GetString(1)
                intCertificationId = 0
                If Not objDataReader.IsDBNull(3) Then
                    intCertificationId = CInt(objDataReader.GetValue(3))
                Else
                    intCertificationId = 0
                End If
                ' A NULL URL becomes an empty string, which sends the title straight to the
                ' "Unrated" default below without any download.
                If Not objDataReader.IsDBNull(2) Then
                    sURL = objDataReader.GetString(2)
                Else
                    sURL = ""
                End If
                ' Every title gets a certification, including titles without a URL, which end up
                ' as "Unrated" with an empty cause.
                sCertification = "Unrated"
                sCertificationCause = ""
                If sURL <> "" Then
                    ' %1 in the localized status text is replaced with the title, so the user sees
                    ' which movie is being fetched.
                    sbpStatus.Text = Replace(LocalizationString(10084), "%1", strLocalTitle2)
                    Application.DoEvents()
                    Dim sTempReply As String
                    sTempReply = ""
                    Try
                        ' This block downloads the title page itself, not a subpage. A failed
                        ' download leaves sTempReply empty and keeps "Unrated".
                        sTempReply = DownloadWebDataString(sURL, 5, 1000, 0)
                        sbpStatus.Text = Replace(LocalizationString(10085), "%1", strLocalTitle2)
                        Application.DoEvents()
                    Catch ex As Exception
                    End Try
                    If sTempReply <> "" Then
                        If InStr(sTempReply, "/mpaa") > 0 Then
                            ' The "Rated " text counts only when it appears after the marker. A
                            ' "Rated " earlier on the page is ignored.
                            If InStr(InStr(sTempReply, "/mpaa"), sTempReply, "Rated ") > 0 Then
                                Dim intIndex As Integer
                                Dim intIndex2 As Integer
                                ' The cause text runs from just past the "</b>" after the "/mpaa"
                                ' marker (its 4 characters plus one separator) to the next "<br>".
                                ' The rating is the word after "Rated ", so "Rated PG-13 for
                                ' violence" gives "PG-13".
                                intIndex = InStr(InStr(sTempReply, "/mpaa"), sTempReply, "</b>") + 5
                                intIndex2 = InStr(intIndex, sTempReply, "<br>")
                                sCertificationCause = Mid(sTempReply, intIndex, intIndex2 - intIndex)
                                If sCertificationCause <> "" Then
                                    intIndex = InStr(sCertificationCause, "Rated") + 6
                                    intIndex2 = InStr(intIndex, sCertificationCause, " ")
                                    sCertification = Mid(sCertificationCause, intIndex, intIndex2 - intIndex)
                                End If
                            End If
                        End If
                        ' Only the five MPAA codes are accepted. Otherwise the first USA
                        ' certificate link is used: skip the 21 characters of the marker plus one
                        ' separator, then read up to the next "&". Anything still outside the five
                        ' codes becomes "Unrated".
                        If sCertification <> "G" And sCertification <> "PG" And sCertification <> "PG-13" And sCertification <> "R" And sCertification <> "NC-17" Then
                            If InStr(sTempReply, "List?certificates=USA") > 0 Then
                                Dim intIndex As Integer
                                Dim intIndex2 As Integer
                                intIndex = InStr(sTempReply, "List?certificates=USA") + 22
                                intIndex2 = InStr(intIndex, sTempReply, "&")
                                sCertification = Mid(sTempReply, intIndex, intIndex2 - intIndex)
                            End If
                        End If
                        If sCertification <> "G" And sCertification <> "PG" And sCertification <> "PG-13" And sCertification <> "R" And sCertification <> "NC-17" Then
                            sCertification = "Unrated"
                        End If
                    End If
                    ' The status text is cleared after each title that had a URL, whether or not a
                    ' certification was found.
                    sbpStatus.Text = ""
                    Application.DoEvents()
                End If
                Dim objCmd2 As System.Data.OleDb.OleDbCommand
                ' A new command is created on objConn2 for each title, so the parameter attached
                ' in the previous iteration does not carry over.
                objCmd2 = objConn2.CreateCommand
                ' Looks up the certification by name and inserts it if missing. The @Name
                ' parameter stays attached to objCmd2 for the INSERT and the second SELECT. It is
                ' cleared only before the UPDATE, whose text is built by concatenation.
                objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = ?"
                objCmd2.Parameters.AddWithValue("@Name", sCertification)
                objDataReader2 = objCmd2.ExecuteReader
                ' A name not yet in the table, such as a first "Unrated", is inserted here. After
                ' that the lookup finds it for every later title with the same name.
                If objDataReader2.Read = False Then
                    objDataReader2.Close()
                    objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES (?)"
                    ' OleDb binds parameters by position to each "?" marker. The single @Name
                    ' parameter added for the SELECT therefore serves the INSERT and the repeated
                    ' SELECT without being added again.
                    objCmd2.ExecuteNonQuery()
                    objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = ?"
                    objDataReader2 = objCmd2.ExecuteReader
                    If objDataReader2.Read = True Then
                        ' COUNTER values are 32-bit integers, so GetInt32 reads the new key
                        ' directly.
                        intCertification = objDataReader2.GetInt32(0)
                    Else
                        ' 0 is stored when the inserted row cannot be read back.
                        intCertification = 0
                    End If
                Else
                    intCertification = objDataReader2.GetInt32(0)
                End If
                objDataReader2.Close()
                objCmd2.Parameters.Clear()
                ' The cause passes through SecureSQL, so a cause such as "for Smith's language" is
                ' stored with its apostrophe doubled inside the literal. The id is concatenated as
                ' a number.
                objCmd2.CommandText = "UPDATE tblTitles SET intCertification = " & intCertification & _
                                        ", nvcCertificationCause = '" & SecureSQL(sCertificationCause) & _
                                        "' WHERE intId = " & intTitleId
                objCmd2.ExecuteNonQuery()
            End While
            ' The title reader closes before objConn writes version 4. objConn2 stays open until
            ' that write has run.
            objDataReader.Close()
            objCmd = objConn.CreateCommand
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 4"
            objCmd.ExecuteNonQuery()
            objConn2.Close()
            MsgBox(LocalizationString(10086))
            Me.Focus()
        End If
        If intVersion <= 4 Then
            MsgBox(LocalizationString(10145))
            Me.Focus()
            Try
                objCmd = objConn.CreateCommand
                ' nvcCharacter holds the role name. The cast loop below fills it only for
                ' title–actor links that already exist.
                objCmd.CommandText = "ALTER TABLE tblTitleActor ADD COLUMN nvcCharacter TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand
            ' Titles are read in local-title order. This sets the order in which status messages
            ' appear, and each title's page is fetched once.
            objCmd.CommandText = "SELECT intId, nvcLocalTitle, nvcUrl FROM tblTitles ORDER BY nvcLocalTitle"
            objDataReader = objCmd.ExecuteReader
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            Dim strLocalTitle2 As String
            Dim strUrl As String
            Dim intTitleId As Integer
            While objDataReader.Read
                intTitleId = objDataReader.GetInt32(0)
                strLocalTitle2 = objDataReader.GetString(1)
                strUrl = ""
                If Not objDataReader.IsDBNull(2) Then
                    strUrl = objDataReader.GetString(2)
                Else
                    strUrl = ""
                End If
                ' Titles without a stored URL are skipped entirely. Their actor links keep an
                ' empty nvcCharacter.
                If strUrl <> "" Then
                    sbpStatus.Text = Replace(LocalizationString(10146), "%1", strLocalTitle2)
                    Application.DoEvents()
                    Dim strReply As String
                    strReply = ""
                    Try
                        ' The cast is parsed from the same title page that the version 3 block
                        ' used, downloaded again here with the same retry arguments.
                        strReply = DownloadWebDataString(strUrl, 5, 1000, 0)
                    Catch ex As Exception
                    End Try
                    If strReply <> "" Then
                        Dim intPosition As Integer
                        ' intCount and bFoundEnd are declared inside the reply branch, so each
                        ' title starts with a count of 0 and the loop not yet ended.
                        Dim intCount As Integer = 0
                        Dim bFoundEnd As Boolean = False
                        ' The cast list starts at the first of these headings found, tried in this
                        ' order; with none of them the loop is skipped. LCase keeps the length, so
                        ' a position found in the lowered copy is also valid in strReply.
                        If InStr(LCase(strReply), "cast overview") > 0 Then
                            intPosition = InStr(LCase(strReply), "cast overview")
                        Else
                            If InStr(LCase(strReply), "credited cast") > 0 Then
                                intPosition = InStr(LCase(strReply), "credited cast")
                            Else
                                If InStr(LCase(strReply), "cast:") > 0 Then
                                    intPosition = InStr(LCase(strReply), "cast:")
                                Else
                                    bFoundEnd = True
                                End If
                            End If
                        End If
                        ' Reads at most 100 matched roles per title. intCount grows only when the
                        ' name matches an actor already linked to this title.
                        Do While bFoundEnd = False And intCount < 100
                            Dim intIndex As Integer
                            Dim intIndex2 As Integer
                            ' The actor name is the text between the ">" that closes the next <a
                            ' href= tag and the following "<", passed through StripeString.
                            intIndex = InStr(InStr(intPosition, strReply, "<a href=") + 1, strReply, ">") + 1
                            If intIndex > 0 Then
                                intIndex2 = InStr(intIndex, strReply, "<")
                            Else
                                intIndex2 = 0
                            End If
                            If intIndex > 0 Then
                                Dim strName As String
                                ' The name is the text between the ">" found above and the next
                                ' "<". For "<a href=\"x\">Jane Doe</a>" this gives "Jane Doe"
                                ' before StripeString is applied.
                                strName = Mid(strReply, intIndex, intIndex2 - intIndex)
                                strName = StripeString(strName)
                                ' Adding 9 skips the characters <a href=" that open the link.
                                intIndex = InStr(intPosition, strReply, "<a href=") + 9
                                If intIndex > 0 Then
                                    intIndex2 = InStr(intIndex, strReply, ">") - 2
                                Else
                                    intIndex2 = 0
                                End If
                                If intIndex > 0 Then
                                    ' A "(more)" link marks the end of the cast list.
                                    If strName <> "(more)" Then
                                        ' The role follows the "...." separator, in the next <td
                                        ' valign="top"> cell. Adding 17 skips that tag, and the
                                        ' role runs to "</td>".
                                        intIndex = InStr(intIndex, strReply, "....")
                                        If intIndex > 0 Then
                                            intIndex = InStr(intIndex, strReply, "<td valign=""top"">") + 17
                                        End If
                                        If intIndex > 0 Then
                                            intIndex2 = InStr(intIndex, strReply, "</td>")
                                        Else
                                            intIndex2 = 0
                                        End If
                                        If intIndex > 0 Then
                                            Dim strCharacter As String
                                            ' The role is the raw cell text between the tag and
                                            ' "</td>". Any markup inside the cell is stored as it
                                            ' is, apart from the quote doubling done by SecureSQL.
                                            strCharacter = Mid(strReply, intIndex, intIndex2 - intIndex)
                                            Dim objCmd2 As System.Data.OleDb.OleDbCommand
                                            Dim objDataReader2 As System.Data.OleDb.OleDbDataReader
                                            objCmd2 = objConn2.CreateCommand
                                            ' Only existing title–actor links get a role. An
                                            ' unmatched name is skipped and no row is inserted.
                                            objCmd2.CommandText = "SELECT tblTitleActor.intID FROM tblTitleActor, tblTitles, tblActors WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId = " & intTitleId & " AND tblActors.nvcName = '" & SecureSQL(strName) & "'"
                                            ' Read takes only the first matching link. If the same
                                            ' actor name is linked to the title twice, only the
                                            ' first row gets the role.
                                            objDataReader2 = objCmd2.ExecuteReader
                                            If objDataReader2.Read = True Then
                                                Dim intConnectionId As Integer
                                                intConnectionId = objDataReader2.GetInt32(0)
                                                ' The reader is closed before the UPDATE because
                                                ' objConn2 cannot run another command while a reader
                                                ' on it is open. The Else branch closes it for the
                                                ' same reason.
                                                objDataReader2.Close()
                                                objCmd2.CommandText = "UPDATE tblTitleActor SET nvcCharacter = '" & SecureSQL(strCharacter) & "' WHERE intId = " & intConnectionId
                                                objCmd2.ExecuteNonQuery()
                                                ' Only successful matches count toward the limit of
                                                ' 100. Unmatched names keep the loop going until the
                                                ' list ends.
                                                intCount = intCount + 1
                                            Else
                                                objDataReader2.Close()
                                            End If
                                        Else
                                            bFoundEnd = True
                                        End If
                                    Else
                                        bFoundEnd = True
                                    End If
                                End If
                            End If
                            ' The next search starts where this entry ended.
                            intPosition = intIndex2
                        Loop
                    End If
                End If
            End While
            ' The title reader closes before the DDL below, because those statements run on
            ' objConn.
            objDataReader.Close()
            ' tblLoaners and intLenter are added again in the version 7 block. The empty Catch
            ' makes whichever attempt comes second harmless once they exist.
            Try
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "CREATE TABLE tblLoaners (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255))"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN intLenter NUMBER"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand
            ' Version 5 is written on objConn. The second connection closes only after that write.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 5"
            objCmd.ExecuteNonQuery()
            objConn2.Close()
            MsgBox(LocalizationString(10147))
            Me.Focus()
        End If
        If intVersion <= 5 Then
            MsgBox(LocalizationString(10148))
            Me.Focus()
            Try
                objCmd = objConn.CreateCommand
                ' MEMO holds text longer than the 255-character TEXT columns, which the
                ' biographies fetched below can need.
                objCmd.CommandText = "ALTER TABLE tblDirectors ADD COLUMN ntxBiography MEMO"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblActors ADD COLUMN ntxBiography MEMO"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand
            ' Directors are read in name order together with their stored URL. Their biographies
            ' are fetched one at a time.
            objCmd.CommandText = "SELECT intId, nvcName, nvcUrl FROM tblDirectors ORDER BY nvcName"
            objDataReader = objCmd.ExecuteReader
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            ' Biography updates go through this connection while the director reader holds
            ' objConn.
            objConn2.Open()
            Dim strName As String
            Dim strUrl As String
            Dim intDirectorId As Integer
            Dim strReply As String
            Dim strBiography As String
            While objDataReader.Read
                intDirectorId = objDataReader.GetInt32(0)
                ' nvcName is read without a null check, so every director row is expected to have
                ' a name.
                strName = objDataReader.GetString(1)
                strUrl = ""
                If Not objDataReader.IsDBNull(2) Then
                    strUrl = objDataReader.GetString(2)
                Else
                    strUrl = ""
                End If
                If strUrl <> "" Then
                    sbpStatus.Text = Replace(LocalizationString(10141), "%1", strName)
                    Application.DoEvents()
                    strReply = ""
                    Try
                        ' Biographies come from the "/bio" page under the person's URL.
                        strReply = DownloadWebDataString(strUrl & "/bio", 5, 1000, 0)
                    Catch ex As Exception
                    End Try
                    If strReply <> "" Then
                        Dim intIndexStart As Integer
                        Dim intIndexEnd As Integer
                        intIndexStart = 0
                        intIndexEnd = 0
                        ' strBiography is reset for each downloaded page. A page without the
                        ' biography section therefore writes an empty string, never the previous
                        ' director's text.
                        strBiography = ""
                        ' The text runs from the first <p class="biopar"> after "Mini biography"
                        ' (its 18 characters skipped) up to the next "<hr". Further paragraph tags
                        ' are removed, each "</p>" becomes a line break, HTML entities are
                        ' decoded, and the ends are trimmed.
                        If InStr(strReply, "Mini biography") <> 0 Then
                            If InStr(InStr(strReply, "Mini biography"), strReply, "<p class=""biopar"">") <> 0 Then
                                intIndexStart = InStr(InStr(strReply, "Mini biography"), strReply, "<p class=""biopar"">") + 18
                                If intIndexStart > 0 Then
                                    intIndexEnd = InStr(intIndexStart, strReply, "<hr")
                                Else
                                    intIndexEnd = 0
                                End If
                                If intIndexStart > 0 Then
                                    ' If the text starts at position 120 and "<hr" is at 480, Mid
                                    ' copies 360 characters. The Replace calls then remove
                                    ' paragraph tags and turn paragraph ends into line breaks.
                                    strBiography = Mid(strReply, intIndexStart, intIndexEnd - intIndexStart)
                                    strBiography = Replace(strBiography, "<p class=""biopar"">", "")
                                    strBiography = Replace(strBiography, "</p>", vbCrLf)
                                    ' HtmlDecode turns entities back into characters, so "&amp;"
                                    ' becomes "&" and "&#39;" becomes an apostrophe. SecureSQL
                                    ' then doubles that apostrophe in the literal.
                                    strBiography = HttpUtility.HtmlDecode(strBiography)
                                    strBiography = Trim(strBiography)
                                End If
                            End If
                        End If
                        ' Every page that downloaded is written back, so a page without the
                        ' biography section stores an empty biography.
                        Dim objCmd2 As System.Data.OleDb.OleDbCommand
                        objCmd2 = objConn2.CreateCommand()
                        ' The biography is written on objConn2 while the director reader is still
                        ' open on objConn.
                        objCmd2.CommandText = "UPDATE tblDirectors SET ntxBiography = '" & SecureSQL(strBiography) & "' WHERE intId = " & intDirectorId
                        objCmd2.ExecuteNonQuery()
                    End If
                End If
            End While
            ' The director reader has to close before objConn can run the actor SELECT.
            objDataReader.Close()
            objCmd = objConn.CreateCommand
            objCmd.CommandText = "SELECT intId, nvcName, nvcUrl FROM tblActors ORDER BY nvcName"
            objDataReader = objCmd.ExecuteReader
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            Dim intActorId As Integer
            Dim strActorName As String
            Dim strActorUrl As String
            ' The actor pass repeats the director pass step for step. The only difference is that
            ' the text goes to tblActors.ntxBiography.
            While objDataReader.Read
                intActorId = objDataReader.GetInt32(0)
                strActorName = objDataReader.GetString(1)
                strActorUrl = ""
                If Not objDataReader.IsDBNull(2) Then
                    strActorUrl = objDataReader.GetString(2)
                Else
                    strActorUrl = ""
                End If
                If strActorUrl <> "" Then
                    sbpStatus.Text = Replace(LocalizationString(10143), "%1", strActorName)
                    Application.DoEvents()
                    Dim strActorReply As String
                    strActorReply = ""
                    Try
                        strActorReply = DownloadWebDataString(strActorUrl & "/bio", 5, 1000, 0)
                    Catch ex As Exception
                    End Try
                    If strActorReply <> "" Then
                        Dim intIndexStart As Integer
                        Dim intIndexEnd As Integer
                        Dim strBio As String
                        intIndexStart = 0
                        intIndexEnd = 0
                        ' strBio is reset per actor, so an actor page without the section stores
                        ' an empty biography.
                        strBio = ""
                        If InStr(strActorReply, "Mini biography") <> 0 Then
                            If InStr(InStr(strActorReply, "Mini biography"), strActorReply, "<p class=""biopar"">") <> 0 Then
                                intIndexStart = InStr(InStr(strActorReply, "Mini biography"), strActorReply, "<p class=""biopar"">") + 18
                                If intIndexStart > 0 Then
                                    intIndexEnd = InStr(intIndexStart, strActorReply, "<hr")
                                Else
                                    intIndexEnd = 0
                                End If
                                If intIndexStart > 0 Then
                                    strBio = Mid(strActorReply, intIndexStart, intIndexEnd - intIndexStart)
                                    strBio = Replace(strBio, "<p class=""biopar"">", "")
                                    strBio = Replace(strBio, "</p>", vbCrLf)
                                    strBio = HttpUtility.HtmlDecode(strBio)
                                    strBio = Trim(strBio)
                                End If
                            End If
                        End If
                        Dim objCmd2 As System.Data.OleDb.OleDbCommand
                        objCmd2 = objConn2.CreateCommand()
                        ' Every actor page that downloaded causes one UPDATE, even when the parsed
                        ' biography is empty.
                        objCmd2.CommandText = "UPDATE tblActors SET ntxBiography = '" & SecureSQL(strBio) & "' WHERE intId = " & intActorId
                        objCmd2.ExecuteNonQuery()
                    End If
                End If
            End While
            objDataReader.Close()
            objCmd = objConn.CreateCommand
            ' Version 6 is written only after both biography passes have finished without an
            ' unhandled exception.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 6"
            objCmd.ExecuteNonQuery()
            ' The last actor's status text is cleared before the completion notice appears.
            sbpStatus.Text = ""
            MsgBox(LocalizationString(10149))
            Me.Focus()
        End If
        If intVersion <= 6 Then
            MsgBox(LocalizationString(10445))
            ' New files go to NewCovers first. Covers is swapped out only after every title has
            ' been processed.
            If Directory.Exists(GetDatabasePath() & "NewCovers") = False Then Directory.CreateDirectory(GetDatabasePath() & "NewCovers")
            ' The preview is cleared so that picCover holds no earlier image when the loop starts
            ' using it as a working surface.
            picCover.Image = Nothing
            Dim objCmd2 As System.Data.OleDb.OleDbCommand
            objCmd = objConn.CreateCommand
            ' Titles are read in id order. The cover path in column 2 decides what happens to each
            ' title.
            objCmd.CommandText = "SELECT intId, nvcLocalTitle, nvcCover, intCoverWidth, intCoverHeight FROM tblTitles ORDER BY intId"
            objDataReader = objCmd.ExecuteReader
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            Dim sDefaultPic As String
            Dim sThumbList As String
            Dim sOnLoan As String
            Dim sOut As String
            Dim sTitle As String
            Dim strCoverUrl As String
            Dim intTitleId As Integer
            While objDataReader.Read
                sDefaultPic = ""
                sThumbList = ""
                sOnLoan = ""
                sOut = ""
                intTitleId = objDataReader.GetInt32(0)
                ' nvcLocalTitle is read into sTitle for each row, without a null check.
                sTitle = objDataReader.GetString(1)
                strCoverUrl = ""
                If Not objDataReader.IsDBNull(2) Then
                    strCoverUrl = objDataReader.GetString(2)
                End If
                ' A cover path that no longer exists on disk is cleared in the database instead of
                ' being kept. A cover already converted by an earlier run that stopped partway is a
                ' bare GUID with its files in NewCovers, and stays.
                If strCoverUrl <> "" And Not File.Exists(GetDatabasePath() & "NewCovers\" & strCoverUrl & ".jpg") Then
                    ' At this stage nvcCover is expected to hold a full file path, which
                    ' File.Exists checks directly, unlike the bare names used after the
                    ' conversion.
                    If File.Exists(strCoverUrl) = True Then
                        Dim pic As Image
                        pic = Image.FromFile(strCoverUrl)
                        Dim intImageWidth As Integer
                        Dim intImageHeight As Integer
                        Dim intThumbWidth As Integer
                        Dim intThumbHeight As Integer
                        Dim newImage As Bitmap
                        Dim thumbnail As Graphics
                        Dim thumbnailLoanOut As Bitmap
                        Dim thumbnailLoanOnline As Bitmap
                        Dim thumbnailLoanOutGraphics As System.Drawing.Graphics
                        Dim thumbnailLoanOnlineGraphics As System.Drawing.Graphics
                        Dim sGuid As String
                        ' Each cover gets a fresh GUID and four JPEG files: "<guid>.jpg" at full
                        ' size, plus "tmb", "onl" and "out" prefixed thumbnails. nvcCover stores
                        ' only the bare GUID.
                        sGuid = Guid.NewGuid.ToString
                        ' New cover
                        picCover.Image = pic
                        sDefaultPic = sGuid & ".jpg"
                        sThumbList = "tmb" & sGuid & ".jpg"
                        sOnLoan = "onl" & sGuid & ".jpg"
                        sOut = "out" & sGuid & ".jpg"
                        ' The full-size copy is always written as JPEG, whatever format the source
                        ' file had.
                        picCover.Image.Save(GetDatabasePath() & "NewCovers/" & sDefaultPic, Drawing.Imaging.ImageFormat.Jpeg)
                        intImageWidth = picCover.Image.Width
                        intImageHeight = picCover.Image.Height
                        intThumbWidth = 1
                        intThumbHeight = 1
                        ' Fits the cover inside 100 x 140 while keeping its aspect ratio. A 600 x
                        ' 400 image is wider than that box, so it becomes 100 x 67. A 500 x 700
                        ' image gives equal ratios, takes the else branch, and becomes 100 x 140.
                        If intImageWidth / 100 > intImageHeight / 140 Then
                            intThumbWidth = 100
                            intThumbHeight = CInt(intImageHeight * (100 / intImageWidth))
                        Else
                            intThumbWidth = CInt(intImageWidth * (140 / intImageHeight))
                            intThumbHeight = 140
                        End If
                        ' Default thumnail
                        newImage = New Bitmap(picCover.Image, intThumbWidth, intThumbHeight)
                        thumbnail = Graphics.FromImage(newImage)
                        thumbnail.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        thumbnail.DrawImage(picCover.Image, 0, 0, intThumbWidth, intThumbHeight)
                        newImage.Save(GetDatabasePath() & "NewCovers/" & sThumbList, Drawing.Imaging.ImageFormat.Jpeg)
                        ' The Graphics and Bitmap objects are disposed after each variant, so only
                        ' one thumbnail's GDI+ resources are held at a time.
                        thumbnail.Dispose()
                        newImage.Dispose()
                        ' Online thumbnail
                        thumbnailLoanOnline = New Bitmap(picCover.Image, intThumbWidth, intThumbHeight)
                        thumbnailLoanOnlineGraphics = Graphics.FromImage(thumbnailLoanOnline)
                        thumbnailLoanOnlineGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        thumbnailLoanOnlineGraphics.DrawImage(picCover.Image, 0, 0, intThumbWidth, intThumbHeight)
                        ' The online and out variants overlay a 56 x 56 badge from the install
                        ' Images folder in the top-right corner, at x = width - 56.
                        Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png")
                            ' For a 100-pixel-wide thumbnail the badge starts at x = 44. On a
                            ' 67-pixel-wide portrait thumbnail it starts at x = 11.
                            thumbnailLoanOnlineGraphics.DrawImage(imgBadge, intThumbWidth - 56, 0, 56, 56)
                        End Using
                        thumbnailLoanOnline.Save(GetDatabasePath() & "NewCovers/" & sOnLoan, Drawing.Imaging.ImageFormat.Jpeg)
                        thumbnailLoanOnlineGraphics.Dispose()
                        thumbnailLoanOnline.Dispose()
                        ' Out thumbnail
                        thumbnailLoanOut = New Bitmap(picCover.Image, intThumbWidth, intThumbHeight)
                        thumbnailLoanOutGraphics = Graphics.FromImage(thumbnailLoanOut)
                        thumbnailLoanOutGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        thumbnailLoanOutGraphics.DrawImage(picCover.Image, 0, 0, intThumbWidth, intThumbHeight)
                        Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png")
                            thumbnailLoanOutGraphics.DrawImage(imgBadge, intThumbWidth - 56, 0, 56, 56)
                        End Using
                        thumbnailLoanOut.Save(GetDatabasePath() & "NewCovers/" & sOut, Drawing.Imaging.ImageFormat.Jpeg)
                        thumbnailLoanOutGraphics.Dispose()
                        thumbnailLoanOut.Dispose()
                        objCmd2 = objConn2.CreateCommand
                        ' UpdateTitle later writes nvcCover by removing the folder prefix and a
                        ' 4-character extension from a chosen file name. This produces the same
                        ' bare form stored here.
                        objCmd2.CommandText = "UPDATE tblTitles SET nvcCover = '" & SecureSQL(sGuid) & "' WHERE intId = " & intTitleId
                        objCmd2.ExecuteNonQuery()
                        ' Image.FromFile keeps the source file locked until the image is disposed.
                        ' The old Covers folder is deleted below, so this dispose has to happen
                        ' first.
                        pic.Dispose()
                    Else
                        Dim objCmd3 As System.Data.OleDb.OleDbCommand
                        objCmd3 = objConn2.CreateCommand
                        objCmd3.CommandText = "UPDATE tblTitles SET nvcCover = '' WHERE intId = " & intTitleId
                        objCmd3.ExecuteNonQuery()
                    End If
                End If
            End While
            ' Clears the last cover from the picture box before its folder is deleted.
            picCover.Image = Nothing
            ' Move files
            Dim sFile As String
            ' Every file in Covers is deleted, including files no title references, and NewCovers
            ' takes its place. Directory.Delete needs the folder empty. This runs after the loop
            ' so that every regenerated file exists before the originals go.
            For Each sFile In Directory.GetFiles(GetDatabasePath() & "Covers")
                File.Delete(sFile)
            Next sFile
            Directory.Delete(GetDatabasePath() & "Covers")
            ' Directory.Move renames NewCovers to Covers. The regenerated files therefore end up
            ' in the folder whose path UpdateTitle strips from a chosen cover file.
            Directory.Move(GetDatabasePath() & "NewCovers", GetDatabasePath() & "Covers")
            ' The reader stays open through the folder swap and closes just before version 7 is
            ' written on objConn.
            objDataReader.Close()
            objCmd = objConn.CreateCommand
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 7"
            objCmd.ExecuteNonQuery()
            ' This completion notice appears only after the file swap and the version write both
            ' succeeded.
            MsgBox(LocalizationString(10446))
        End If
        If intVersion <= 7 Then
            Try
                objCmd = objConn.CreateCommand
                ' The import columns are created empty. Nothing in this method fills them.
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcImportId TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcImportGuid TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcImportGuid TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "CREATE TABLE tblLoaners (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255))"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN intLenter NUMBER"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand()
                ' intAmountReached is added to the version table itself. The version write below
                ' sets it together with the version.
                objCmd.CommandText = "ALTER TABLE tblDatabase ADD COLUMN intAmountReached NUMBER"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand
            ' intAmountReached starts at 0 for every existing database.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 8, intAmountReached = 0"
            objCmd.ExecuteNonQuery()
        End If
        If intVersion <= 8 Then
            Try
                objCmd = objConn.CreateCommand()
                ' intSort gives certifications an explicit order, which the updates below set by
                ' name.
                objCmd.CommandText = "ALTER TABLE tblCertifications ADD COLUMN intSort NUMBER"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            ' The sort order G 1, PG 2, PG-13 3, Unrated 4, R 5, NC-17 6 places Unrated between
            ' PG-13 and R. All six updates share one Try, so one failure skips the rest. Rows that
            ' do not exist yet are simply not updated; the next block makes up for that.
            Try
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 1 WHERE nvcName = 'G'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 2 WHERE nvcName = 'PG'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 3 WHERE nvcName = 'PG-13'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 4 WHERE nvcName = 'Unrated'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 5 WHERE nvcName = 'R'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 6 WHERE nvcName = 'NC-17'"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand()
            ' Version 9 is written even if the shared Try above stopped partway. The next block
            ' sets every sort value again anyway.
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 9"
            objCmd.ExecuteNonQuery()
        End If
        ' Makes sure all six certification rows exist, then sets their sort order again so every
        ' one of them gets an intSort.
        If intVersion <= 9 Then
            ' G
            Dim objCmd2 As System.Data.OleDb.OleDbCommand
            Dim objDataReader2 As System.Data.OleDb.OleDbDataReader
            objCmd2 = objConn.CreateCommand
            ' Each code is checked with its own literal SELECT and inserted only if absent.
            ' Running this on a database that already has all six rows inserts nothing.
            objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = 'G'"
            objDataReader2 = objCmd2.ExecuteReader
            If objDataReader2.Read = True Then
                ' The reader is closed in both branches before the next command runs on objConn,
                ' which this block uses for the reads as well as the writes.
                objDataReader2.Close()
            Else
                objDataReader2.Close()
                objCmd2 = objConn.CreateCommand
                objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('G')"
                objCmd2.ExecuteNonQuery()
            End If
            ' PG
            objCmd2 = objConn.CreateCommand
            objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = 'PG'"
            objDataReader2 = objCmd2.ExecuteReader
            If objDataReader2.Read = True Then
                objDataReader2.Close()
            Else
                objDataReader2.Close()
                objCmd2 = objConn.CreateCommand
                objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('PG')"
                objCmd2.ExecuteNonQuery()
            End If
            ' PG-13
            objCmd2 = objConn.CreateCommand
            objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = 'PG-13'"
            objDataReader2 = objCmd2.ExecuteReader
            If objDataReader2.Read = True Then
                objDataReader2.Close()
            Else
                objDataReader2.Close()
                objCmd2 = objConn.CreateCommand
                objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('PG-13')"
                objCmd2.ExecuteNonQuery()
            End If
            ' Unrated
            objCmd2 = objConn.CreateCommand
            objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = 'Unrated'"
            objDataReader2 = objCmd2.ExecuteReader
            If objDataReader2.Read = True Then
                objDataReader2.Close()
            Else
                objDataReader2.Close()
                objCmd2 = objConn.CreateCommand
                objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('Unrated')"
                objCmd2.ExecuteNonQuery()
            End If
            ' R
            objCmd2 = objConn.CreateCommand
            objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = 'R'"
            objDataReader2 = objCmd2.ExecuteReader
            If objDataReader2.Read = True Then
                objDataReader2.Close()
            Else
                objDataReader2.Close()
                objCmd2 = objConn.CreateCommand
                objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('R')"
                objCmd2.ExecuteNonQuery()
            End If
            ' NC-17
            objCmd2 = objConn.CreateCommand
            objCmd2.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = 'NC-17'"
            objDataReader2 = objCmd2.ExecuteReader
            If objDataReader2.Read = True Then
                objDataReader2.Close()
            Else
                objDataReader2.Close()
                objCmd2 = objConn.CreateCommand
                objCmd2.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('NC-17')"
                objCmd2.ExecuteNonQuery()
            End If
            ' This second pass runs once all six rows exist, so each one receives its intSort
            ' value from 1 to 6.
            Try
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 1 WHERE nvcName = 'G'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 2 WHERE nvcName = 'PG'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 3 WHERE nvcName = 'PG-13'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 4 WHERE nvcName = 'Unrated'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 5 WHERE nvcName = 'R'"
                objCmd.ExecuteNonQuery()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "UPDATE tblCertifications SET intSort = 6 WHERE nvcName = 'NC-17'"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 10"
            ' Version 10 is written regardless of whether the sort updates in the Try succeeded.
            objCmd.ExecuteNonQuery()
        End If
        If intVersion <= 10 Then
            MsgBox(LocalizationString(10447))
            Try
                objCmd = objConn.CreateCommand()
                ' Each link row pairs a title id with a genre id. UpdateTitle deletes and
                ' re-inserts these rows for an edited title.
                objCmd.CommandText = "CREATE TABLE tblTitleGenre (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, intTitle NUMBER, intGenre NUMBER)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Dim objCmd2 As System.Data.OleDb.OleDbCommand
            objCmd = objConn.CreateCommand
            ' Copies each title's single intGenre into the new link table, one row per title. This
            ' has to run before the version 15 block drops tblTitles.intGenre.
            objCmd.CommandText = "SELECT intId, intGenre FROM tblTitles ORDER BY intId"
            objDataReader = objCmd.ExecuteReader
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            Dim intTitleId As Integer
            Dim intGenreId As Integer
            While objDataReader.Read
                intTitleId = objDataReader.GetInt32(0)
                ' GetInt32 expects every title to have a non-null intGenre. No IsDBNull check is
                ' made for either column.
                intGenreId = objDataReader.GetInt32(1)
                objCmd2 = objConn2.CreateCommand()
                ' Each title gets exactly one link for the genre it had before. Titles can gain
                ' further genres only through later edits.
                objCmd2.CommandText = "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (" & intTitleId & ", " & intGenreId & ")"
                objCmd2.ExecuteNonQuery()
            End While
            objDataReader.Close()
            ' The second connection closes before version 11 is written on objConn.
            objConn2.Close()
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 11"
            objCmd.ExecuteNonQuery()
            MsgBox(LocalizationString(10448))
        End If
        If intVersion <= 11 Then
            MsgBox(LocalizationString(10449))
            Try
                Dim objCmd2 As System.Data.OleDb.OleDbCommand
                objCmd2 = objConn.CreateCommand()
                ' A filter stores its limits as min/max pairs for year, runtime, rating and
                ' certification. Its genres go in tblFilterGenre, linked by intFilter.
                objCmd2.CommandText = "CREATE TABLE tblFilters (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, nvcName TEXT(255), intOnline NUMBER, intWatched NUMBER, intLentOut NUMBER, intMinProductionYear NUMBER, intMaxProductionYear NUMBER, intMinRuntime NUMBER, intMaxRuntime NUMBER, intMinRating NUMBER, intMaxRating NUMBER, intMinCertification NUMBER, intMaxCertification NUMBER)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                Dim objCmd2 As System.Data.OleDb.OleDbCommand
                objCmd2 = objConn.CreateCommand()
                ' intFilter refers to tblFilters.intID and intGenre to a tblGenres id.
                objCmd2.CommandText = "CREATE TABLE tblFilterGenre (intID COUNTER CONSTRAINT PrimaryKey PRIMARY KEY, intFilter NUMBER, intGenre NUMBER)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 12"
            objCmd.ExecuteNonQuery()
            MsgBox(LocalizationString(10450))
        End If
        If intVersion <= 12 Then
            Try
                Dim objCmd2 As System.Data.OleDb.OleDbCommand
                objCmd2 = objConn.CreateCommand()
                ' tblStartMenu has no key column. Each row ties a title to a GUID string and a
                ' position. The version 18 block drops and recreates it with the same columns.
                objCmd2.CommandText = "CREATE TABLE tblStartMenu " & _
                                       "(intTitle NUMBER, nvcGuid TEXT(255), intPosition NUMBER)"
                objCmd2.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 13"
            objCmd.ExecuteNonQuery()
        End If
        If intVersion <= 13 Then
            MsgBox(LocalizationString(10451))
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            Dim intCoverCount As Integer
            Dim intCoverError As Integer
            Dim bUpdate As Boolean
            Dim strCoverName As String
            ' Both counters cover directors and actors together. Files are only checked here;
            ' nothing is moved until the user's choice below.
            intCoverCount = 0
            intCoverError = 0
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intId, nvcImage FROM tblDirectors"
            objDataReader = objCmd.ExecuteReader
            Dim intDirectorId As Integer
            Dim strDirectorThumb As String
            While objDataReader.Read
                ' intId is read with GetValue and converted on assignment, and column 1 is skipped
                ' when NULL, so rows without a photo are never counted.
                intDirectorId = objDataReader.GetValue(0)
                strDirectorThumb = ""
                If Not objDataReader.IsDBNull(1) Then strDirectorThumb = objDataReader.GetValue(1)
                If strDirectorThumb <> "" Then
                    ' intCoverCount and intCoverError count directors and actors together and feed
                    ' the confirmation message below.
                    intCoverCount = intCoverCount + 1
                    ' Three stored forms are recognised: an absolute path (drive letter and ":" as
                    ' the first two characters), a file name ending in ".jpg" inside Photos, and a
                    ' bare 36-character GUID string. Other values are counted but not checked.
                    If Mid(strDirectorThumb, 2, 1) = ":" Then
                        If System.IO.File.Exists(strDirectorThumb) = False Then
                            intCoverError = intCoverError + 1
                        End If
                    Else
                        If Microsoft.VisualBasic.Right(strDirectorThumb, 4) = ".jpg" Then
                            If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strDirectorThumb) = False Then
                                intCoverError = intCoverError + 1
                            End If
                        Else
                            If Len(strDirectorThumb) = "36" Then
                                ' For the GUID form, a file counts as present with or without the
                                ' ".jpg" extension, so a photo already renamed by an earlier
                                ' partial run passes the check.
                                If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strDirectorThumb) = False And System.IO.File.Exists(GetDatabasePath() & "Photos\" & strDirectorThumb & ".jpg") = False Then
                                    intCoverError = intCoverError + 1
                                End If
                            End If
                        End If
                    End If
                End If
            End While
            objDataReader.Close()
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intId, nvcImage FROM tblActors"
            objDataReader = objCmd.ExecuteReader
            Dim intActorId As Integer
            Dim strActorThumb As String
            While objDataReader.Read
                ' The actor check adds to the same two counters as the directors, so the message
                ' shows one combined total.
                intActorId = objDataReader.GetValue(0)
                strActorThumb = ""
                If Not objDataReader.IsDBNull(1) Then strActorThumb = objDataReader.GetValue(1)
                If strActorThumb <> "" Then
                    intCoverCount = intCoverCount + 1
                    If Mid(strActorThumb, 2, 1) = ":" Then
                        If System.IO.File.Exists(strActorThumb) = False Then
                            intCoverError = intCoverError + 1
                        End If
                    Else
                        If Microsoft.VisualBasic.Right(strActorThumb, 4) = ".jpg" Then
                            If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strActorThumb) = False Then
                                intCoverError = intCoverError + 1
                            End If
                        Else
                            If Len(strActorThumb) = "36" Then
                                If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strActorThumb) = False And System.IO.File.Exists(GetDatabasePath() & "Photos\" & strActorThumb & ".jpg") = False Then
                                    intCoverError = intCoverError + 1
                                End If
                            End If
                        End If
                    End If
                End If
            End While
            objDataReader.Close()
            bUpdate = False
            ' With nothing missing, the conversion proceeds without asking the user.
            If intCoverError = 0 Then
                bUpdate = True
            Else
                ' With photos missing, the user is asked whether to continue. Answering No ends
                ' the application below without writing version 14, so this block runs again on
                ' the next start.
                Select Case MsgBox(String.Format(LocalizationString(10456), intCoverError, intCoverCount), MsgBoxStyle.YesNo)
                    Case MsgBoxResult.Yes
                        bUpdate = True
                    Case Else
                        bUpdate = False
                End Select
            End If
            If bUpdate = True Then
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "SELECT intId, nvcImage FROM tblDirectors"
                ' The directors are read a second time, and this time each row is updated through
                ' objConn2 while the reader holds objConn.
                objDataReader = objCmd.ExecuteReader
                While objDataReader.Read
                    intDirectorId = objDataReader.GetValue(0)
                    strDirectorThumb = ""
                    If Not objDataReader.IsDBNull(1) Then strDirectorThumb = objDataReader.GetValue(1)
                    If strDirectorThumb <> "" Then
                        strCoverName = ""
                        ' Absolute paths and ".jpg" names are moved into Photos under a new GUID
                        ' name. A bare GUID keeps its name and only gains the ".jpg" extension.
                        ' Afterwards nvcImage holds the GUID without an extension.
                        If Mid(strDirectorThumb, 2, 1) = ":" Then
                            If System.IO.File.Exists(strDirectorThumb) = True Then
                                Dim sNewFile As String
                                ' A fresh GUID is generated per row. If two rows name the same
                                ' absolute file, the first row moves it, the second finds it gone,
                                ' and its nvcImage is cleared.
                                sNewFile = Guid.NewGuid.ToString
                                strCoverName = sNewFile
                                Try
                                    ' A failed move is swallowed here. The existence check after
                                    ' the branches then finds no Photos\<guid>.jpg and clears the
                                    ' column instead.
                                    System.IO.File.Move(strDirectorThumb, GetDatabasePath() & "Photos\" & strCoverName & ".jpg")
                                Catch ex As Exception
                                End Try
                            End If
                        Else
                            If Microsoft.VisualBasic.Right(strDirectorThumb, 4) = ".jpg" Then
                                If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strDirectorThumb) = True Then
                                    Dim sNewFile As String
                                    sNewFile = Guid.NewGuid.ToString
                                    strCoverName = sNewFile
                                    Try
                                        System.IO.File.Move(GetDatabasePath() & "Photos\" & strDirectorThumb, GetDatabasePath() & "Photos\" & strCoverName & ".jpg")
                                    Catch ex As Exception
                                    End Try
                                End If
                            Else
                                If Len(strDirectorThumb) = "36" Then
                                    ' A bare GUID keeps its own name. If Photos already holds
                                    ' "<guid>.jpg" and no extensionless file, nothing is moved and
                                    ' the check below still finds the file.
                                    strCoverName = strDirectorThumb
                                    If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strDirectorThumb) = True Then
                                        Try
                                            System.IO.File.Move(GetDatabasePath() & "Photos\" & strDirectorThumb, GetDatabasePath() & "Photos\" & strDirectorThumb & ".jpg")
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                        ' If the expected Photos\<name>.jpg is not there after the move, nvcImage
                        ' is cleared rather than left pointing at a missing file.
                        If strCoverName <> "" Then
                            If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strCoverName & ".jpg") = False Then
                                strCoverName = ""
                            End If
                        End If
                        Dim objCmd2 As System.Data.OleDb.OleDbCommand
                        objCmd2 = objConn2.CreateCommand()
                        ' The image name is passed as a parameter and the id is concatenated. An
                        ' empty strCoverName stores an empty string, not NULL.
                        objCmd2.CommandText = "UPDATE tblDirectors SET nvcImage = ? WHERE intId = " & intDirectorId
                        objCmd2.Parameters.AddWithValue("@Image", strCoverName)
                        objCmd2.ExecuteNonQuery()
                    End If
                End While
                objDataReader.Close()
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "SELECT intId, nvcImage FROM tblActors"
                objDataReader = objCmd.ExecuteReader
                While objDataReader.Read
                    ' The actor pass repeats the director conversion and writes tblActors.nvcImage
                    ' through objConn2.
                    intActorId = objDataReader.GetValue(0)
                    strActorThumb = ""
                    If Not objDataReader.IsDBNull(1) Then strActorThumb = objDataReader.GetValue(1)
                    If strActorThumb <> "" Then
                        strCoverName = ""
                        If Mid(strActorThumb, 2, 1) = ":" Then
                            If System.IO.File.Exists(strActorThumb) = True Then
                                Dim sNewFile As String
                                sNewFile = Guid.NewGuid.ToString
                                strCoverName = sNewFile
                                Try
                                    System.IO.File.Move(strActorThumb, GetDatabasePath() & "Photos\" & strCoverName & ".jpg")
                                Catch ex As Exception
                                End Try
                            End If
                        Else
                            If Microsoft.VisualBasic.Right(strActorThumb, 4) = ".jpg" Then
                                If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strActorThumb) = True Then
                                    Dim sNewFile As String
                                    sNewFile = Guid.NewGuid.ToString
                                    strCoverName = sNewFile
                                    Try
                                        System.IO.File.Move(GetDatabasePath() & "Photos\" & strActorThumb, GetDatabasePath() & "Photos\" & strCoverName & ".jpg")
                                    Catch ex As Exception
                                    End Try
                                End If
                            Else
                                If Len(strActorThumb) = "36" Then
                                    strCoverName = strActorThumb
                                    If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strActorThumb) = True Then
                                        Try
                                            System.IO.File.Move(GetDatabasePath() & "Photos\" & strActorThumb, GetDatabasePath() & "Photos\" & strActorThumb & ".jpg")
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                        If strCoverName <> "" Then
                            If System.IO.File.Exists(GetDatabasePath() & "Photos\" & strCoverName & ".jpg") = False Then
                                strCoverName = ""
                            End If
                        End If
                        Dim objCmd2 As System.Data.OleDb.OleDbCommand
                        objCmd2 = objConn2.CreateCommand()
                        objCmd2.CommandText = "UPDATE tblActors SET nvcImage = ? WHERE intId = " & intActorId
                        objCmd2.Parameters.AddWithValue("@Image", strCoverName)
                        objCmd2.ExecuteNonQuery()
                    End If
                End While
                objDataReader.Close()
                objCmd = objConn.CreateCommand()
                ' Version 14 is written only on the path where the user agreed or nothing was
                ' missing.
                objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 14"
                objCmd.ExecuteNonQuery()
                MsgBox(LocalizationString(10452))
            Else
                ' On the No path the application stops right after this notice. objConn2.Close
                ' below therefore runs only when the conversion went ahead.
                MsgBox(LocalizationString(10453))
                End
            End If
            objConn2.Close()
        End If
        If intVersion <= 14 Then
            MsgBox(LocalizationString(10454))
            Try
                objCmd = objConn.CreateCommand
                ' UpdateTitle writes these two columns from strDataProviderName and
                ' strDataProviderId whenever a title is saved.
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcDataProvider TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles ADD COLUMN nvcDataProviderId TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            Dim objCmd2 As System.Data.OleDb.OleDbCommand
            ' The whole mapping loop shares one Try. A failure on any row stops the mapping for
            ' every later row, and the rows left over keep NULL provider fields.
            Try
                objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
                objConn2.Open()
                Dim intTitleId As Integer
                Dim strUrl As String
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "SELECT intId, nvcUrl FROM tblTitles"
                objDataReader = objCmd.ExecuteReader
                Dim strUrlProvider As String
                Dim strUrlId As String
                While objDataReader.Read
                    intTitleId = objDataReader.GetValue(0)
                    strUrl = ""
                    ' A NULL nvcUrl leaves strUrl empty, and IndexOf then returns -1, so the row
                    ' is skipped.
                    If Not objDataReader.IsDBNull(1) Then strUrl = objDataReader.GetValue(1)
                    ' Only URLs containing the fixed title-page prefix are mapped. Every other
                    ' title keeps empty provider fields.
                    If strUrl.IndexOf("http://www.imdb.com/title/") <> -1 Then
                        strUrlProvider = "IMDB.com"
                        ' The id is the text after the last "/". For a 20-character URL whose last
                        ' slash is at position 14, Right takes the final 6 characters. A URL
                        ' ending in "/" gives an empty id.
                        strUrlId = Microsoft.VisualBasic.Right(strUrl, Len(strUrl) - InStrRev(strUrl, "/"))
                        objCmd2 = objConn2.CreateCommand()
                        objCmd2.CommandText = "UPDATE tblTitles SET nvcDataProvider = ?, nvcDataProviderId = ? WHERE intId = " & intTitleId
                        objCmd2.Parameters.AddWithValue("@Provider", strUrlProvider)
                        ' The id is stored with one space appended.
                        objCmd2.Parameters.AddWithValue("@ProviderId", strUrlId & " ")
                        objCmd2.ExecuteNonQuery()
                    End If
                End While
                objDataReader.Close()
                objConn2.Close()
            Catch ex As Exception
            End Try
            ' nvcUrl is dropped only after the mapping above has read it. The drop is attempted
            ' even when the mapping's Try ended early.
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles DROP COLUMN nvcUrl"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblActors ADD COLUMN nvcDataProvider TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblActors ADD COLUMN nvcDataProviderId TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                ' The image URL columns are dropped from actors here and from directors below.
                ' Photos are already held in nvcImage as bare names by the version 14 step.
                objCmd.CommandText = "ALTER TABLE tblActors DROP COLUMN nvcImageUrl"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblDirectors ADD COLUMN nvcDataProvider TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblDirectors ADD COLUMN nvcDataProviderId TEXT(255)"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblDirectors DROP COLUMN nvcImageUrl"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                ' Actor and director URLs are dropped only here, after the version 6 block has
                ' used them to fetch biographies.
                objCmd.CommandText = "ALTER TABLE tblActors DROP COLUMN nvcUrl"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblDirectors DROP COLUMN nvcUrl"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            ' This drop depends on the version 11 block having already copied intGenre into
            ' tblTitleGenre.
            Try
                objCmd = objConn.CreateCommand
                objCmd.CommandText = "ALTER TABLE tblTitles DROP COLUMN intGenre"
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 15"
            ' Version 15 is written even if any of the drops above failed, because each drop has
            ' its own empty Catch.
            objCmd.ExecuteNonQuery()
            MsgBox(LocalizationString(10455))
        End If
        If intVersion <= 15 Then
            ' The messages from this block onward are fixed English text rather than
            ' LocalizationString lookups.
            MsgBox("Updating database runtime and rating settings.")
            Dim objCmd2 As System.Data.OleDb.OleDbCommand
            objCmd2 = objConn.CreateCommand()
            ' A runtime or rating of -1 becomes 0.
            objCmd2.CommandText = "UPDATE tblTitles SET intRuntime = 0 WHERE intRuntime = -1"
            objCmd2.ExecuteNonQuery()
            objCmd2 = objConn.CreateCommand()
            objCmd2.CommandText = "UPDATE tblTitles SET intRating = 0 WHERE intRating = -1"
            objCmd2.ExecuteNonQuery()
            objCmd2 = objConn.CreateCommand()
            ' Both runtime and rating updates run without a Try, so a failure stops the method
            ' before version 16 is written.
            objCmd2.CommandText = "UPDATE tblDatabase SET intVersion = 16"
            objCmd2.ExecuteNonQuery()
            MsgBox("End of update.")
        End If
        If intVersion <= 16 Then
            MsgBox("Updating database for localized genres.")
            Dim objConn2 As System.Data.OleDb.OleDbConnection
            Dim objCmd2 As System.Data.OleDb.OleDbCommand
            Dim strGenre As String
            ' aryList is a copy of aryGenres, used for the Contains lookups and inserts below.
            Dim aryList As New ArrayList(aryGenres)
            Dim strName As String
            Dim intGenreId As Integer
            objConn2 = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            objConn2.Open()
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "SELECT intId, nvcName FROM tblGenres"
            ' Every genre row is read through objConn. Renames and deletes go through objConn2
            ' while this reader is open.
            objDataReader = objCmd.ExecuteReader
            While objDataReader.Read
                intGenreId = objDataReader.GetValue(0)
                strGenre = ""
                If Not objDataReader.IsDBNull(1) Then strGenre = objDataReader.GetValue(1)
                ' Maps Danish genre names to English ones; names not listed keep their value.
                ' "Musik" and "Musik-dok" both map to "Music", and "Dokumentar" and "Undervisning"
                ' both map to "Documentary", so each of these names can end up on more than one
                ' row.
                Select Case strGenre
                    Case "Action" : strGenre = "Action"
                    Case "Dokumentar" : strGenre = "Documentary"
                    Case "Drama" : strGenre = "Drama"
                    Case "Eventyr" : strGenre = "Adventure"
                    Case "Familie" : strGenre = "Family"
                    Case "Gyser" : strGenre = "Horror"
                    Case "Komedie" : strGenre = "Comedy"
                    Case "Kærlighed" : strGenre = "Romance"
                    Case "Musik" : strGenre = "Music"
                    Case "Musik-dok" : strGenre = "Music"
                    Case "Musical" : strGenre = "Musical"
                    Case "Sci-Fi" : strGenre = "Science-Fiction"
                    Case "Sport" : strGenre = "Sports"
                    Case "Stand-Up" : strGenre = "Special Interest"
                    Case "Tegnefilm" : strGenre = "Animation"
                    Case "Thriller" : strGenre = "Suspense/Thriller"
                    Case "TV-serie" : strGenre = "Television"
                    Case "Undervisning" : strGenre = "Documentary"
                End Select
                ' A mapped name that is absent from aryGenres is deleted by that name. A name that
                ' is present is written back over the row's id.
                If aryList.Contains(strGenre) = False Then
                    objCmd2 = objConn2.CreateCommand()
                    objCmd2.CommandText = "DELETE FROM tblGenres WHERE nvcName = ?"
                    objCmd2.Parameters.AddWithValue("@Name", strGenre)
                    objCmd2.ExecuteNonQuery()
                Else
                    objCmd2 = objConn2.CreateCommand()
                    ' Rows that map to the same name, such as two rows that both become "Music",
                    ' each keep their own id, so title links to either row stay valid.
                    objCmd2.CommandText = "UPDATE tblGenres SET nvcName = ? WHERE intId = " & intGenreId
                    objCmd2.Parameters.AddWithValue("@Name", strGenre)
                    objCmd2.ExecuteNonQuery()
                End If
            End While
            objDataReader.Close()
            ' Adds every name from aryGenres that has no row yet.
            For Each strName In aryList
                objCmd = objConn.CreateCommand()
                objCmd.CommandText = "SELECT intId, nvcName FROM tblGenres WHERE nvcName = ?"
                objCmd.Parameters.AddWithValue("@Name", strName)
                objDataReader = objCmd.ExecuteReader
                If objDataReader.Read = False Then
                    objCmd2 = objConn2.CreateCommand()
                    objCmd2.CommandText = "INSERT INTO tblGenres (nvcName) VALUES (?)"
                    objCmd2.Parameters.AddWithValue("@Name", strName)
                    objCmd2.ExecuteNonQuery()
                End If
                ' The reader is closed inside the loop because objConn runs a new SELECT for the
                ' next name.
                objDataReader.Close()
            Next
            objCmd = objConn.CreateCommand()
            ' Title links whose genre row no longer exists are moved to "Other". If there is no
            ' "Other" row, they are left as they are.
            objCmd.CommandText = "SELECT intId FROM tblGenres WHERE nvcName = 'Other'"
            objDataReader = objCmd.ExecuteReader
            If objDataReader.Read = True Then
                Dim intOtherId As Integer
                intOtherId = objDataReader.GetValue(0)
                objCmd2 = objConn2.CreateCommand()
                ' NOT IN compares each link's genre id with the ids still present in tblGenres.
                ' Links to rows deleted above are given Other's id, while objConn's reader on that
                ' row stays open.
                objCmd2.CommandText = "UPDATE tblTitleGenre SET intGenre = " & intOtherId & " WHERE intGenre NOT IN (SELECT intId FROM tblGenres)"
                objCmd2.ExecuteNonQuery()
            End If
            objDataReader.Close()
            ' The second connection closes before the production-year update and the version
            ' write, which both run on objConn.
            objConn2.Close()
            objCmd = objConn.CreateCommand()
            ' A production year of 0 becomes 1900.
            objCmd.CommandText = "UPDATE tblTitles SET intProductionYear = 1900 WHERE intProductionYear = 0"
            objCmd.ExecuteNonQuery()
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 17"
            objCmd.ExecuteNonQuery()
            MsgBox("End of update.")
        End If
        If intVersion <= 17 Then
            objCmd = objConn.CreateCommand()
            ' Dropping and recreating tblStartMenu empties every start menu entry.
            objCmd.CommandText = "DROP TABLE tblStartMenu"
            ' DROP TABLE has no Try around it. If tblStartMenu does not exist, the exception
            ' leaves the method before version 18 is written.
            objCmd.ExecuteNonQuery()
            objCmd = objConn.CreateCommand()
            ' The recreated table has the same three columns as the version 13 block created, but
            ' no rows.
            objCmd.CommandText = "CREATE TABLE tblStartMenu (intTitle NUMBER, nvcGuid TEXT(255), intPosition NUMBER)"
            objCmd.ExecuteNonQuery()
            objCmd = objConn.CreateCommand()
            objCmd.CommandText = "UPDATE tblDatabase SET intVersion = 18"
            objCmd.ExecuteNonQuery()
        End If
        ' objConn is closed only after the final block. The second connections have each been
        ' closed inside their own blocks.
        objConn.Close()
    End Sub

End Class
