' Stand-in: the Bluetooth devices paired with this PC, which Windows would know. Read from
' paired-devices.txt beside the program, a line per device: "<address> <port> <name>".
Friend Class PairedDevice
    Public Address As String
    Public Port As String
    Public Name As String

    Public Shared Function All() As List(Of PairedDevice)
        Dim file = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "paired-devices.txt")
        Return (From line In IO.File.ReadAllLines(file)
                Let parts = line.Split({" "c}, 3)
                Where parts.Length = 3
                Select New PairedDevice With {.Address = parts(0), .Port = parts(1), .Name = parts(2)}).ToList()
    End Function
End Class
