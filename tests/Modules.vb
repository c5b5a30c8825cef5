''' <summary>
''' The data-provider modules, loaded from the install folder's Modules as the programs load them.
''' </summary>
Public Class Modules : Inherits InstalledTest

    <Fact>
    Public Sub MainFormLoadsTheImdbProviderFromModules()
        Using frm As New mymovies.AddMovie
            CallPrivate(frm, "LoadDataProviders")
            Dim hshDataProviders As Hashtable = GetPrivate(frm, "hshDataProviders")
            Assert.Equal(1, hshDataProviders.Count)
            Assert.Equal("renvivan.IMDB", hshDataProviders("DVD-venner.dk").GetType().FullName)
        End Using
    End Sub

End Class
