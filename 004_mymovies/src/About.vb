' Shows the About window with a version label built from the assembly version; clicking the form
' closes it, and clicking the donate picture opens a donation web page.
Imports System.Reflection

Public Class About

   Private Sub About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
      Me.Close()
   End Sub

   Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Dim version As String
      version = Assembly.GetExecutingAssembly().GetName().Version.ToString()
      ' Format new version string
      ' convert 250 to 2.50
      version = Integer.Parse(version.Replace(".", "")) / 10 - 100
      version = version.Insert(1, ".")
      lblVersion.Text = "My Movies - Version " + version
   End Sub

   Private Sub picDonate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picDonate.Click
      AddMovie.OpenWebPage("https://www.paypal.com/xclick/business=donate%40owner.example&item_name=My+Movies&item_number=1&no_note=1&tax=0")
   End Sub
End Class
