Public Class ModbusTest
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        GlobalVariables.Port.Port = "TCP/IP"
        GlobalVariables.Port.IP_Address = "192.168.4.1"
        GlobalVariables.Port.IP_Port = 1413
        GlobalVariables.Port.open()
        ' The DSP address is set to 0 before the trigger is sent over this connection.
        GlobalVariables.DSP.Set_DSP_Address(0)
        GlobalVariables.DSP.BRB_Trigger()
        GlobalVariables.Port.close()
    End Sub
End Class
