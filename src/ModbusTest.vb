''' <summary>
''' Opens a TCP/IP link to the configured IP and port, sets the DSP address to 0, calls BRB_Trigger
''' on it and closes the link.
''' </summary>
Public Class ModbusTest
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim IP_Address As String = ""
        Dim IP_Port As String = ""
        ' The link goes where SW_Downloader.ini's IP and IP_PORT point.
        SettingsLoad()
        SettingsGetParameter("IP", IP_Address)
        SettingsGetParameter("IP_PORT", IP_Port)
        GlobalVariables.Port.Port = "TCP/IP"
        GlobalVariables.Port.IP_Address = IP_Address
        GlobalVariables.Port.IP_Port = IP_Port
        GlobalVariables.Port.open()
        GlobalVariables.DSP.Set_DSP_Address(0)
        GlobalVariables.DSP.BRB_Trigger()
        GlobalVariables.Port.close()
    End Sub
End Class
