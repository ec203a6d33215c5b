' Stand-in for the VMU explorer program that the utility embeds and starts on a card file: a window
' that shows the path of the file named by its first argument, its size in bytes and in 512-byte
' blocks, and ends when it is closed.
Public Class ExplorerForm
    Inherits Form

    Public Sub New(path As String)
        Text = "VMU Explorer - " + IO.Path.GetFileName(path)
        ClientSize = New Size(420, 90)
        Dim size = New IO.FileInfo(path).Length
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(10),
                                     .Text = path + vbCrLf + size.ToString() + " bytes, " + (size \ 512).ToString() + " blocks of 512"})
    End Sub

    <STAThread>
    Public Shared Sub Main(args As String())
        Application.Run(New ExplorerForm(args(0)))
    End Sub
End Class
