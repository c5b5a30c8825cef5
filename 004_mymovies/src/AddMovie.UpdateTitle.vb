' Partial AddMovie form code that saves an edited movie to the Access database through late-bound
' ADO, edits the actor list, runs the one-time database upgrade and loads provider plug-ins.
' UpdateTitle resolves the director and certification names to ids, adding missing rows first. It
' then rewrites the title row and rebuilds the title's genre links before refreshing and resetting
' the form. The actor handlers keep lstActors aligned by index with three side lists.
' LoadDataProviders fills hshDataProviders from the Modules folder, and OpenDatabase asks the user
' for a database folder until a valid one is picked or the dialog is cancelled.
Imports System.Data.OleDb
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region "User-defined variables"

    ' Data provider hashtable

#End Region

#Region "Local variables used for actor storage"

#End Region

#Region "Local variables used for editing"

#End Region

#Region "Local variables used for genre"

#End Region

    ''' <summary>
    ''' Update title in database
    ''' </summary>
    ''' <param name="strFolder">Folder in which file is located</param>
    ''' <param name="intDiscNumber">Offline disc number</param>
    ''' <remarks></remarks>
    Private Sub UpdateTitle(ByVal strFolder As String, ByVal intDiscNumber As Integer)

        ' A Nothing folder compares equal to "" in VB, so this turns it into a real empty string
        ' before it is truncated and quoted.
        If strFolder = vbNullString Then strFolder = ""
        If intDiscNumber = Nothing Then intDiscNumber = Nothing

        Dim strQuery, strGenre As String
        Dim aryGenre() As String
        Dim strSQL As String
        Dim intDirectorId, intRatingId As Integer

        Dim cnnMovies, rstMovies As Object
        Dim strTemp As String

        cnnMovies = CreateObject("ADODB.Connection")

        ' Open database connection
        cnnMovies.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb")

        rstMovies = CreateObject("ADODB.Recordset")

        ' Jet date literals use #...#; CDate parses with the current culture and throws on text
        ' that is not a date, and a blank box stores an unquoted NULL.
        If txtDVDRelease.Text <> "" Then

            strTemp = "#" & CDate(txtDVDRelease.Text).ToString("yyyy-MM-dd") & "#"

        Else

            strTemp = "NULL"

        End If

        Dim intCoverWidth, intCoverHeight As Integer

        intCoverWidth = 0
        intCoverHeight = 0

        ' Cover size is only taken when a cover file was chosen, which assumes picCover already
        ' shows that image.
        If OpenCoverFile.FileName <> "" Then

            intCoverWidth = picCover.Image.Width
            intCoverHeight = picCover.Image.Height

        End If

        ' Query intDirectorId
        strQuery = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"

        ' Director lookup by name: if no row matches, a row with an empty biography is inserted
        ' and the id is read back, falling back to 0 if it still cannot be found.
        rstMovies.Open(strQuery, cnnMovies)

        If rstMovies.EOF Then

            strSQL = "INSERT INTO tblDirectors (nvcName, ntxBiography) VALUES ('" & SecureSQL(txtDirector.Text) & "', '" & SecureSQL("") & "')"

            cnnMovies.Execute(strSQL)

            strQuery = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"

            rstMovies.Close()

            rstMovies.Open(strQuery, cnnMovies)

            If rstMovies.EOF Then

                intDirectorId = 0

            Else

                intDirectorId = CInt(rstMovies.Fields("intID").Value)

            End If

        Else

            intDirectorId = CInt(rstMovies.Fields("intID").Value)

        End If

        ' Query intRatingId
        strQuery = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(CStr(cmbMPAARating.Items(cmbMPAARating.SelectedIndex))) & "'"

        ' The director recordset must be closed before the same object is reopened for the
        ' certification lookup.
        rstMovies.Close()

        rstMovies.Open(strQuery, cnnMovies)

        ' Same find-or-insert pattern as for directors, keyed on the selected combo text;
        ' cmbMPAARating needs a selection, since Items(-1) throws.
        If rstMovies.EOF Then

            strSQL = "INSERT INTO tblCertifications (nvcName) VALUES ('" & SecureSQL(CStr(cmbMPAARating.Items(cmbMPAARating.SelectedIndex))) & "')"

            cnnMovies.Execute(strSQL)

            strQuery = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(CStr(cmbMPAARating.Items(cmbMPAARating.SelectedIndex))) & "'"

            rstMovies.Close()

            rstMovies.Open(strQuery, cnnMovies)

            If rstMovies.EOF Then

                intRatingId = 0

            Else

                intRatingId = CInt(rstMovies.Fields("intID").Value)

            End If

        Else

            intRatingId = CInt(rstMovies.Fields("intID").Value)

        End If

        Dim intId As Integer

        ' aryEditMovieIds is indexed in step with cmbMovies, so the selected entry gives the
        ' database id of the title being edited.
        intId = CInt(aryEditMovieIds(cmbMovies.SelectedIndex))

        ' Blank numeric boxes get defaults written back into the form itself, so the user sees
        ' them.
        If txtProductionYear.Text = "" Then

            txtProductionYear.Text = "1900"

        End If

        ' Runtime and rating later go through Val, which keeps the leading number ("120 min" gives
        ' 120, "abc" gives 0), while production year uses CInt and throws on non-numeric text.
        If txtRuntime.Text = "" Then

            txtRuntime.Text = "0"

        End If

        If txtRating.Text = "" Then

            txtRating.Text = "0"

        End If

        Dim strLocalCover As String = ""

        ' Get saved value for cover art
        If (OpenCoverFile.FileName IsNot Nothing) Then
            If OpenCoverFile.FileName <> "" Then
                ' Purely length-based: with GetDatabasePath() = "C:\db\" and file
                ' "C:\db\Covers\Alien.jpg" (22 chars), the prefix "C:\db\/Covers" is 13 chars,
                ' leaving "Alien.jpg". The next line drops 4 characters to give "Alien".
                strLocalCover = Microsoft.VisualBasic.Right(OpenCoverFile.FileName, Len(OpenCoverFile.FileName) - Len(GetDatabasePath() & "/Covers"))
                strLocalCover = Microsoft.VisualBasic.Left(strLocalCover, Len(strLocalCover) - 4)
            End If
        End If

        ' Text columns are cut to 255 characters before quoting, except the description. Booleans
        ' become "True"/"False", which Jet SQL reads as boolean keywords.
        strQuery = "UPDATE tblTitles " & _
                   "SET nvcLocalTitle = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(txtLocalTitle.Text, 255))) & "', " & _
                   "nvcOriginalTitle = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(txtOriginalTitle.Text, 255))) & "', " & _
                   "ntxDescription = '" & SecureSQL(txtDescription.Text) & "', " & _
                   "nvcDirector = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(txtDirector.Text, 255))) & "', " & _
                   "intDirector = " & CStr(intDirectorId) & ", " & _
                   "intProductionYear = " & CStr(CInt(txtProductionYear.Text)) & ", " & _
                   "datDVDRelease = " & strTemp & ", " & _
                   "intRating = " & Str(Val(txtRating.Text)) & ", " & _
                   "intRuntime = " & Str(Val(txtRuntime.Text)) & ", " & _
                   "nvcFolder = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(strFolder, 255))) & "', " & _
                   "nvcCover = '" & SecureSQL(CStr(strLocalCover)) & "', " & _
                   "intCoverWidth = " & CStr(intCoverWidth) & ", " & _
                   "intCoverHeight = " & CStr(intCoverHeight) & ", " & _
                   "nvcTrailerUrl = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(txtTrailerUrl.Text, 255))) & "', " & _
                   "bitOnline = " & CStr(rbtOnline.Checked) & ", " & _
                   "intOfflineNumber = " & CStr(intDiscNumber) & ", " & _
                   "nvcTagLine = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(txtTagLine.Text, 255))) & "', " & _
                   "bitWatched = " & CStr(chkWatched.Checked) & ", " & _
                   "intCertification = " & CStr(intRatingId) & ", " & _
                   "nvcCertificationCause = '" & SecureSQL(CStr(Microsoft.VisualBasic.Left(txtMPAARatingCause.Text, 255))) & "', " & _
                   "nvcDataProvider = '" & SecureSQL(strDataProviderName) & "', " & _
                   "nvcDataProviderId = '" & SecureSQL(strDataProviderId) & "' " & _
                   "WHERE intId = " & CStr(intId) & ";"

        cnnMovies.Execute(strQuery)

        ' Empty genre if a title was edited
        strQuery = "DELETE FROM tblTitleGenre WHERE intTitle = " & CStr(intId)

        ' Genre links are rebuilt from scratch: all rows for this title are deleted, then one is
        ' inserted per valid genre below.
        cnnMovies.Execute(strQuery)

        ' Genre(s)
        strGenre = txtGenre.Text
        ' txtGenre holds names separated by "|"; "Drama||Comedy|" splits into four pieces, of
        ' which the two empty ones are skipped.
        aryGenre = strGenre.Split(CChar("|"))

        For Each strTemp In aryGenre

            If strTemp <> vbNullString Then

                Dim intGenreId As Integer
                Dim aryTempGenres As ArrayList

                ' The genre list is copied into an ArrayList only to use Contains, which is an
                ' exact, case-sensitive match.
                aryTempGenres = New ArrayList(aryGenres)

                ' Query intGenreId
                If aryTempGenres.Contains(strTemp) Then

                    strQuery = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(strTemp) & "'"

                    ' This closes whichever recordset is still open, from the certification lookup
                    ' on the first pass or the previous genre lookup afterwards.
                    rstMovies.Close()

                    rstMovies.Open(strQuery, cnnMovies)

                    ' A name that passes the list check but has no tblGenres row is skipped
                    ' without a message.
                    If Not rstMovies.EOF Then

                        intGenreId = CInt(rstMovies.Fields("intID").Value)

                        strQuery = "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (" & CStr(intId) & ", " & CStr(intGenreId) & ")"

                        cnnMovies.Execute(strQuery)

                    End If
                Else

                    MsgBox("The genre '" & strTemp & "' is not a valid genre. The genre won't be stored.")

                End If

            End If
        Next

        ' After saving, the movie list is reloaded before the selection is cleared and the cancel
        ' handler resets the editing state.
        cnnMovies.Close()

        ' Update statusbarpanel
        Me.sbpStatus.Text = LocalizationString(10075)

        PopulateCmbMovies()

        cmbMovies.SelectedIndex = -1

        btnCancelEdit_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Doubling single quotes keeps values inside their SQL string literal, and "|" becomes "/", so
    ''' "Rock 'n' Roll|X" yields "Rock ''n'' Roll/X".
    ''' </summary>
    Private Function SecureSQL(ByVal strValue As String)
        SecureSQL = Replace(Replace(strValue, "'", "''"), "|", "/")
    End Function

#Region "Add or Edit Actors"

    Private Sub lstActors_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstActors.SelectedIndexChanged

        ' Selecting an actor loads the name for editing and switches the button caption; with
        ' nothing selected, a click adds a new actor.
        btnAddEditActor.Text = LocalizationString(10076)

        If lstActors.SelectedIndex > -1 Then

            txtActor.Text = CStr(lstActors.Items(lstActors.SelectedIndex))

        Else

            btnAddEditActor.Text = LocalizationString(10028)

        End If

    End Sub

    Private Sub btnAddEditActor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnAddEditActor.Click

        If txtActor.Text <> "" Then

            ' Clearing the selection before replacing the text makes SelectedIndexChanged run its
            ' no-selection branch, so the caption ends on the add text and txtActor is not
            ' reloaded.
            If lstActors.SelectedIndex > -1 Then

                Dim intTemp As Integer
                intTemp = lstActors.SelectedIndex
                lstActors.SelectedIndex = -1
                lstActors.Items(intTemp) = txtActor.Text

                btnAddEditActor.Text = LocalizationString(10028)

            Else

                ' A new actor gets empty entries in the three side lists so their indexes stay
                ' aligned with lstActors; editing a name leaves those entries untouched.
                lstActors.Items.Add(txtActor.Text)

                aryActorDataProviders.Add("")
                aryActorIdentifiers.Add("")
                aryActorCharacters.Add("")

            End If

            txtActor.Text = ""
            lstActors.SelectedIndex = -1

        Else

            MsgBox(LocalizationString(10077))

        End If

    End Sub

    Private Sub btnRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRemove.Click

        If lstActors.SelectedIndex > -1 Then

            Dim intIndex As Integer

            intIndex = lstActors.SelectedIndex

            txtActor.Text = ""
            lstActors.SelectedIndex = -1
            ' The same index is removed from the list box and all three side lists to keep them
            ' aligned.
            lstActors.Items.RemoveAt(intIndex)

            aryActorDataProviders.RemoveAt(intIndex)
            aryActorIdentifiers.RemoveAt(intIndex)
            aryActorCharacters.RemoveAt(intIndex)

        Else

            MsgBox(LocalizationString(10078))

        End If

    End Sub

#End Region

#Region "Job when a movie is added"

    Private Sub AddMovie_Activated(ByVal eventSender As System.Object, _
                                   ByVal eventArgs As System.EventArgs) _
        Handles Me.Activated, Me.Shown

        ' Shown fires once and Activated every time the form gains focus (and not at all without a
        ' window manager), so this flag makes UpgradeDatabase run only the first time either fires.
        If bolFirstLoad Then

            ' The flag is cleared before UpgradeDatabase runs, so an Activated event raised during
            ' the upgrade does not start it again.
            bolFirstLoad = False

            UpgradeDatabase()

        End If

    End Sub

#End Region

    Private Sub LoadDataProviders()

        Dim objConstructor As System.Reflection.ConstructorInfo
        Dim objProvider As Object
        Dim strProviderName, strProviderDescription As String

        ' Load data provider modules
        Dim strFile As String = Dir(GetInstallPath() & "Modules\*.dll")
        ' Dir with a pattern starts the listing and Dir() with no argument returns the next match,
        ' until it returns "".
        While strFile <> ""

            Dim objLibrary As Reflection.Assembly
            Dim aryTypes() As Type

            objLibrary = Reflection.Assembly.LoadFrom(GetInstallPath() & "Modules\" & strFile)

            aryTypes = objLibrary.GetExportedTypes()

            For lngIndex As Long = 0 To UBound(aryTypes)

                objConstructor = aryTypes(lngIndex).GetConstructor(Type.EmptyTypes)

                ' Every exported type with a public parameterless constructor is treated as a
                ' provider; ProviderName and ProviderDescription are called late-bound and the
                ' instance is stored under its provider name.
                If Not objConstructor Is Nothing Then

                    objProvider = objConstructor.Invoke(Type.EmptyTypes)
                    strProviderName = CStr(objProvider.ProviderName())
                    strProviderDescription = CStr(objProvider.ProviderDescription())

                    hshDataProviders.Add(strProviderName, objProvider)

                End If

            Next

            strFile = Dir()

        End While
    End Sub

    ''' <summary>
    ''' Open and check for movie database file
    ''' </summary>
    ''' <returns>path of database</returns>
    ''' <remarks></remarks>
    Private Function OpenDatabase(Optional ByVal bolRetry As Boolean = False) As String

        ' Cancel was not clicked
        If OpenDatabaseFile.ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then

            ' A file was selected
            If OpenDatabaseFile.FileName <> vbNullString Then

                ' Keeps everything up to and including the last separator, so "C:\db\mymovies.mdb"
                ' gives "C:\db\".
                Dim strTemp As String

                ' get folder for file
                strTemp = Microsoft.VisualBasic.Left(OpenDatabaseFile.FileName, InStrRev(OpenDatabaseFile.FileName, IO.Path.DirectorySeparatorChar, , CompareMethod.Binary))

                ' check if folder contains covers and photos folder
                If IO.Directory.Exists(strTemp & "Covers") And IO.Directory.Exists(strTemp & "Photos") Then

                    ' The folder is returned with its trailing separator, so names such as
                    ' "Covers" can be appended directly.
                    Return strTemp

                Else

                    MsgBox(LocalizationString(10444))
                    ' An invalid folder shows a message and reopens the dialog through recursion,
                    ' repeating until a folder with both subfolders is chosen or the user cancels.
                    Return OpenDatabase()

                End If

            Else

                ' Nothing is returned both for an empty file name and for Cancel.
                Return Nothing

            End If

        Else

            Return Nothing

        End If

    End Function

End Class
