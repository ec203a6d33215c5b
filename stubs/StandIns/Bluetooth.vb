' Stand-in for 32feet's Bluetooth device picker (not served, and there is no Bluetooth adapter
' here): a dialog that shows Info and the paired devices, with OK and Cancel.
Namespace InTheHand.Windows.Forms
    Public Class SelectBluetoothDeviceDialog
        Public Property Info As String
        Public Property SelectedDevice As InTheHand.Net.Sockets.BluetoothDeviceInfo

        Public Function ShowDialog() As DialogResult
            Dim devices = PairedDevice.All()
            Using picker As New Form With {.Text = "Select Bluetooth Device", .ClientSize = New Size(320, 220),
                                           .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent}
                Dim list As New ListBox With {.Location = New Point(8, 52), .Size = New Size(304, 124)}
                list.Items.AddRange((From d In devices Select d.Name + " (" + d.Address + ")").ToArray())
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(156, 186)}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 186)}
                picker.Controls.AddRange({New Label With {.Text = Info, .Location = New Point(8, 8), .Size = New Size(304, 40)}, list, ok, cancel})
                picker.AcceptButton = ok
                picker.CancelButton = cancel
                Dim result = picker.ShowDialog()
                If result = DialogResult.OK AndAlso list.SelectedIndex >= 0 Then
                    Dim device = devices(list.SelectedIndex)
                    SelectedDevice = New InTheHand.Net.Sockets.BluetoothDeviceInfo With {.DeviceName = device.Name, .DeviceAddress = device.Address}
                    Return result
                End If
                Return DialogResult.Cancel
            End Using
        End Function
    End Class
End Namespace

Namespace InTheHand.Net.Sockets
    Public Class BluetoothDeviceInfo
        Public Property DeviceName As String
        ''' <summary>
        ''' DeviceAddress is a String in this stub, while 32feet's BluetoothDeviceInfo gives the
        ''' address as a BluetoothAddress.
        ''' </summary>
        Public Property DeviceAddress As String
    End Class
End Namespace
