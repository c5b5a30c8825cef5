''' <summary>
''' Does what the Media Center pages do with collection: lists the data providers, adds a title
''' from the first one and polls it to the end, then prints the Titles focus table.
''' </summary>
Module Example

    Sub Main()
        Dim objCollection As New MyMovies.collection
        Dim strProviders As String = objCollection.GetDataProviderNames()
        Console.WriteLine("Data providers: " & strProviders)

        objCollection.AddTitle(Split(strProviders, "|")(0), "1001", True, "", 0)
        Do Until objCollection.AddTitleFinished()
            Console.WriteLine(objCollection.AddTitleProcessDescription())
            Threading.Thread.Sleep(500)
        Loop
        Console.WriteLine(If(objCollection.AddTitleFailed(), "The title was not added.", objCollection.AddTitleProcessDescription()))

        objCollection.GetFocusTable("Titles", "Titles", "nvcLocalTitle", "ASC", "", "", 4, 0, bolRestricted:=False)
        Console.WriteLine(objCollection.GetFocusTableHTML())
    End Sub

End Module
