' Makes string comparisons here case-insensitive and locale-ordered; ProgressForm declares no
' members.
Option Compare Text

Public Class ProgressForm

End Class
