Public Class PadTests
    <Fact>
    Sub PadIsShownAndMirroredToTheVirtualPad()
        Using rig As New Rig("A START LT=255 SX=0 SY=255")
            Dim form = rig.OpenConnected()
            Dim printed = rig.Printed.ToString()
            ' The expected axis values fit X = (SX−128)×255 = −32640 and Y = (128−SY)×255 =
            ' −32385. B is false because only A and START were named.
            For Each line In {"Xbox360 A True", "Xbox360 B False", "Xbox360 Start True", "Xbox360 LeftTrigger 255", "Xbox360 RightTrigger 0",
                              "Xbox360 LeftThumbX -32640", "Xbox360 LeftThumbY -32385"}
                Assert.Contains(line + Environment.NewLine, printed)
            Next
            Assert.True(form.ClockImage.Visible AndAlso form.BeeperImage.Visible AndAlso form.RumbleImage.Visible)
            Assert.Equal(Color.PaleTurquoise.ToArgb(), CType(form.DevicePicture.BackgroundImage, Bitmap).GetPixel(5, 5).ToArgb())
            ' Half a second of further frames still gives one icon write, so the icon goes out
            ' once per connection rather than once per frame.
            Rig.Pump(Function() False, 0.5)
            Assert.Equal(1, rig.SaidCount("icon: VMU icon written"))
        End Using
    End Sub

    'A frame: start byte 3, slots 35, 8, buttons of byte 11 (a clear bit is pressed), stick centred.
    Friend Shared Function Frame(buttons11 As Byte) As Byte()
        Dim f As Byte() = {3, 35, 0, 8, 1, 0, 0, 0, 0, 0, &HFF, buttons11, 0, 0, 128, 128, 0, 0, 0, &HFF, &HFF}
        For i = 0 To 15
            f(16) = f(16) Xor f(i)
        Next
        Return f
    End Function

    <Fact>
    Sub DataReceivedTakesGoodFramesOnly()
        Using rig As New Rig()
            Dim form = rig.OpenConnected()
            ' The controller is stopped so that its own frames don't mix with the bytes written by
            ' hand.
            rig.StopController()
            rig.RaiseDataReceived()
            Dim bad = Frame(&HDF) 'Down
            bad(16) = bad(16) Xor CByte(1)
            Dim bytes = {CByte(&H55), CByte(7)}.Concat(Frame(&HFD)).Concat(bad).ToArray() 'noise, then B
            Using peer As New FileStream("controller-link", FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
                peer.Write(bytes, 0, bytes.Length)
            End Using
            ' All 44 bytes must sit in the port's buffer so that one handler call sees the noise
            ' and both frames together.
            Assert.True(Rig.Pump(Function() form.ConPort.BytesToRead = bytes.Length))
            ' Clearing the output leaves only what this handler call prints to be checked.
            rig.Printed.GetStringBuilder().Clear()
            rig.RaiseDataReceived()
            Rig.Pump(Function() False, 0.3)
            Assert.Contains("Xbox360 B True", rig.Printed.ToString())
            Assert.DoesNotContain("Xbox360 Down True", rig.Printed.ToString())

            ' The test passes if the handler copes with a closed port without throwing.
            form.ConPort.Close() 'the port closes while a DataReceived event is on its way
            rig.RaiseDataReceived()
        End Using
    End Sub

    <Fact>
    Sub VmuAreaOpensTheVmuMenu()
        Using rig As New Rig()
            Dim form = rig.OpenConnected()
            ' (130, 80) lies in the VMU area and (20, 20) outside it. Only inside does the cursor
            ' become a hand and a press open the menu.
            Rig.Raise(form.DevicePicture, "OnMouseMove", Rig.Mouse(130, 80))
            Assert.Equal(Cursors.Hand, form.DevicePicture.Cursor)
            Rig.Raise(form.DevicePicture, "OnMouseDown", Rig.Mouse(130, 80))
            Assert.True(form.VMUMenu.Visible)
            form.VMUMenu.Close()
            Rig.Raise(form.DevicePicture, "OnMouseMove", Rig.Mouse(20, 20))
            Rig.Raise(form.DevicePicture, "OnMouseDown", Rig.Mouse(20, 20))
            Assert.Equal(Cursors.Default, form.DevicePicture.Cursor)
            Assert.False(form.VMUMenu.Visible)
        End Using
    End Sub

    <Fact>
    Sub BeeperClockAndRumbleReachTheController()
        Using rig As New Rig()
            Dim form = rig.OpenConnected()
            ' Mouse down and mouse up each send one command, so the expected list holds two beeper
            ' and two rumble conditions, in that order.
            For Each icon In {form.BeeperImage, form.RumbleImage}
                Rig.Raise(icon, "OnMouseDown", Rig.Mouse(5, 5))
                Rig.Raise(icon, "OnMouseUp", Rig.Mouse(5, 5))
            Next
            Rig.Raise(form.ClockImage, "OnClick", EventArgs.Empty)
            Assert.StartsWith("Success|VMU Time Set to", rig.Dialogs.Last())
            Assert.True(Rig.Pump(Function() rig.SaidCount("clock:") = 1))
            Assert.Equal({"beeper: condition 00-00-64-C8", "beeper: condition 00-00-00-00", "rumble: condition 00-08-50-10", "rumble: condition 00-0F-00-10"},
                         rig.SaidLines("beeper").Concat(rig.SaidLines("rumble")))
            Assert.StartsWith("clock: set to " + Date.Today.ToString("yyyy-MM-dd"), rig.SaidLines("clock:").Single())
        End Using
    End Sub
End Class
