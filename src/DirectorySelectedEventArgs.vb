''' <summary>
''' Event data holding the full path of the directory node just selected.
''' </summary>
Public Class DirectorySelectedEventArgs
    Inherits System.EventArgs
    Public DirectoryName As String

    Public Sub New(ByVal DirectoryName As String)
        Me.DirectoryName = DirectoryName
    End Sub
End Class
