Public Class ConnectTests
    <Fact>
    Sub ConnectTakesOnlyTheControllerAndSavesItsPort()
        Using rig As New Rig()
            Dim form = rig.Open()
            rig.Device = "Headset"
            rig.Connect()
            Assert.Contains("No valid device selected.", rig.Dialogs.Last())
            Assert.Equal("Connect", form.ConnectMenuItem.Text)

            rig.Device = "DreamConn+"
            rig.Connect()
            Assert.Equal("Connected", form.ConnectMenuItem.Text)
            Assert.Equal(Color.Green, form.ConnectMenuItem.ForeColor)
            ' Reload reads the stored settings back, so this checks that LastPort was saved rather
            ' than only set in memory. COM7 is the link name that Rig lays.
            DreamConn_Utility.My.MySettings.Default.Reload()
            Assert.Equal("COM7", DreamConn_Utility.My.MySettings.Default.LastPort)
        End Using
    End Sub

    <Fact>
    Sub ConnectFailsWhenTheControllerIsSilentAndRetriesAfterABadFrame()
        Using rig As New Rig(withController:=False)
            Dim form = rig.Open()
            rig.Connect()
            Assert.Equal("Connection failed!|Please make sure that the controller is powered-ON.", rig.Dialogs.Last())
            Assert.Equal("Connect", form.ConnectMenuItem.Text)
            Assert.False(form.ConPort.IsOpen)

            ' Flipping the low bit of byte 16, the XOR checksum, makes the frame fail its check
            ' while everything else stays well formed.
            Dim bad = PadTests.Frame(&HFF)
            bad(16) = bad(16) Xor CByte(1)
            ' The task plays the controller for two openings of the port within one Connect. Each
            ' time it waits for the port to open, lets it settle 50 ms, writes one frame, then
            ' waits for the port to close. The bad frame meets the first try and the good frame
            ' the retry.
            Dim peer = Task.Run(Sub()
                                    Using link As New FileStream("controller-link", FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
                                        For Each frame In {bad, PadTests.Frame(&HFF)} 'one for each opening of the port
                                            Threading.SpinWait.SpinUntil(Function() form.ConPort.IsOpen, 5000)
                                            Threading.Thread.Sleep(50)
                                            link.Write(frame, 0, frame.Length)
                                            Threading.SpinWait.SpinUntil(Function() Not form.ConPort.IsOpen, 3000)
                                        Next
                                    End Using
                                End Sub)
            rig.Connect()
            ' Waiting here ensures both frames were written before the result is checked.
            peer.Wait()
            Assert.Equal("Connected", form.ConnectMenuItem.Text)
        End Using
    End Sub

    <Fact>
    Sub ConnectWhileConnectedDisconnects()
        Using rig As New Rig()
            Dim form = rig.OpenConnected()
            Assert.True(form.ConPort.IsOpen)
            rig.Connect()
            Assert.False(form.ConPort.IsOpen)
            Assert.Equal("Connect", form.ConnectMenuItem.Text)
            Assert.Equal(Color.Red, form.ConnectMenuItem.ForeColor)
            ' Pixel (5, 5) of the device picture is dim grey once the link is down.
            Assert.Equal(Color.DimGray.ToArgb(), CType(form.DevicePicture.Image, Bitmap).GetPixel(5, 5).ToArgb())
        End Using
    End Sub
End Class
