''' <summary>
''' 001's collection where it reaches the machine: the drives, through the WMI stand-in.
''' </summary>
Public Class MachineJobs : Inherits InstalledTest

    <Fact>
    Public Sub DrivesAreTypedAndNoDiscDriveIsFound()
        Dim objCollection As New MyMovies.collection
        ' The root file system is this machine's one local disk, and it has no disc drive.
        Assert.Equal("Local Disk", objCollection.Drive_GetType("/"))
        Assert.Equal("", objCollection.DVDDrives())
        Assert.Equal(-1, objCollection.IsValidDVD("/"))
    End Sub

End Class
