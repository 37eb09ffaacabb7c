Imports System.Windows.Forms
Imports QualeLor

' Finds and opens the board, sets up a C51 bridge, prints its replies, then shows the
' TP_Error dialog until Exit is clicked.
Module Program
    <STAThread>
    Sub Main()
        Dim present As Boolean
        Dim bridge As New UBRG_Bridge(present)
        Console.WriteLine("Board present: " & present & ", deviceNo: " & bridge.deviceNo)
        bridge.Open(bridge.deviceNo, True)
        bridge.BridgeType = UBRG_Bridge.BRIGDETYPE.C51
        bridge.SetUBRGInterface({2})
        Console.WriteLine("Firmware version: " & BitConverter.ToString(bridge.GetFirmwareVersion()))
        Console.WriteLine("Power pin voltage: " & BitConverter.ToString(bridge.Get_power_pin_voltage()))

        Dim dialog As New TP_Error()
        dialog.UBRGBridge = bridge
        AddHandler dialog.FromExit, Sub() Application.ExitThread()
        Application.Run(dialog)
        bridge.Open(bridge.deviceNo, False)
        Console.WriteLine("Board closed.")
    End Sub
End Module
