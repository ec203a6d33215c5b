' Keeps a Bluetooth serial game controller connected and mirrors its input onto a ViGEm virtual
' Xbox 360 pad. It also draws the pressed inputs over a picture of the pad and copies 128 KiB VMU
' images to and from the device. Load creates the virtual pad, installing the bus driver if it is
' missing, and reopens the last saved port. The connect menu finds the COM port through WMI and
' then calls Handshake. Once connected, ConPort_DataReceived writes each valid 21-byte frame into
' con_data under a lock, and the timer calls InvalidatePad, which compares that frame with
' pcon_data before updating anything. Save and restore detach the DataReceived handler so they can
' read the port directly, and attach it again when they finish.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.IO
Imports InTheHand.Windows.Forms
Imports System.IO.Ports
Imports System.Management
Imports Nefarius.ViGEm.Client
Imports Nefarius.ViGEm.Client.Targets
Imports Nefarius.ViGEm.Client.Targets.Xbox360

Public Class MainForm
    ''' <summary>
    ''' Style index, style bit, message and command constants used by OpenVMUExplorer to embed,
    ''' restyle and maximize the explorer's window.
    ''' </summary>
    Const GWL_STYLE As Integer = (-16)
    Const WS_DLGFRAME As Integer = &H400000
    Const WM_SYSCOMMAND As Integer = &H112
    Const SC_MAXIMIZE As Integer = &HF030
    ''' <summary>
    ''' Counter that each timer tick raises. It goes back to zero on every valid frame, at the start
    ''' of a VMU transfer and in CloseConnection.
    ''' </summary>
    Private padwtchdg As Integer = 0
    ''' <summary>
    ''' Latch so that WriteVMUIcon runs once each time frames start to report a VMU. It is cleared
    ''' when they stop, and on disconnect.
    ''' </summary>
    Private update_icon As Boolean = False
    Private bi As Integer
    Private comPort As String
    ''' <summary>
    ''' Scratch buffer for ConPort_DataReceived. It holds one 21-byte frame (indexes 0 to 20) until
    ''' the checksum passes.
    ''' </summary>
    Private con_rxbf(20) As Byte
    ''' <summary>
    ''' Latest validated frame. The serial event thread writes it and the UI thread reads it, and
    ''' code that needs a consistent frame locks the array itself.
    ''' </summary>
    Private con_data(20) As Byte
    ''' <summary>
    ''' Copy of the last frame that was drawn, used by PadStateChanged to skip redraws when nothing
    ''' has changed.
    ''' </summary>
    Private pcon_data(20) As Byte
    ''' <summary>
    ''' One whole VMU image: 256 blocks of 512 bytes, which is 131072 bytes. Save fills it block by
    ''' block and restore replaces it with the file's contents.
    ''' </summary>
    Private vmu_data(131071) As Byte
    Private bpen As New Pen(Brushes.Black, 3)
    Private darrow As New Bitmap(My.Resources.darrow)
    ''' <summary>
    ''' Both stay Nothing if driver setup fails. InvalidatePad calls VXCon inside a Try, so the pad
    ''' image is still drawn.
    ''' </summary>
    Private ViGEm As ViGEmClient = Nothing
    Private VXCon As IXbox360Controller = Nothing

    ''' <summary>
    ''' user32 entry points used only by OpenVMUExplorer to host the external explorer window inside
    ''' this form.
    ''' </summary>
    Public Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer
    Public Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Auto Function SetWindowLong Lib "user32" (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Auto Function GetWindowLong Lib "user32" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer

    'Load event handler
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConnectMenuItem.ForeColor = Color.Red
        CopyrightLabel.Text = "© " + Now.Year.ToString + " - Jalrano Telveno"
        Text = "DreamConn+ Utility " + My.Application.Info.Version.ToString

        'Initialize a virtual 360 controller
        Try
            ' First attempt. Only VigemBusNotFoundException is handled by the outer Catch, so any
            ' other exception here leaves Load.
            ViGEm = New ViGEmClient()
            VXCon = ViGEm.CreateXbox360Controller()
            VXCon.Connect()
        Catch ex As Exceptions.VigemBusNotFoundException
            ' Chooses the installer that matches the OS bitness. It writes the embedded MSI into
            ' the working directory as a hidden file, runs it, waits for it to close and then
            ' deletes it.
            If Environment.Is64BitOperatingSystem Then
                If Not IO.File.Exists("ViGEmBusSetup_x64.msi") Then
                    IO.File.WriteAllBytes("ViGEmBusSetup_x64.msi", My.Resources.ViGEmBusSetup_x64)
                    IO.File.SetAttributes("ViGEmBusSetup_x64.msi", FileAttributes.Hidden)
                End If
                ' WaitForExit holds form loading until the installer closes, so the retry below
                ' runs against the new driver.
                Process.Start("ViGEmBusSetup_x64.msi").WaitForExit()
                IO.File.Delete("ViGEmBusSetup_x64.msi")
            Else
                If Not IO.File.Exists("ViGEmBusSetup_x86.msi") Then
                    IO.File.WriteAllBytes("ViGEmBusSetup_x86.msi", My.Resources.ViGEmBusSetup_x86)
                    IO.File.SetAttributes("ViGEmBusSetup_x86.msi", FileAttributes.Hidden)
                End If
                Process.Start("ViGEmBusSetup_x86.msi").WaitForExit()
                IO.File.Delete("ViGEmBusSetup_x86.msi")
            End If
            '#####################################################
            Try
                ' A single retry after installing. Another bus-not-found error means the install
                ' did not take, and any other error is reported separately.
                ViGEm = New ViGEmClient()
                VXCon = ViGEm.CreateXbox360Controller()
                VXCon.Connect()
            Catch ex2 As Exceptions.VigemBusNotFoundException
                MsgBox("Driver installation failed!", MsgBoxStyle.Critical, "Error")
            Catch ex3 As Exception
                MsgBox("Virtual controller initialization failed!", MsgBoxStyle.Critical, "Error")
            End Try
        End Try
        '#####################################################

        'Restore the previous connection
        If My.Settings.LastPort <> "" Then
            ' Same connection steps as the connect menu. A failed handshake or any other error
            ' goes quietly through CloseConnection, which resets the UI to disconnected.
            comPort = My.Settings.LastPort
            Try
                If Handshake() = False Then Throw New Exception()
                DevicePicture.Image = Nothing
                ConnectMenuItem.Text = "Connected"
                ConnectMenuItem.ForeColor = Color.Green
                ' The handler is attached only after Handshake, because Handshake reads bytes from
                ' the port itself and would compete with the handler.
                AddHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
                My.Settings.LastPort = comPort
                My.Settings.Save()
            Catch ex As Exception
                CloseConnection()
            End Try
        End If
    End Sub

    'Closing event handler
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Answering No cancels the close and skips all cleanup.
        If MsgBox("Close the application?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Quit") = vbNo Then e.Cancel = True : Exit Sub
        ' Errors while closing the port are swallowed so the virtual controller below is still
        ' released.
        Try : CloseConnection() : Catch : End Try
        Try
            ' The virtual pad is disconnected before the client that owns it is disposed.
            If VXCon Is Nothing = False Then VXCon.Disconnect()
            If ViGEm Is Nothing = False Then ViGEm.Dispose()
        Catch
        End Try
    End Sub

    'Generic timer tick event handler
    Private Sub TickTimer_Tick(sender As Object, e As EventArgs) Handles TickTimer.Tick
        padwtchdg += 1
        'Redraw the pad status image and handle VMU UI elements
        SyncLock con_data
            InvalidatePad()
        End SyncLock
        ' The clock and beeper icons show only while the port is open and byte 1 of the frame is
        ' 33 or 35. The rumble icon needs 34 or 35.
        ClockImage.Visible = (ConPort.IsOpen And (con_data(1) = 33 Or con_data(1) = 35))
        BeeperImage.Visible = (ConPort.IsOpen And (con_data(1) = 33 Or con_data(1) = 35))
        RumbleImage.Visible = (ConPort.IsOpen And (con_data(1) = 34 Or con_data(1) = 35))
    End Sub

    'Data received event handler
    Private Sub ConPort_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        ' Runs on a serial-port worker thread, not the UI thread. It keeps going until the buffer
        ' is empty, and any byte that is not 3 is dropped, which realigns the stream to the next
        ' frame start.
        Do While ConPort.IsOpen AndAlso ConPort.BytesToRead >= 1
            Try
                con_rxbf(0) = CType(ConPort.ReadByte(), Byte)
                ' The other 20 bytes are read with blocking ReadByte calls. A timeout or other
                ' error drops the partial frame, and the loop starts looking for the next 3.
                If con_rxbf(0) = 3 Then 'Device's Read Frame always starts with SOF
                    For i = 1 To 20
                        con_rxbf(i) = CType(ConPort.ReadByte(), Byte)
                    Next
                    ' A frame with byte 3 not equal to 8 is read and then ignored.
                    If con_rxbf(3) = 8 Then 'Check that it's a Read Frame
                        ' With byte 0 equal to 3, CheckUARTFrame XORs bytes 0 to 15 and compares
                        ' the result with byte 16.
                        If CheckUARTFrame(con_rxbf) Then 'Check frame integrity
                            SyncLock con_data
                                ' The frame is copied whole under the lock, so readers never see
                                ' half of an old frame and half of a new one.
                                con_rxbf.CopyTo(con_data, 0) 'Copy received read frame to con_data
                            End SyncLock
                            padwtchdg = 0 'Reset the watchdog
                        End If
                    End If
                End If
            Catch ex As Exception
                'Ewww
            End Try
        Loop
    End Sub

    'Connect/Disconnect menu click event handler
    Private Sub ConnectMenuItem_Click(sender As Object, e As EventArgs) Handles ConnectMenuItem.Click
        'Disconnect
        If ConPort.IsOpen Then CloseConnection() : Exit Sub
        'Show the Bluetooth device dialog
        Dim btd As New SelectBluetoothDeviceDialog() With {.Info = "1. Check your Bluetooth adapter is enabled." + Chr(13) + Chr(10) +
                                                             "2. Check the controller is paired with your PC."}
        ' Only a device named exactly "DreamConn+" is accepted. Any other choice shows the pairing
        ' message.
        If btd.ShowDialog() = DialogResult.OK Then
            If btd.SelectedDevice.DeviceName = "DreamConn+" Then 'BT device name

                'Connect
                ConnectMenuItem.Text = "Connecting..."
                ConnectMenuItem.ForeColor = Color.Blue

                ' An empty string back means no Plug and Play entry matched the address with a COM
                ' port in its caption.
                comPort = GetBluetoothPort(btd.SelectedDevice.DeviceAddress.ToString())
                If comPort = "" Then
                    MsgBox("Could not retrieve a valid connection for the device.", MsgBoxStyle.Exclamation)
                    ConnectMenuItem.Text = "Connect"
                    ConnectMenuItem.ForeColor = Color.Red
                    Exit Sub
                End If
                Try
                    ' If Handshake fails or anything after it throws, the Catch closes the port
                    ' and resets the menu before the power-on hint is shown.
                    If Handshake() = False Then Throw New Exception()
                    DevicePicture.Image = Nothing
                    ConnectMenuItem.Text = "Connected"
                    ConnectMenuItem.ForeColor = Color.Green
                    AddHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
                    My.Settings.LastPort = comPort
                    My.Settings.Save()
                Catch ex As Exception
                    CloseConnection()
                    MsgBox("Please make sure that the controller is powered-ON.", MsgBoxStyle.Exclamation, "Connection failed!")
                End Try
            Else
                MsgBox("No valid device selected." + Chr(13) + Chr(10) +
                       "Please make sure your device is paired.", MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    'Save VMU menu click event handler
    Private Sub SaveVMUMenuItem_Click(sender As Object, e As EventArgs) Handles SaveVMUMenuItem.Click
        Try
            If vmu_sav_dlg.ShowDialog() = DialogResult.OK Then
                VMUProgress.Text = "Waiting..."
                Refresh()
                ' The counter is cleared before the long blocking transfer.
                padwtchdg = 0 'Reset the watchdog

                ' The handler is detached so it cannot take bytes that belong to the transfer, and
                ' leftover pad frames are discarded so the first read is the device's reply.
                RemoveHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
                ConPort.DiscardInBuffer()

                'Sync timing
                If SyncRequest() = True Then
                    VMUProgress.Text = "Reading..."
                    Refresh()

                    Dim retry_count As Integer = 0
                    'Data implosion
                    While True
                        Dim ctr As Byte() = New Byte(6) {}
                        'Read control/data frame
                        For k = 0 To 6
                            ctr(k) = CType(ConPort.ReadByte(), Byte)
                        Next
                        'EXIT FRAME
                        If ctr(0) = AscW("@"c) And ctr(1) = AscW("E"c) And ctr(2) = AscW("X"c) And ctr(3) = AscW("I"c) And ctr(4) = AscW("T"c) Then Exit While
                        'DATA FRAME
                        If ctr(0) = AscW("@"c) And ctr(1) = AscW("W"c) And ctr(2) = AscW("V"c) And ctr(3) = AscW("M"c) And ctr(4) = AscW("U"c) Then
                            'Get the block number
                            Dim block As Byte = ctr(6)
                            ' After "O", the device sends 513 bytes: 512 data bytes and one XOR
                            ' checksum byte.
                            ConPort.Write("O") 'OK to receive data

                            'Receive data
                            Dim rx_data(512) As Byte
                            For k = 0 To 512
                                rx_data(k) = CType(ConPort.ReadByte(), Byte)
                            Next
                            'Validate received data
                            If RxDataIsValid(rx_data) Then
                                'Copy received data to vmu_data offset specified by block
                                For l = 0 To 511
                                    ' The block number picks the 512-byte slot. For example, block
                                    ' 3 fills offsets 1536 to 2047, and block 255 fills offsets
                                    ' 130560 to 131071, the last byte of the image.
                                    vmu_data((block * 512) + l) = rx_data(l)
                                Next
                                VMUProgress.Position = block
                                Refresh()
                                ' "O" after storing and "N" after a checksum mismatch. A rejected
                                ' block is not stored, and retry_count adds up the rejections for
                                ' the final message.
                                ConPort.Write("O") 'All clear to continue sending data
                                ConPort.DiscardInBuffer()
                            Else
                                'Checksum error on device sent data
                                'Send a NACK
                                ConPort.Write("N")
                                ConPort.DiscardInBuffer()
                                retry_count += 1
                            End If
                        End If
                    End While

                    ' The wire order is converted to file order before writing. SwapVMUBytes is
                    ' its own inverse, and restore uses the same call to go back.
                    SwapVMUBytes(vmu_data)
                    File.WriteAllBytes(vmu_sav_dlg.FileName, vmu_data)

                    ' The checksum retry count is shown in the message box title.
                    MsgBox("VMU saved successfully", MsgBoxStyle.Information, "Checksum retries: " & retry_count)
                    VMUProgress.Position = 0
                    VMUProgress.Text = "Idle"
                    Refresh()

                    ' The path is wrapped in quotes so that spaces in it survive as a single
                    ' command-line argument.
                    OpenVMUExplorer("""" + vmu_sav_dlg.FileName + """")

                    ' The handler is attached again only on this success path or in the Catch, so
                    ' pad updates resume either way.
                    AddHandler ConPort.DataReceived, AddressOf ConPort_DataReceived

                Else
                    ' Thrown so the Catch shows the error and reattaches the handler.
                    Throw New Exception("No response from controller")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            VMUProgress.Position = 0
            VMUProgress.Text = "Idle"
            Refresh()
            AddHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
        End Try
    End Sub

    'Restore VMU menu click event handler
    Private Sub RestoreVMUMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreVMUMenuItem.Click
        Try
            If vmu_opn_dlg.ShowDialog() = DialogResult.OK Then

                ' Only files of exactly 131072 bytes, one full image, are accepted, because the
                ' loop below reads all 256 blocks without checking bounds.
                If My.Computer.FileSystem.GetFileInfo(vmu_opn_dlg.FileName).Length <> 131072 Then
                    Throw New Exception("Selected file appears not to be a valid VMU.")
                End If
                ' Replaces the array instead of copying into it. Its length is 131072 because of
                ' the check above.
                vmu_data = IO.File.ReadAllBytes(vmu_opn_dlg.FileName)
                ' Converts file order into the device's wire order before sending.
                SwapVMUBytes(vmu_data)
                'Upsync VMU data to the device
                VMUProgress.Text = "Restoring..."
                Refresh()
                padwtchdg = 0 'Reset the watchdog

                RemoveHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
                ConPort.DiscardInBuffer()

                ' Index of the block being sent, from 0 to 255. It moves forward only when the
                ' device echoes the same number back.
                Dim i As Integer = 0
                Do
                    'Upsync packet - BLOCK WRITE
                    Dim buffer(524) As Byte 'BLOCK WRITE packet buffer (12 header bytes + 512 data bytes + 1 checksum byte = 525)
                    buffer(0) = &H82 'CMD_BLOCKWRITE
                    buffer(1) = &H1 'Control byte
                    buffer(2) = &H0 'Control byte
                    buffer(3) = &HC 'Control byte Length
                    buffer(4) = &H2 'Control byte Phase
                    buffer(5) = &H0 'Length MSB
                    buffer(6) = &H0 'Length
                    buffer(7) = &H0 'Length LSB
                    ' Only the lowest block byte varies. That is enough because the loop ends
                    ' before i goes past 255.
                    buffer(8) = CByte(i) 'Block
                    buffer(9) = &H0 'Block
                    buffer(10) = &H0 'Block
                    buffer(11) = &H0 'Block
                    'Data
                    For k = 0 To 512 - 1
                        ' Block i takes bytes i*512 to i*512+511. For example, i = 2 sends offsets
                        ' 1024 to 1535.
                        buffer(12 + k) = vmu_data((i * 512) + k)
                    Next
                    'Checksum
                    Dim chksm_val As Byte = 0
                    ' XOR of bytes 0 to 523, stored in the last byte (524).
                    For k = 0 To buffer.Length - 2
                        chksm_val = chksm_val Xor buffer(k)
                    Next
                    buffer(buffer.Length - 1) = chksm_val

                    'Send the packet
                    ConPort.DiscardInBuffer()
                    ConPort.Write(buffer, 0, buffer.Length)
                    Try
                        ' Waits for a whole 21-byte frame, so the ReadByte calls below do not stop
                        ' mid-frame. No frame within the read timeout ends the restore with an error.
                        Dim waited As Stopwatch = Stopwatch.StartNew()
                        While ConPort.BytesToRead < 21
                            If waited.ElapsedMilliseconds > ConPort.ReadTimeout Then Throw New TimeoutException("No response from controller")
                            Threading.Thread.Sleep(1)
                        End While
                        ' Reads straight into con_data. The handler is detached, so nothing else
                        ' writes to it during the restore.
                        For j = 0 To 20
                            con_data(j) = CType(ConPort.ReadByte(), Byte)
                        Next
                        ' The same three checks as Handshake: frame start, frame type and XOR
                        ' checksum.
                        If con_data(0) = 3 And con_data(3) = 8 And CheckUARTFrame(con_data) = True Then
                            ' BitConverter reads the pair little-endian, so byte 20 is the low
                            ' byte and byte 19 the high byte of the echoed block number. For
                            ' example, 0 and 5 give 5. Only a matching echo advances i. Any other
                            ' reply resends the same block.
                            If BitConverter.ToInt16({con_data(20), con_data(19)}, 0) = i Then 'Ack block No and increment only on success
                                i += 1
                                Threading.Thread.Sleep(25) 'Increased response timing - saving can be slow.
                            End If
                        End If
                    Catch ex As Exception When TypeOf ex IsNot TimeoutException
                    End Try

                    ' The progress bar shows how many blocks have been acknowledged.
                    VMUProgress.Position = i
                    Refresh()

                    ' Stops after block 255 is acknowledged, which means all 256 blocks have been
                    ' written.
                    If i > 255 Then
                        Exit Do
                    End If
                Loop

                'Send UPSYNC done notification
                UpSyncComplete()

                MsgBox("VMU restored successfully", MsgBoxStyle.Information, "Done")
                VMUProgress.Position = 0
                VMUProgress.Text = "Idle"
                Refresh()

                ' The handler is attached again only after the whole restore has been sent.
                AddHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            VMUProgress.Position = 0
            VMUProgress.Text = "Idle"
            Refresh()
            ' A file refused before the RemoveHandler above leaves the handler attached, so it is
            ' detached first and never subscribed twice.
            RemoveHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
            AddHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
        End Try
    End Sub

    'View VMU menu click event handler
    Private Sub ViewVMUMenuItem_Click(sender As Object, e As EventArgs) Handles ViewVMUMenuItem.Click
        ' An empty path makes OpenVMUExplorer ask for a file first.
        OpenVMUExplorer("")
    End Sub

    'DevicePicture mouse down event handler (for VMU menu)
    Private Sub DevicePicture_MouseDown(sender As Object, e As MouseEventArgs) Handles DevicePicture.MouseDown
        If ConPort.IsOpen Then
            ' Hit box in picture pixels around the VMU slot. DevicePicture_MouseMove uses the same
            ' rectangle, so the two must change together.
            Dim vmu_hit_region As New Rectangle(122, 68, 45, 37)
            If (con_data(1) = 33 Or con_data(1) = 35) And vmu_hit_region.Contains(e.X, e.Y) Then
                VMUMenu.Show(DevicePicture, e.X, e.Y)
            End If
        End If
    End Sub

    'DevicePicture mouse move event handler (for hand cursor over VMU region)
    Private Sub DevicePicture_MouseMove(sender As Object, e As MouseEventArgs) Handles DevicePicture.MouseMove
        If ConPort.IsOpen Then
            Dim vmu_hit_region As New Rectangle(122, 68, 45, 37)
            If (con_data(1) = 33 Or con_data(1) = 35) And vmu_hit_region.Contains(e.X, e.Y) Then
                DevicePicture.Cursor = Cursors.Hand
            Else
                DevicePicture.Cursor = Cursors.Default
            End If
        End If
    End Sub

    'VMU beeper mouse down event handler
    Private Sub BeeperImage_MouseDown(sender As Object, e As MouseEventArgs) Handles BeeperImage.MouseDown
        'Upsync packet - ACTION
        Dim buffer() As Byte = {&H2, &H0, &H1, &HE, &H8, &H0, &H0, &H0, &H0, &H0, &H64, &HC8, &H0}
        ' The packet is zero-padded to 525 bytes, the same length as the block-write packets.
        Dim packet(524) As Byte

        'Sort checksum
        For i = 0 To buffer.Length - 2
            ' Only this handler computes a checksum at run time. The mouse-up packet sends its
            ' last byte as written.
            buffer(12) = buffer(12) Xor buffer(i)
        Next

        For i = 0 To buffer.Length - 1
            packet(i) = buffer(i)
        Next

        ConPort.Write(packet, 0, packet.Length)
    End Sub

    'VMU beeper mouse up event handler
    Private Sub BeeperImage_MouseUp(sender As Object, e As MouseEventArgs) Handles BeeperImage.MouseUp
        'Upsync packet - ACTION
        Dim buffer() As Byte = {&H2, &H0, &H1, &HE, &H8, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H5}
        Dim packet(524) As Byte

        For i = 0 To buffer.Length - 1
            packet(i) = buffer(i)
        Next

        ConPort.Write(packet, 0, packet.Length)
    End Sub

    'VMU clock click event handler
    Private Sub ClockImage_Click(sender As Object, e As EventArgs) Handles ClockImage.Click
        'Upsync packet - TIME SEND
        Dim buffer() As Byte = {&H4, &H0, &H1, &HC, &H8, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H1F, &HC, &H7, &HE1, &H6, &H25, &HD, &H17, &HCE}
        ' Overwrites the date and time fields of the template with the current time. Byte 16 keeps
        ' its initial value.
        buffer(12) = CType(Now.Day, Byte)                               'DAY
        buffer(13) = CType(Now.Month, Byte)                             'MONTH
        ' On Windows, BitConverter.GetBytes is little-endian, so index 1 is the high byte. Byte 14
        ' gets the high byte and byte 15 the low byte; for example, 0x0102 gives 0x01 and 0x02.
        buffer(14) = BitConverter.GetBytes(CType(Now.Year, UInt16))(1)  'YEAR LSB
        buffer(15) = BitConverter.GetBytes(CType(Now.Year, UInt16))(0)  'YEAR MSB
        buffer(17) = CType(Now.Second, Byte)                            'SEC
        buffer(18) = CType(Now.Minute, Byte)                            'MIN
        buffer(19) = CType(Now.Hour, Byte)                               'HOUR
        ' The checksum is computed after all fields are filled in, over bytes 0 to 19, and stored
        ' at byte 20.
        Dim chksum As Byte = 0
        For k = 0 To 19
            chksum = chksum Xor buffer(k)
        Next
        buffer(20) = chksum
        Dim packet(524) As Byte
        For i = 0 To buffer.Length - 1
            packet(i) = buffer(i)
        Next

        ConPort.Write(packet, 0, packet.Length)
        MsgBox("VMU Time Set to" + Chr(13) + Chr(10) & Now(), MsgBoxStyle.Information, "Success")
    End Sub

    'VMU rumble start mouse down event handler
    Private Sub RumbleImage_MouseDown(sender As Object, e As MouseEventArgs) Handles RumbleImage.MouseDown
        'Upsync packet - ACTION
        Dim packet(524) As Byte
        ' The checksum starts at 0, the Byte default, and collects bytes 0 to 11 into byte 12.
        Dim buffer() As Byte = {2, 0, 2, 14, 0, 1, 0, 0, 0, 8, &H50, &H10, 0}

        'Sort checksum
        Dim checksum As Byte
        For i = 0 To buffer.Length - 2
            checksum = checksum Xor buffer(i)
        Next
        buffer(buffer.Length - 1) = checksum

        For i = 0 To buffer.Length - 1
            packet(i) = buffer(i)
        Next

        ConPort.Write(packet, 0, packet.Length)
    End Sub

    'VMU rumble stop mouse up event handler
    Private Sub RumbleImage_MouseUp(sender As Object, e As MouseEventArgs) Handles RumbleImage.MouseUp
        'Upsync packet - ACTION
        Dim buffer() As Byte = {&H2, &H0, &H2, &HE, &H0, &H1, &H0, &H0, &H0, &HF, &H0, &H10, &H10}
        Dim packet(524) As Byte

        For i = 0 To buffer.Length - 1
            packet(i) = buffer(i)
        Next

        ConPort.Write(packet, 0, packet.Length)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    'Establishes a connection to the device
    Private Function Handshake() As Boolean
        ' Up to three attempts. Each one opens the port, waits 200 ms and reads 21 bytes that must
        ' form a valid frame. Reading starts wherever the stream happens to be, so a read that
        ' begins mid-frame fails the check and the next attempt is made.
        ConPort.PortName = comPort
        ' The Try wraps the whole loop, so one exception, such as a read timeout or a failed Open,
        ' ends every attempt and returns False. It can leave the port open, which callers close
        ' through CloseConnection.
        Try
            For i As Integer = 0 To 2
                ConPort.Open()
                ConPort.DiscardInBuffer()
                Threading.Thread.Sleep(200)
                For j As Integer = 0 To 20
                    con_data(j) = CType(ConPort.ReadByte(), Byte)
                Next
                If con_data(0) = 3 And con_data(3) = 8 And CheckUARTFrame(con_data) = True Then
                    Return True
                End If
                ConPort.DiscardInBuffer()
                ConPort.Close()
                Threading.Thread.Sleep(200)
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    'Disconnects from the device
    Private Sub CloseConnection()
        ' The handler is detached before closing so it does not run against a closed port.
        padwtchdg = 0
        RemoveHandler ConPort.DataReceived, AddressOf ConPort_DataReceived
        update_icon = False
        If ConPort.IsOpen Then ConPort.Close()
        ' Clears the first 18 bytes, the span PadStateChanged compares, so the first frame after
        ' reconnecting is treated as a change and redrawn.
        For i = 0 To 17
            pcon_data(i) = 0
        Next
        ConnectMenuItem.Text = "Disconnecting..."
        ConnectMenuItem.ForeColor = Color.Blue
        Refresh()
        ' The "no connection" overlay goes on top of the plain pad background.
        DevicePicture.Image = My.Resources.noconnection
        DevicePicture.BackgroundImage = My.Resources.controller
        ConnectMenuItem.Text = "Connect"
        ConnectMenuItem.ForeColor = Color.Red
    End Sub

    'Retrieves the COM port number from the device address
    Private Function GetBluetoothPort(ByVal deviceAddress As String) As String
        Try
            ' Looks through every Plug and Play entity for one whose PNPDeviceID contains the
            ' Bluetooth address string, then takes the "(COMn)" suffix from its caption. For
            ' example, "Device (COM5)" gives "COM5".
            Dim win32 As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT Caption,PNPDeviceID FROM Win32_PnPEntity")
            For Each Queryobj As ManagementObject In win32.Get()
                If Queryobj.GetPropertyValue("PNPDeviceID").ToString().Contains(deviceAddress) Then
                    Dim caption As String = Queryobj.GetPropertyValue("Caption").ToString()
                    Dim comStartIndex As Integer = caption.LastIndexOf("(COM")
                    ' The first entity that matches and has a COM suffix wins. A suffix at index 0
                    ' does not count as a match.
                    If (comStartIndex > 0) Then
                        Return caption.Substring(comStartIndex).Replace("(", String.Empty).Replace(")", String.Empty)
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
        Return ""
    End Function

    'Checks whether the pad state has changed
    Private Function PadStateChanged() As Boolean
        'Check for changed data
        For i = 0 To 17
            ' Only bytes 0 to 17 are compared. On the first difference all 21 bytes are copied
            ' into pcon_data, so bytes 18 to 20 alone never cause a redraw.
            If pcon_data(i) <> con_data(i) Then
                con_data.CopyTo(pcon_data, 0)
                Return True
            End If
        Next
        'No changed data
        Return False
    End Function

    'Updates and redraws the pad image based on the current incoming data
    Private Sub InvalidatePad()
        If ConPort.IsOpen = True Then
            If PadStateChanged() = True Then
                ' Frame layout used here: bytes 8 and 9 are the triggers, bytes 10 and 11 hold the
                ' button bits, and bytes 14 and 15 are the stick Y and X values.
                Dim r_trigger_val As Integer = con_data(9)
                Dim l_trigger_val As Integer = con_data(8)
                Dim l_stick_x As Integer = con_data(15)
                Dim l_stick_y As Integer = con_data(14)
                ' A one-byte BitArray puts the least significant bit at index 0. Button bits are
                ' active-low, so a 0 bit means pressed, which is why each value is negated below.
                Dim abxy_btns As New Collections.BitArray({con_data(11)})
                Dim startpad_btns As New Collections.BitArray({con_data(10)})

                'Update the virtual controller - bitarray confusion intentional
                Try
                    VXCon.SetButtonState(Xbox360Button.B, Not abxy_btns.Get(1))
                    VXCon.SetButtonState(Xbox360Button.A, Not abxy_btns.Get(2))
                    VXCon.SetButtonState(Xbox360Button.Y, Not startpad_btns.Get(1))
                    VXCon.SetButtonState(Xbox360Button.X, Not startpad_btns.Get(2))
                    VXCon.SetButtonState(Xbox360Button.Start, Not abxy_btns.Get(3))
                    VXCon.SetButtonState(Xbox360Button.Up, Not abxy_btns.Get(4))
                    VXCon.SetButtonState(Xbox360Button.Down, Not abxy_btns.Get(5))
                    VXCon.SetButtonState(Xbox360Button.Left, Not abxy_btns.Get(6))
                    VXCon.SetButtonState(Xbox360Button.Right, Not abxy_btns.Get(7))
                    VXCon.SetSliderValue(Xbox360Slider.LeftTrigger, CType(l_trigger_val, Byte))
                    VXCon.SetSliderValue(Xbox360Slider.RightTrigger, CType(r_trigger_val, Byte))
                    ' The stick rests at 128, and multiplying by 255 scales it to the Short range.
                    ' X = 0 gives -32640 and X = 255 gives 32385. Y is negated so that a raw 0
                    ' becomes up (+32640).
                    VXCon.SetAxisValue(Xbox360Axis.LeftThumbX, CShort((l_stick_x - 128) * 255))
                    VXCon.SetAxisValue(Xbox360Axis.LeftThumbY, CShort(-(l_stick_y - 128) * 255))
                Catch
                End Try

                ' The previous background image is disposed only after the new one is assigned, so
                ' the control never holds a disposed image.
                Dim oldpic As Image = DevicePicture.BackgroundImage

                'Update the device image
                If con_data(1) = 33 Or con_data(1) = 35 Then
                    DevicePicture.BackgroundImage = My.Resources.controllerVMU
                    ' The icon packet goes out once per VMU appearance and not on every frame.
                    If update_icon = False Then
                        update_icon = True
                        WriteVMUIcon()
                    End If
                Else
                    DevicePicture.BackgroundImage = My.Resources.controller
                    update_icon = False
                End If
                oldpic.Dispose()

                ' Repaints the background first. The marks drawn below through CreateGraphics are
                ' not stored and only last until the next repaint.
                DevicePicture.Refresh()

                'Redraw the pressed buttons on the virtual pad image
                Dim ipad As Graphics = DevicePicture.CreateGraphics

                If abxy_btns.Get(1) = False Then ipad.DrawEllipse(bpen, 235, 100, 20, 20)                 'B
                If abxy_btns.Get(2) = False Then ipad.DrawEllipse(bpen, 215, 120, 20, 20)                 'A
                If startpad_btns.Get(1) = False Then ipad.DrawEllipse(bpen, 215, 80, 20, 20)              'Y
                If startpad_btns.Get(2) = False Then ipad.DrawEllipse(bpen, 193, 100, 20, 20)             'X
                If abxy_btns.Get(3) = False Then ipad.FillEllipse(Brushes.Black, 139, 173, 10, 10)        'Start
                If abxy_btns.Get(4) = False Then ipad.FillEllipse(Brushes.Black, 58, 114, 10, 10)         'Up
                If abxy_btns.Get(5) = False Then ipad.FillEllipse(Brushes.Black, 58, 140, 10, 10)         'Down
                If abxy_btns.Get(6) = False Then ipad.FillEllipse(Brushes.Black, 45, 128, 10, 10)         'Left
                If abxy_btns.Get(7) = False Then ipad.FillEllipse(Brushes.Black, 73, 128, 10, 10)         'Right
                'LT value
                If l_trigger_val > 0 Then ipad.DrawImage(darrow, 55, CInt((l_trigger_val / 255) * 25))
                'RT value
                If r_trigger_val > 0 Then ipad.DrawImage(darrow, 225, CInt((r_trigger_val / 255) * 25))
                'L stick
                ipad.FillEllipse(Brushes.Black, New Rectangle(New Point(CInt(59 + ((l_stick_x - 128) / 255) * 30), CInt(64 + ((l_stick_y - 128) / 255) * 30)), New Size(10, 10)))
                ipad.Dispose()
            End If
        End If
    End Sub

    'SYNC with the connected controller
    Private Function SyncRequest() As Boolean

        ' The request is the 7-character ASCII tag, zero-padded to 525 bytes.
        Dim packet(524) As Byte
        packet(0) = AscW("S"c)
        packet(1) = AscW("Y"c)
        packet(2) = AscW("N"c)
        packet(3) = AscW("C"c)
        packet(4) = AscW("V"c)
        packet(5) = AscW("M"c)
        packet(6) = AscW("U"c)

        'Try to sync for N times
        For i As Integer = 0 To 3
            ConPort.Write(packet, 0, packet.Length)

            Dim ctr As Byte() = New Byte(1) {}
            For j = 0 To 1
                ctr(j) = CType(ConPort.ReadByte(), Byte)
            Next
            If ctr(0) = AscW("O"c) And ctr(1) = AscW("K"c) Then
                Return True
            End If
        Next

        Return False
    End Function

    'Finalizes the SYNC state
    Private Sub UpSyncComplete()

        ' A 7-character ASCII tag, zero-padded to 525 bytes like SyncRequest. No reply is read.
        Dim packet(524) As Byte
        packet(0) = AscW("S"c)
        packet(1) = AscW("Y"c)
        packet(2) = AscW("N"c)
        packet(3) = AscW("C"c)
        packet(4) = AscW("E"c)
        packet(5) = AscW("N"c)
        packet(6) = AscW("D"c)

        ConPort.Write(packet, 0, packet.Length)
    End Sub

    'Checks whether UART frame is intact
    Private Function CheckUARTFrame(ByVal data() As Byte) As Boolean
        Dim checksum As Byte = 0
        ' Byte 0 sets the covered length. The XOR covers bytes 0 to 4n+3 and is compared with byte
        ' 4n+4, where n is byte 0. Every caller checks for n = 3 first, so the checksum is byte
        ' 16. A 21-byte array stays in range only for n up to 4.
        For i = 0 To ((data(0) * 4) + 3)
            checksum = checksum Xor data(i)
        Next
        If data((data(0) * 4) + 4) = checksum Then Return True Else Return False
    End Function

    'VMU data checksum check
    Private Function RxDataIsValid(ByVal data() As Byte) As Boolean
        ' Expects 513 bytes: 512 data bytes, then their XOR at index 512.
        Dim chksum As Byte = 0
        For i = 0 To 511
            chksum = chksum Xor data(i)
        Next
        If data(512) = chksum Then Return True Else Return False
    End Function

    'VMU data byte-swapping function (byte-by-byte <-> block-by-block)
    Private Sub SwapVMUBytes(ByRef data() As Byte)
        ' Reverses each 4-byte group in place, so a, b, c, d becomes d, c, b, a. Running it twice
        ' restores the input. It assumes at least 131072 bytes.
        For i = 0 To 131072 - 1 Step 4
            Dim sw As Byte = data(i)
            Dim sw2 As Byte = data(i + 1)
            data(i) = data(i + 3)
            data(i + 3) = sw
            data(i + 1) = data(i + 2)
            data(i + 2) = sw2
        Next
    End Sub

    'Opens the VMU file explorer
    Private Sub OpenVMUExplorer(ByVal vmufile As String)
        ' The embedded explorer is written to the working directory, replacing any file already
        ' there, hidden, started with the quoted path and deleted after it exits.
        Dim filepath As String = "vmuexplorer.exe"
        Try
            If vmufile = "" Then
                If vmu_opn_dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                vmufile = """" + vmu_opn_dlg.FileName + """"
            End If
            If IO.File.Exists(filepath) Then IO.File.Delete(filepath)
            IO.File.WriteAllBytes(filepath, My.Resources.vmuexplorer)
            If IO.File.Exists(filepath) Then
                IO.File.SetAttributes(filepath, FileAttributes.Hidden)

                Dim MyProcess As Process = Process.Start(filepath, vmufile)
                ' WaitForInputIdle lets the explorer create its main window, so MainWindowHandle
                ' can be embedded.
                MyProcess.WaitForInputIdle()

                ' The form grows to hold the embedded window and is centred on the primary screen.
                Me.Width = 1125
                Me.Height = 600
                Me.Left = Screen.PrimaryScreen.Bounds.Width / 2 - Me.Width / 2
                Me.Top = Screen.PrimaryScreen.Bounds.Height / 2 - Me.Height / 2
                SetParent(MyProcess.MainWindowHandle, Me.Handle)
                SendMessage(MyProcess.MainWindowHandle, WM_SYSCOMMAND, SC_MAXIMIZE, 0)
                ' Adds the dialog-frame bit to the child's current style by integer addition.
                SetWindowLong(MyProcess.MainWindowHandle, GWL_STYLE, GetWindowLong(MyProcess.MainWindowHandle, GWL_STYLE) + WS_DLGFRAME)

                ' Blocks the UI thread until the explorer closes, so timer ticks and redraws wait
                ' as well, while serial frames still update con_data on their own thread.
                MyProcess.WaitForExit()

                ' Brings back the normal form size and centres it again.
                Me.Width = 331
                Me.Height = 392
                Me.Left = Screen.PrimaryScreen.Bounds.Width / 2 - Me.Width / 2
                Me.Top = Screen.PrimaryScreen.Bounds.Height / 2 - Me.Height / 2
            End If
            IO.File.Delete(filepath)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub

    'Writes the classic Dreamcast VMU icon data to the VMU
    Private Sub WriteVMUIcon()
        Dim packet(524) As Byte
        ' Copies the classic icon resource into the zero-padded 525-byte packet. The resource must
        ' be no longer than 525 bytes.
        For i = 0 To My.Resources.classicvmu.Length - 1
            packet(i) = My.Resources.classicvmu(i)
        Next i
        ConPort.Write(packet, 0, packet.Length)
    End Sub
End Class
