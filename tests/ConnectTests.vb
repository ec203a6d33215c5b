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
            DreamConn_Utility.My.MySettings.Default.Reload()
            Assert.Equal("COM7", DreamConn_Utility.My.MySettings.Default.LastPort)
        End Using
    End Sub

    <Fact>
    Sub ConnectFailsWhenTheControllerIsSilent()
        Using rig As New Rig(withController:=False)
            Dim form = rig.Open()
            rig.Connect()
            Assert.Equal("Connection failed!|Please make sure that the controller is powered-ON.", rig.Dialogs.Last())
            Assert.Equal("Connect", form.ConnectMenuItem.Text)
            Assert.False(form.ConPort.IsOpen)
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
            Assert.Equal(Color.DimGray.ToArgb(), CType(form.DevicePicture.Image, Bitmap).GetPixel(5, 5).ToArgb())
        End Using
    End Sub
End Class
