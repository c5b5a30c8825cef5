' Runs the edit side of the collection form against a Jet database whose folder is kept in the
' registry. On load it localizes the labels, fills the data-provider list and restores the
' last-used provider, asks for a database folder when none is stored, and then reads the title
' list and rating choices. Choosing a title looks up its id by combo index and loads that row, its
' cover, folder and genres into the edit fields. CancelEdit returns the form to adding mode, and
' deleting a title removes its cover files and rows before reloading the list. aryEditMovieIds and
' cmbMovies.Items are parallel lists, so every id lookup indexes one by the other's SelectedIndex.
' Each database step opens its own connection by putting GetDatabasePath in front of
' "mymovies.mdb", so the stored path has to end in a separator.
Imports Microsoft.Win32

Imports System.IO

Imports System.Data.OleDb

Imports System.Globalization

Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region " Form load "

    ''' <summary>
    ''' The steps run in order: strings, providers, database path, status bar, and then the lists.
    ''' PopulateCmbMovies opens the database at GetDatabasePath, so the path prompt has to come
    ''' before it. If the user picks no folder, nothing is stored and the connection string has no
    ''' folder part.
    ''' </summary>
    Private Sub AddMovie_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLocalizationStrings()

        LoadDataProviders()

        ' An upper bound of Count - 1 gives exactly Count slots. For an empty provider table the
        ' bound is -1, so the array is empty and the loop adds nothing.
        Dim strDataProviders(hshDataProviders.Count - 1) As String
        hshDataProviders.Keys.CopyTo(strDataProviders, 0)
        Dim strKey, strLastUsed As String
        For Each strKey In strDataProviders
            cmbProvider.Items.Add(strKey)
        Next
        ' Index 0 is the default choice, and a stored last-used name can override it.
        If (cmbProvider.Items.Count > 0) Then
            cmbProvider.SelectedIndex = 0

            strLastUsed = GetConfiguration("LastDataProvider")
            If (Not strLastUsed Is Nothing) Then
                cmbProvider.SelectedText = strLastUsed
                Dim intCount As Integer
                ' The items come from the table's keys, which are distinct, so at most one
                ' matches. If none matches, index 0 stays selected.
                For intCount = 0 To cmbProvider.Items.Count - 1
                    If cmbProvider.Items.Item(intCount) = strLastUsed Then
                        cmbProvider.SelectedIndex = intCount
                    End If
                Next
            End If
        End If

        ' The prompt only appears when the registry has no DatabasePath value. The chosen folder
        ' is saved back, so later loads skip the prompt.
        If (GetDatabasePath() Is Nothing) Then
            Dim dbPath As String = OpenDatabase(True)
            If (Not dbPath Is Nothing) Then
                SetDatabasePath(dbPath)
            End If
        End If

        InitializeStatusBar()

#Region " Set specific information  "

        PopulateCmbMovies()
        PopulateCmbMPAARating()

        ' An empty file name means no cover is chosen. Selecting a title sets it when a cover file
        ' exists, and CancelEdit clears it again.
        OpenCoverFile.FileName = ""

#End Region

    End Sub

    Private Sub SetLocalizationStrings()
        lblSearch.Text = LocalizationString(10000)
        btnSearch.Text = LocalizationString(10002)
        lblEdit.Text = LocalizationString(10003)
        cmbMovies.Text = LocalizationString(10004)
        btnCancelEdit.Text = LocalizationString(10005)
        lblLocalTitle.Text = LocalizationString(10006)
        lblOriginalTitle.Text = LocalizationString(10007)
        lblProductionYear.Text = LocalizationString(10008)
        lblDVDRelease.Text = LocalizationString(10009)
        lblDateFormat.Text = "(" & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & ")"
        lblGenre.Text = LocalizationString(10010)
        lblRating.Text = LocalizationString(10011)
        lblTrailerUrl.Text = LocalizationString(10013)
        lblRuntime.Text = LocalizationString(10014)
        lblDirector.Text = LocalizationString(10015)
        lblTagLine.Text = LocalizationString(10016)
        lblMPAARating.Text = LocalizationString(10017)
        lblMPAARatingCause.Text = LocalizationString(10018)
        lblDescription.Text = LocalizationString(10019)
        rbtOnline.Text = LocalizationString(10020)
        rbtOffline.Text = LocalizationString(10021)
        btnAddTitle.Text = LocalizationString(10022)
        btnDeleteTitle.Text = LocalizationString(10023)
        chkWatched.Text = LocalizationString(10024)
        btnSelectCover.Text = LocalizationString(10026)
        lblActors.Text = LocalizationString(10027)
        btnAddEditActor.Text = LocalizationString(10028)
        btnRemove.Text = LocalizationString(10029)

        mitFile.Text = LocalizationString(10241)
        mitSupport.Text = LocalizationString(10242)
        mitImport.Text = LocalizationString(10243)
        mitDatabase.Text = LocalizationString(10416)
        mitDatabaseOpen.Text = LocalizationString(10417)
        mitExit.Text = LocalizationString(10244)
        mitDVDProfiler.Text = LocalizationString(10245)
        mitForum.Text = LocalizationString(10247)
        mitUpdates.Text = LocalizationString(10248)
        mitAbout.Text = LocalizationString(10249)
        mitOnlineTitles.Text = LocalizationString(10287)
        mitOfflineTitles.Text = LocalizationString(10288)
        mitTextFile.Text = LocalizationString(10289)
        mitAllFolders.Text = LocalizationString(10290)
        mitNewFolders.Text = LocalizationString(10291)

        btnImportCover.Text = LocalizationString(10025)
        OpenCoverFile.Title = LocalizationString(10459)

        Me.Text() = "Edit collection"
    End Sub

    Private Sub PopulateCmbMPAARating()
        ' Database > Open fills the list again.
        cmbMPAARating.Items.Clear()
        ' These are fixed strings. Selecting a title passes the tblCertifications name to
        ' SetMPAARating, or "Unrated" when the name is NULL.
        cmbMPAARating.Items.Add("Unrated")
        cmbMPAARating.Items.Add("G")
        cmbMPAARating.Items.Add("PG")
        cmbMPAARating.Items.Add("PG-13")
        cmbMPAARating.Items.Add("R")
        cmbMPAARating.Items.Add("NC-17")
    End Sub

    ''' <summary>
    ''' Both lists are cleared and then filled in the same loop, so row i of the sorted result puts
    ''' its intId in aryEditMovieIds(i) and its title in cmbMovies.Items(i). For example, "Alien"
    ''' (id 7) and "Brazil" (id 3) give ids [7, 3] and items ["Alien", "Brazil"]. Clearing first
    ''' lets the list reload after a delete without duplicates.
    ''' </summary>
    Private Sub PopulateCmbMovies()
        aryEditMovieIds.Clear()
        cmbMovies.Items.Clear()

        Dim dbCon As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        dbCon.Open()

        Dim dbCmd As OleDbCommand
        dbCmd = dbCon.CreateCommand()
        dbCmd.CommandText = "SELECT intId, nvcLocalTitle FROM tblTitles ORDER BY nvcLocalTitle;"
        Dim dbrTitles As OleDbDataReader = dbCmd.ExecuteReader()
        Dim intMovieId As Integer
        Dim strLocalTitle As String
        While dbrTitles.Read()
            intMovieId = dbrTitles.GetInt32(0)
            strLocalTitle = dbrTitles.GetString(1)
            aryEditMovieIds.Add(intMovieId)
            cmbMovies.Items.Add(strLocalTitle)
        End While
        dbrTitles.Close()

        dbCmd = dbCon.CreateCommand()
        dbCmd.CommandText = "SELECT Count(intId) FROM tblTitles"
        ' ExecuteScalar returns the count as an object, and & turns it into text after the
        ' localized label. The actor and director counts below work the same way.
        sbpTotalMovies.Text = LocalizationString(10250) & " " & dbCmd.ExecuteScalar

        dbCmd = dbCon.CreateCommand()
        dbCmd.CommandText = "SELECT Count(intId) FROM tblActors"
        sbpTotalActors.Text = LocalizationString(10251) & " " & dbCmd.ExecuteScalar

        dbCmd = dbCon.CreateCommand()
        dbCmd.CommandText = "SELECT Count(intId) FROM tblDirectors"
        sbpTotalDirectors.Text = LocalizationString(10252) & " " & dbCmd.ExecuteScalar

        dbCon.Close()
    End Sub

    ''' <summary>
    ''' Returns the InstallPath value as an Object. It returns Nothing when the "My Movies" key is
    ''' missing, and GetValue also gives Nothing for a missing value.
    ''' </summary>
    Function GetInstallPath()
        Dim regLocal As RegistryKey = Registry.LocalMachine
        Dim regSoftware As RegistryKey = regLocal.OpenSubKey("Software")
        Dim regData As RegistryKey = regSoftware.OpenSubKey("My Movies")

        If (Not regData Is Nothing) Then
            Dim regValue As Object = regData.GetValue("InstallPath") ' Needs to return null
            Return regValue
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Callers test this value for Nothing to detect that no folder is set. Otherwise they put it
    ''' directly in front of "mymovies.mdb" or "Covers\".
    ''' </summary>
    Function GetDatabasePath()
        Dim regLocal As RegistryKey = Registry.LocalMachine
        Dim regSoftware As RegistryKey = regLocal.OpenSubKey("Software")
        Dim regData As RegistryKey = regSoftware.OpenSubKey("My Movies")

        If (Not regData Is Nothing) Then
            Dim regValue As Object = regData.GetValue("DatabasePath") ' Needs to return null
            Return regValue
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' The key is opened writable. If the "My Movies" key does not exist, nothing is written, so
    ''' the next load prompts again.
    ''' </summary>
    Sub SetDatabasePath(ByVal strPath As String)
        Dim regLocal As RegistryKey = Registry.LocalMachine
        Dim regSoftware As RegistryKey = regLocal.OpenSubKey("Software")
        Dim regData As RegistryKey = regSoftware.OpenSubKey("My Movies", True)

        If (Not regData Is Nothing) Then
            regData.SetValue("DatabasePath", strPath)
        End If
    End Sub

#End Region

#Region " Edit a title "

    ''' <summary>
    ''' CancelEdit sets SelectedIndex to -1, which raises this event. The guard stops an id lookup
    ''' at index -1.
    ''' </summary>
    Private Sub cmbMovies_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMovies.SelectedIndexChanged
        If (cmbMovies.SelectedIndex <= -1) Then
            Exit Sub
        End If

        btnCancelEdit.Enabled = True
        btnDeleteTitle.Visible = True
        btnAddTitle.Text = "Update title"

        lstResults.Items.Clear()
        Me.txtSearch.Text = ""

        Dim dbCon As OleDbConnection
        Dim dbCmd As OleDbCommand
        Dim dbrMovies As OleDbDataReader
        ' The combo index maps to the title's id through the parallel list that PopulateCmbMovies
        ' built.
        Dim intMovieId As Integer = aryEditMovieIds.Item(cmbMovies.SelectedIndex)

        dbCon = New OleDbConnection( _
            "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;" _
        )

        dbCon.Open()

        ' Get the movie information of the selected movie
        dbCmd = dbCon.CreateCommand()
        ' The certification join is implicit, so a title whose intCertification has no row in
        ' tblCertifications returns nothing. Read is then False and the edit fields keep their
        ' earlier values. The ordinals used below (0 to 20) follow this column order, so
        ' reordering the columns changes what every GetX(n) reads.
        dbCmd.CommandText = _
            "SELECT " & _
            "tblTitles.nvcLocalTitle, " & _
            "tblTitles.nvcOriginalTitle, " & _
            "tblTitles.ntxDescription, " & _
            "tblTitles.nvcDirector, " & _
            "tblTitles.intProductionYear, " & _
            "tblTitles.datDVDRelease, " & _
            "tblTitles.intRating, " & _
            "tblTitles.intRuntime, " & _
            "tblTitles.nvcCover, " & _
            "tblTitles.intCoverWidth, " & _
            "tblTitles.intCoverHeight, " & _
            "tblTitles.bitOnline, " & _
            "tblTitles.intOfflineNumber, " & _
            "tblTitles.nvcFolder, " & _
            "tblTitles.nvcTagLine, " & _
            "tblTitles.bitWatched, " & _
            "tblTitles.nvcTrailerUrl, " & _
            "tblCertifications.nvcName, " & _
            "tblTitles.nvcCertificationCause, " & _
            "tblTitles.nvcDataProvider, " & _
            "tblTitles.nvcDataProviderId " & _
            "FROM " & _
            "tblTitles, tblCertifications " & _
            "WHERE " & _
            "tblCertifications.intId = tblTitles.intCertification AND " & _
            "tblTitles.intId = " & intMovieId & ";"

        dbrMovies = dbCmd.ExecuteReader()
        If dbrMovies.Read() Then
            If (Not dbrMovies.IsDBNull(0)) Then
                Me.txtLocalTitle.Text = dbrMovies.GetString(0)
            Else
                Me.txtLocalTitle.Text = ""
            End If
            If (Not dbrMovies.IsDBNull(1)) Then
                Me.txtOriginalTitle.Text = dbrMovies.GetString(1)
            Else
                Me.txtOriginalTitle.Text = ""
            End If
            If (Not dbrMovies.IsDBNull(2)) Then
                Me.txtDescription.Text = dbrMovies.GetString(2)
            Else
                Me.txtDescription.Text = ""
            End If
            If (Not dbrMovies.IsDBNull(3)) Then
                Me.txtDirector.Text = dbrMovies.GetString(3)
            Else
                Me.txtDirector.Text = ""
            End If
            ' A stored year of 1900 shows as an empty box, and any other year shows as its number.
            If (dbrMovies.GetInt32(4) = 1900) Then
                Me.txtProductionYear.Text = ""
            Else
                Me.txtProductionYear.Text = dbrMovies.GetInt32(4)
            End If
            If (Not dbrMovies.IsDBNull(5)) Then
                ' The date uses the current culture's short pattern, the same one lblDateFormat
                ' shows as a hint.
                Me.txtDVDRelease.Text = dbrMovies.GetDateTime(5).ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
            Else
                Me.txtDVDRelease.Text = ""
            End If
            ' Rating and runtime are read without a NULL check, and the integers are turned into
            ' text when assigned.
            Me.txtRating.Text = dbrMovies.GetInt32(6)
            Me.txtRuntime.Text = dbrMovies.GetInt32(7)

            ' The previous title's cover is released before it is replaced.
            If (Not picCover.Image Is Nothing) Then picCover.Image.Dispose()
            ' The cover path is the database folder + "Covers\" + nvcCover + ".jpg", so nvcCover
            ' "abc" finds "<folder>Covers\abc.jpg". Image.FromFile keeps the file open until the
            ' image is disposed, which is why the old image is disposed first.
            If (Not dbrMovies.IsDBNull(8)) Then
                If (dbrMovies.GetString(8) <> "") Then
                    If (File.Exists(GetDatabasePath() & "Covers\" & dbrMovies.GetString(8) & ".jpg")) Then
                        OpenCoverFile.FileName = GetDatabasePath() & "Covers/" & dbrMovies.GetString(8) & ".jpg"
                        picCover.Image = Image.FromFile(OpenCoverFile.FileName)
                    Else
                        picCover.Image = Nothing
                    End If
                Else
                    picCover.Image = Nothing
                End If
            Else
                picCover.Image = Nothing
            End If

            If (dbrMovies.GetBoolean(11) = True) Then
                Me.rbtOnline.Checked = True
                Me.rbtOffline.Checked = False
            Else
                Me.rbtOnline.Checked = False
                Me.rbtOffline.Checked = True
            End If
            ' The disc number is kept in a field for the status text below. CancelEdit resets it
            ' to 0.
            intOfflineDiscNumber = dbrMovies.GetInt32(12) ' intOfflineNumber

            If (Not dbrMovies.IsDBNull(13)) Then
                If (dbrMovies.GetString(13) <> "") Then
                    ' A stored folder is used only if it still exists. Otherwise the picker's path
                    ' is cleared.
                    If (Directory.Exists(dbrMovies.GetString(13)) = True) Then ' nvcFolder
                        SelectVideoFolder.SelectedPath = dbrMovies.GetString(13)
                    Else
                        SelectVideoFolder.SelectedPath = ""
                    End If
                Else
                    SelectVideoFolder.SelectedPath = ""
                End If
            Else
                SelectVideoFolder.SelectedPath = ""
            End If

            If (Not dbrMovies.IsDBNull(14)) Then
                Me.txtTagLine.Text = dbrMovies.GetString(14)
            Else
                Me.txtTagLine.Text = ""
            End If

            Me.chkWatched.Checked = dbrMovies.GetBoolean(15) ' bitWatched

            If (Not dbrMovies.IsDBNull(16)) Then
                Me.txtTrailerUrl.Text = dbrMovies.GetString(16)
            Else
                Me.txtTrailerUrl.Text = ""
            End If

            ' ResetText clears any typed text before SetMPAARating picks the rating.
            If (Not dbrMovies.IsDBNull(17)) Then
                Me.cmbMPAARating.ResetText()
                Me.SetMPAARating(dbrMovies.GetString(17))
            Else
                Me.cmbMPAARating.ResetText()
                Me.SetMPAARating("Unrated")
            End If
            If (Not dbrMovies.IsDBNull(18)) Then
                Me.txtMPAARatingCause.Text = dbrMovies.GetString(18) ' nvcCertificationCause
            Else
                Me.txtMPAARatingCause.Text = ""
            End If

            ' The provider name and id go into fields rather than controls, and each becomes ""
            ' when the column is NULL.
            If (Not dbrMovies.IsDBNull(19)) Then
                strDataProviderName = dbrMovies.GetString(19)
            Else
                strDataProviderName = ""
            End If

            If (Not dbrMovies.IsDBNull(20)) Then
                strDataProviderId = dbrMovies.GetString(20)
            Else
                strDataProviderId = ""
            End If

            ' The status line names the title and adds either the online label or the offline
            ' label with the disc number.
            If (dbrMovies.GetBoolean(11) = True) Then
                sbpStatus.Text = LocalizationString(10253) & " '" & txtLocalTitle.Text & "' - (" & LocalizationString(10254) & ")."
            Else
                sbpStatus.Text = LocalizationString(10253) & " '" & txtLocalTitle.Text & "' - (" & LocalizationString(10255) & " " & intOfflineDiscNumber & ")"
            End If
            dbrMovies.Close()

            ' Genre names are joined with "|". For example, Action and Drama build
            ' "Action|Drama|", and the trailing bar is then cut, giving "Action|Drama". A title
            ' with no genres leaves the box empty. The query has no ORDER BY, so the genre order
            ' is not fixed.
            dbCmd = dbCon.CreateCommand()
            dbCmd.CommandText = _
                "SELECT " & _
                "tblGenres.nvcName " & _
                "FROM " & _
                "tblGenres, tblTitleGenre " & _
                "WHERE " & _
                "tblTitleGenre.intGenre = tblGenres.intId AND " & _
                "tblTitleGenre.intTitle = " & intMovieId & ";"
            dbrMovies = dbCmd.ExecuteReader()
            Dim strGenre As String = ""
            While dbrMovies.Read()
                If (Not dbrMovies.IsDBNull(0)) Then
                    strGenre = strGenre & dbrMovies.GetString(0) & "|"
                End If
            End While

            If (strGenre <> "") Then
                strGenre = Strings.Left(strGenre, Len(strGenre) - 1)
            End If
            Me.txtGenre.Text = strGenre
        End If
        ' When a title row was found, this closes the genre reader, since the first reader was
        ' closed above. When no row was found, it closes the first reader.
        dbrMovies.Close()

        dbCon.Close()
    End Sub

    ''' <summary>
    ''' Puts the form back in adding mode. Passing False keeps the shown cover and its file name.
    ''' Setting SelectedIndex to -1 raises the selection event, which stops at its guard. The
    ''' placeholder text is restored after the selection is cleared.
    ''' </summary>
    Private Sub CancelEdit(Optional ByVal bolClearCover As Boolean = True)
        sbpStatus.Text = ""

        txtLocalTitle.Text = ""
        txtOriginalTitle.Text = ""
        txtProductionYear.Text = ""
        txtDVDRelease.Text = ""
        txtGenre.Text = ""
        txtRating.Text = ""
        txtTrailerUrl.Text = ""
        txtRuntime.Text = ""
        txtDescription.Text = ""
        txtTagLine.Text = ""
        txtDirector.Text = ""
        strDirectorIdentifier = ""
        strDataProviderId = ""
        ' Clearing the rating selection leaves it empty rather than "Unrated".
        cmbMPAARating.SelectedIndex = -1
        txtMPAARatingCause.Text = ""
        chkWatched.Checked = False

        ' The three actor lists are cleared together with lstActors, so they all start empty for
        ' the next title.
        aryActorDataProviders.Clear()
        aryActorIdentifiers.Clear()
        aryActorCharacters.Clear()
        lstActors.Items.Clear()

        If (bolClearCover = True) Then
            If (Not picCover.Image Is Nothing) Then picCover.Image.Dispose()
            picCover.Image = Nothing
            OpenCoverFile.FileName = ""
        End If

        cmbMovies.SelectedIndex = -1
        intOfflineDiscNumber = 0
        cmbMovies.Text = LocalizationString(10004)

        btnCancelEdit.Enabled = False

        btnDeleteTitle.Visible = False
        btnAddTitle.Text = LocalizationString(10022)
    End Sub

    Private Sub btnCancelEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelEdit.Click
        CancelEdit(True)
    End Sub

#End Region

#Region " Start remove a title "

    Private Sub btnDeleteTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteTitle.Click
        ' %1 in the message is replaced by the selected title, and only Yes goes on. The delete
        ' button is visible only while a title is selected, so SelectedIndex points at a real
        ' entry.
        If (MsgBox(Replace(LocalizationString(10079), "%1", cmbMovies.Items(cmbMovies.SelectedIndex)), MsgBoxStyle.YesNo, "Delete title?") = MsgBoxResult.Yes) Then
            Dim dbCon As OleDbConnection
            Dim dbCmd As OleDbCommand

            dbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            dbCon.Open()

            dbCmd = dbCon.CreateCommand()
            dbCmd.CommandText = "SELECT nvcCover FROM tblTitles WHERE intId = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            ' A NULL cover reads as "", so the title has no cover and no files are touched.
            Dim strCoverID As String = Convert.ToString(dbCmd.ExecuteScalar)
            ' The shown image is disposed first because Image.FromFile holds the cover open, which
            ' would stop File.Delete. The main cover and its "tmb", "onl" and "out" files are each
            ' deleted only if present. Any error is swallowed, so the database rows are still
            ' removed.
            If (Not (strCoverID Is Nothing Or strCoverID = "")) Then
                If (Not picCover.Image Is Nothing) Then
                    picCover.Image.Dispose()
                End If
                picCover.Image = Nothing
                Try
                    If (File.Exists(GetDatabasePath() & "Covers\" & strCoverID & ".jpg")) Then
                        File.Delete(GetDatabasePath() & "Covers\" & strCoverID & ".jpg")
                    End If
                    If (File.Exists(GetDatabasePath() & "Covers\tmb" & strCoverID & ".jpg")) Then
                        File.Delete(GetDatabasePath() & "Covers\tmb" & strCoverID & ".jpg")
                    End If
                    If (File.Exists(GetDatabasePath() & "Covers\onl" & strCoverID & ".jpg")) Then
                        File.Delete(GetDatabasePath() & "Covers\onl" & strCoverID & ".jpg")
                    End If
                    If (File.Exists(GetDatabasePath() & "Covers\out" & strCoverID & ".jpg")) Then
                        File.Delete(GetDatabasePath() & "Covers\out" & strCoverID & ".jpg")
                    End If
                Catch ex As Exception

                End Try
            End If

            ' The same command is reused for the title row and then its actor and genre links. All
            ' three use the id still at SelectedIndex, because the list is not reloaded until
            ' afterwards.
            dbCmd.CommandText = "DELETE FROM tblTitles WHERE intId = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            dbCmd.ExecuteNonQuery()

            dbCmd.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            dbCmd.ExecuteNonQuery()

            dbCmd.CommandText = "DELETE FROM tblTitleGenre WHERE intTitle = " & aryEditMovieIds.Item(cmbMovies.SelectedIndex)
            dbCmd.ExecuteNonQuery()

            dbCon.Close()

            ' Reloading first and then cancelling resets the form to an empty, non-editing state
            ' against the new list; the message is shown after that, which clears the status.
            PopulateCmbMovies()
            btnCancelEdit_Click(Nothing, Nothing)

            ' The status bar is set here, after the cancel step, because CancelEdit clears it.
            sbpStatus.Text = LocalizationString(10080)
        End If
    End Sub

#End Region

End Class
