' Stand-in for the ViGEm client, which talks to a Windows kernel driver for virtual pads (not
' served). The bus is always present; each call on the virtual pad is printed as a line on
' standard output, naming the control and its value.
Namespace Nefarius.ViGEm.Client
    ''' <summary>
    ''' Unlike the ViGEm client, whose constructor throws VigemBusNotFoundException when the bus
    ''' driver is absent, this stub never throws that exception.
    ''' </summary>
    Public Class ViGEmClient
        Implements IDisposable

        Public Function CreateXbox360Controller() As Targets.IXbox360Controller
            Return New Targets.Xbox360Controller()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Console.WriteLine("ViGEm client disposed")
        End Sub
    End Class
End Namespace

Namespace Nefarius.ViGEm.Client.Exceptions
    Public Class VigemBusNotFoundException
        Inherits Exception
    End Class
End Namespace

Namespace Nefarius.ViGEm.Client.Targets
    Public Interface IXbox360Controller
        Sub Connect()
        Sub Disconnect()
        Sub SetButtonState(button As Xbox360.Xbox360Button, pressed As Boolean)
        Sub SetSliderValue(slider As Xbox360.Xbox360Slider, value As Byte)
        Sub SetAxisValue(axis As Xbox360.Xbox360Axis, value As Short)
    End Interface

    Friend Class Xbox360Controller
        Implements IXbox360Controller

        ''' <summary>
        ''' Connect only prints a line here; the ViGEm controller plugs a virtual pad into the bus.
        ''' </summary>
        Public Sub Connect() Implements IXbox360Controller.Connect
            Console.WriteLine("Xbox360 connected")
        End Sub

        Public Sub Disconnect() Implements IXbox360Controller.Disconnect
            Console.WriteLine("Xbox360 disconnected")
        End Sub

        Public Sub SetButtonState(button As Xbox360.Xbox360Button, pressed As Boolean) Implements IXbox360Controller.SetButtonState
            Console.WriteLine("Xbox360 " & button.ToString() & " " & pressed.ToString())
        End Sub

        Public Sub SetSliderValue(slider As Xbox360.Xbox360Slider, value As Byte) Implements IXbox360Controller.SetSliderValue
            Console.WriteLine("Xbox360 " & slider.ToString() & " " & value.ToString())
        End Sub

        Public Sub SetAxisValue(axis As Xbox360.Xbox360Axis, value As Short) Implements IXbox360Controller.SetAxisValue
            Console.WriteLine("Xbox360 " & axis.ToString() & " " & value.ToString())
        End Sub
    End Class
End Namespace

Namespace Nefarius.ViGEm.Client.Targets.Xbox360
    Public Enum Xbox360Button
        A
        B
        X
        Y
        Start
        Up
        Down
        Left
        Right
    End Enum

    Public Enum Xbox360Slider
        LeftTrigger
        RightTrigger
    End Enum

    Public Enum Xbox360Axis
        LeftThumbX
        LeftThumbY
    End Enum
End Namespace
