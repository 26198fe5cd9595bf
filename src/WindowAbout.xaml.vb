''' <summary>
''' Shows the program's title, version and platform; MainWindow fills the texts before ShowDialog.
''' </summary>
Public Class WindowAbout

End Class
