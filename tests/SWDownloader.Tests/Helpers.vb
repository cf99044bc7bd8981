
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes every message box the code under test opens and keeps its text; answers a file dialog
''' by typing FileToOpen and pressing Open, as a user would, or with no file by pressing Cancel.
''' </summary>
Public Class DialogHelper
    Implements IDisposable

    Public Texts As New List(Of String)
    Private ReadOnly FileToOpen As String
    Private ReadOnly Handled As New HashSet(Of Form)
    Private Running As Boolean = True
    Private ReadOnly Worker As New Threading.Thread(AddressOf Watch)

    Public Sub New(Optional ByVal fileToOpen As String = Nothing)
        Me.FileToOpen = fileToOpen
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    Private Sub Watch()
        Do While Running
            Threading.Thread.Sleep(100)
            Try
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Handled.Contains(dialog) Then Continue For
                    Select Case dialog.GetType().Name
                        Case "MessageBoxForm"
                            Handled.Add(dialog)
                            SyncLock Texts
                                Texts.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                            End SyncLock
                            dialog.BeginInvoke(New MethodInvoker(AddressOf dialog.Close))
                        Case "DialogForm"
                            Handled.Add(dialog)
                            dialog.BeginInvoke(New MethodInvoker(Sub() Answer(dialog)))
                    End Select
                Next
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal dialog As Form)
        Dim controls As New List(Of Control)
        Dim pending As New Stack(Of Control)
        pending.Push(dialog)
        Do While pending.Count > 0
            Dim control As Control = pending.Pop()
            controls.Add(control)
            For Each child As Control In control.Controls
                pending.Push(child)
            Next
        Loop
        If FileToOpen Is Nothing Then
            CType(controls.First(Function(c) TypeOf c Is Button AndAlso c.Text = "Cancel"), Button).PerformClick()
            Return
        End If
        controls.First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = FileToOpen
        CType(controls.First(Function(c) TypeOf c Is Button AndAlso c.Text = "Open"), Button).PerformClick()
    End Sub

    Public Function AllTexts() As String
        SyncLock Texts
            Return String.Join(vbLf, Texts)
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns once the watcher has stopped, so it takes no message box of the next helper's.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Running = False
        Worker.Join()
    End Sub
End Class

Public Module TestFiles
    Public ReadOnly OutputFolder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' A new working folder as the program runs in: the shipped Projects folder and settings file,
    ''' and the test data beside them. It becomes the current directory.
    ''' </summary>
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "swdl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Projects"))
        File.Copy(Path.Combine(OutputFolder, "Projects", "sw28069.xml"), Path.Combine(folder, "Projects", "sw28069.xml"))
        File.Copy(Path.Combine(OutputFolder, "SW_Downloader.ini"), Path.Combine(folder, "SW_Downloader.ini"))
        For Each data As String In Directory.GetFiles(Path.Combine(OutputFolder, "data"))
            File.Copy(data, Path.Combine(folder, Path.GetFileName(data)))
        Next
        Environment.CurrentDirectory = folder
        Return folder
    End Function

    Public Function ReadMemory(ByVal fileName As String) As DSP_Memory
        Dim memory As New DSP_Memory
        Dim reader As New StreamReader(fileName)
        If Path.GetExtension(fileName) = ".mcs" Then
            Assert.False(IntelHEXTool.IntelHEXTool_Reader(reader, memory))
        Else
            Assert.False(MotorolaHEXTool.Reader(reader, memory))
        End If
        reader.Close()
        Return memory
    End Function

    ''' <summary>
    ''' The DSP stand-in on a free loopback port, serving in the background.
    ''' </summary>
    Public Function StartStandIn(ByRef port As Integer) As DspStandIn.Board
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim board As New DspStandIn.Board
        Dim server As New Threading.Thread(Sub() board.Run(listener))
        server.IsBackground = True
        server.Start()
        Return board
    End Function

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Asserts that actual has expected's blocks and, in them, its words.
    ''' </summary>
    Public Sub AssertSameImage(ByVal expected As DSP_Memory, ByVal actual As DSP_Memory)
        Assert.Equal(expected.Start_Addresses, actual.Start_Addresses)
        Assert.Equal(expected.End_Addresses, actual.End_Addresses)
        For block As Integer = 0 To expected.Start_Addresses.Count - 1
            For address As UInt32 = expected.Start_Addresses(block) To expected.End_Addresses(block)
                Assert.Equal(expected.Buffer(address), actual.Buffer(address))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Asserts that the board holds every word of memory at its address.
    ''' </summary>
    Public Sub AssertHolds(ByVal board As DspStandIn.Board, ByVal memory As DSP_Memory)
        For block As Integer = 0 To memory.Start_Addresses.Count - 1
            For address As UInt32 = memory.Start_Addresses(block) To memory.End_Addresses(block)
                Assert.Equal(memory.Buffer(address), board.Flash(address))
            Next
        Next
    End Sub
End Module
