Public Class StartTests
    <Fact>
    Sub StartShowsVersionYearAndConnectsTheVirtualPad()
        Using rig As New Rig(withController:=False)
            Dim form = rig.Open()
            Assert.Equal("DreamConn+ Utility " + GetType(MainForm).Assembly.GetName().Version.ToString(), form.Text)
            Assert.Contains(Date.Now.Year.ToString(), form.CopyrightLabel.Text)
            Assert.Equal(Color.Red, form.ConnectMenuItem.ForeColor)
            ' Compared through ToArgb because a named Color such as DimGray never equals the
            ' unnamed color GetPixel returns, even when the values match.
            Assert.Equal(Color.DimGray.ToArgb(), CType(form.DevicePicture.Image, Bitmap).GetPixel(5, 5).ToArgb())
            Assert.Contains("Xbox360 connected", rig.Printed.ToString())
        End Using
    End Sub

    <Fact>
    Sub QuitAsksAndNoKeepsTheWindowOpen()
        Using rig As New Rig(withController:=False)
            Dim form = rig.Open()
            rig.Reply = "No"
            form.Close()
            Assert.Equal({"Quit|Close the application?"}, rig.Dialogs)
            Assert.True(form.Visible)
            rig.Reply = "Yes"
            form.Close()
            Assert.True(Rig.Pump(Function() form.IsDisposed))
            Assert.Contains("Xbox360 disconnected", rig.Printed.ToString())
        End Using
    End Sub

    <Fact>
    Sub StartReconnectsToTheLastPort()
        Using rig As New Rig()
            Dim form = rig.Open(lastPort:="COM7")
            Assert.Equal("Connected", form.ConnectMenuItem.Text)
            Assert.Equal(Color.Green, form.ConnectMenuItem.ForeColor)
        End Using
    End Sub
End Class
