' Routes byte traffic either through a serial port or over a TCP connection behind one set of
' open, close, read and write calls. Each of those calls picks its path by whether Port holds the
' text "TCP/IP". Callers set Port plus either the serial settings or IP_Address and IP_Port, then
' open, read or write, and close. The Boolean results of open, Write and Read are True on failure
' and False on success.
Imports System.IO.Ports
Imports System.Net.Sockets

Public Class Connection
    Public serialPort As New SerialPort
    ''' <summary>
    ''' Set, with networkStream, only by a successful TCP open; the TCP branches of the other
    ''' methods go through them.
    ''' </summary>
    Private tcpClient As TcpClient
    Private networkStream As NetworkStream

    Public Port As String
    Public BaudRate As UInt32 = 57600
    Public DataBits As UInt32 = 8
    Public Parity As Parity = IO.Ports.Parity.None
    Public StopBits As StopBits = IO.Ports.StopBits.One
    Public IP_Address As String
    Public IP_Port As Integer

    ''' <summary>
    ''' Adds "NONE" first when asked, then each serial port name the machine reports, then "TCP/IP",
    ''' the text the other methods test Port against. If nothing was added, "NONE" is added anyway
    ''' so the list is never empty.
    ''' </summary>
    Public Sub Generate_List(ByRef list As ComboBox, ByVal NonePossibility As Boolean, ByVal TCPIP_possibility As Boolean)
        If NonePossibility Then list.Items.Add("NONE")

        For index As Integer = 0 To My.Computer.Ports.SerialPortNames.Count - 1
            list.Items.Add(My.Computer.Ports.SerialPortNames.Item(index))
        Next
        If TCPIP_possibility Then list.Items.Add("TCP/IP")
        If list.Items.Count = 0 Then
            list.Items.Add("NONE")
        End If
    End Sub

    ''' <summary>
    ''' Serial settings are applied only here, so changes to the public fields take effect on the
    ''' next open.
    ''' </summary>
    Public Function open() As Boolean
        If Port = "TCP/IP" Then
            Dim tcpclnt As New TcpClient
            Try
                tcpclnt.Connect(IP_Address, IP_Port)
                tcpClient = tcpclnt
                networkStream = tcpClient.GetStream()
            Catch ex As Exception
                tcpclnt.Close()
                Return True
            End Try
        Else
            Try
                serialPort.PortName = Port
                serialPort.BaudRate = BaudRate
                serialPort.Parity = Parity
                serialPort.DataBits = DataBits
                serialPort.StopBits = StopBits

                serialPort.Open()
            Catch ex As Exception
                Return True
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reports failure as &amp;HFF and success as 0.
    ''' </summary>
    Public Function close() As Byte
        If Port = "TCP/IP" Then
            Try
                tcpClient.Close()
            Catch ex As Exception
                Return &HFF
            End Try
        Else
            Try
                serialPort.Close()
            Catch ex As Exception
                Return &HFF
            End Try
        End If
        Return &H0
    End Function

    Public Function Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Boolean
        If Port = "TCP/IP" Then
            If networkStream.CanWrite Then
                networkStream.Write(buffer, offset, count)
            Else
                Return True
            End If
        Else
            Try
                serialPort.Write(buffer, offset, count)
            Catch ex As Exception
                Return True
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' On TCP, reads up to 1000 bytes at offset, so the array needs that much room, and returns
    ''' True when the stream cannot read or has nothing waiting. On serial, buffer is replaced by an
    ''' array of BytesToRead plus one elements, so 5 waiting bytes give indices 0 to 5, and count
    ''' becomes the bytes actually read.
    ''' </summary>
    Public Function Read(ByRef buffer() As Byte, ByVal offset As Integer, ByRef count As UInt32) As Boolean
        If Port = "TCP/IP" Then
            If networkStream.CanRead And networkStream.DataAvailable Then
                count = networkStream.Read(buffer, offset, 1000)
            Else
                Return True
            End If
        Else
            Try
                '' Se non ci sono bytes nel buffer non legge
                count = serialPort.BytesToRead
                If count <> 0 Then
                    ReDim buffer(count)
                    count = serialPort.Read(buffer, offset, count)
                End If
            Catch ex As Exception
                Return True
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns 0 both when no byte is waiting and when the byte read is 0.
    ''' </summary>
    Public Function Read1byte() As Byte
        Dim temp(0) As Byte
        If Port = "TCP/IP" Then
            If networkStream.CanRead And networkStream.DataAvailable Then
                Return networkStream.ReadByte()
            Else
                Return 0
            End If
        Else
            If serialPort.BytesToRead <> 0 Then
                serialPort.Read(temp, 0, 1)
                Return temp(0)
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Drops waiting input; the result is never assigned, so it is always False.
    ''' </summary>
    Public Function Clear() As Boolean
        Dim length As Integer
        Dim temp(0) As Byte

        If Port = "TCP/IP" Then
            If networkStream.CanRead And networkStream.DataAvailable Then
                length = tcpClient.Available
                ReDim temp(length)
                networkStream.Read(temp, 0, length)
            End If
        Else
            Try
                serialPort.DiscardInBuffer()
            Catch ex As Exception

            End Try
        End If

    End Function

End Class
