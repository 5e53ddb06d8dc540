' Stand-in for the window messages of Windows (FindWindow and SendMessage of User32) between the
' processes of one X display. Each process that loads this class listens on a loopback port and
' lists itself, by its process id, in a folder for its display.
Public Class User32

    Public Const WM_COPYDATA As Integer = &H4A

    ' The native COPYDATASTRUCT.
    Public Structure COPYDATASTRUCT
        Dim dwData As IntPtr
        Dim cbData As Integer
        Dim lpData As IntPtr
    End Structure

    Private Shared ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "User32-" & Environment.GetEnvironmentVariable("DISPLAY"))
    Private Shared ReadOnly entry As String = Path.Combine(folder, Process.GetCurrentProcess().Id.ToString())
    Private Shared ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    Private Shared ReadOnly wndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    ' List this process and answer the others' requests.
    Shared Sub New()
        listener.Start()
        Directory.CreateDirectory(folder)
        File.WriteAllText(entry, CType(listener.LocalEndpoint, IPEndPoint).Port.ToString())
        Dim accept As New Thread(AddressOf Listen)
        accept.IsBackground = True
        accept.Start()
    End Sub

    ' Find an open form of another process by its exact title; 0 if there is none.
    Public Shared Function FindWindow(ByVal title As String) As IntPtr
        Return New IntPtr(Ask(Sub(writer)
                                  writer.Write(True)
                                  writer.Write(title)
                              End Sub))
    End Function

    ' Run the window's WndProc in the process that holds it and return its result; a
    ' WM_COPYDATA block is copied along.
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim cds As New COPYDATASTRUCT
        Dim block As Byte() = {}
        If msg = WM_COPYDATA Then
            cds = CType(Marshal.PtrToStructure(lParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT)
            ReDim block(cds.cbData - 1)
            Marshal.Copy(cds.lpData, block, 0, cds.cbData)
        End If
        Dim target As Control = Control.FromHandle(hwnd)
        If target IsNot Nothing Then
            Return Deliver(target, hwnd, msg, wParam, lParam, cds.dwData, block)
        End If
        Return CInt(Ask(Sub(writer)
                            writer.Write(False)
                            writer.Write(hwnd.ToInt64())
                            writer.Write(msg)
                            writer.Write(wParam.ToInt64())
                            writer.Write(lParam.ToInt64())
                            writer.Write(cds.dwData.ToInt64())
                            writer.Write(block.Length)
                            writer.Write(block)
                        End Sub))
    End Function

    ' Put a request to each other listed process until one answers it; entries of processes that
    ' are gone are dropped.
    Private Shared Function Ask(ByVal request As Action(Of BinaryWriter)) As Long
        For Each other As String In Directory.GetFiles(folder)
            If other = entry Then Continue For
            Using client As New TcpClient
                Try
                    client.Connect(IPAddress.Loopback, Integer.Parse(File.ReadAllText(other)))
                Catch ex As SocketException
                    File.Delete(other)
                    Continue For
                End Try
                Dim writer As New BinaryWriter(client.GetStream())
                request(writer)
                writer.Flush()
                Dim reader As New BinaryReader(client.GetStream())
                If reader.ReadBoolean() Then Return reader.ReadInt64()
            End Using
        Next
        Return 0
    End Function

    Private Shared Sub Listen()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    ' Answer one request: whether this process holds the window, and the handle or the result.
    Private Shared Sub Serve(ByVal client As TcpClient)
        Using client
            Dim reader As New BinaryReader(client.GetStream())
            Dim target As Control = Nothing
            Dim value As Long
            If reader.ReadBoolean() Then
                Dim title As String = reader.ReadString()
                For Each form As Form In Application.OpenForms
                    If form.Text = title Then target = form
                Next
                If target IsNot Nothing Then value = target.Handle.ToInt64()
            Else
                Dim hwnd As New IntPtr(reader.ReadInt64())
                Dim msg As Integer = reader.ReadInt32()
                Dim wParam As New IntPtr(reader.ReadInt64())
                Dim lParam As New IntPtr(reader.ReadInt64())
                Dim dwData As New IntPtr(reader.ReadInt64())
                Dim block As Byte() = reader.ReadBytes(reader.ReadInt32())
                target = Control.FromHandle(hwnd)
                If target IsNot Nothing Then value = Deliver(target, hwnd, msg, wParam, lParam, dwData, block)
            End If
            Dim writer As New BinaryWriter(client.GetStream())
            writer.Write(target IsNot Nothing)
            writer.Write(value)
        End Using
    End Sub

    ' Run WndProc on the window's own thread; a WM_COPYDATA block lives in this process's memory
    ' until WndProc returns.
    Private Shared Function Deliver(ByVal target As Control, ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal dwData As IntPtr, ByVal block As Byte()) As Integer
        Dim cds As New COPYDATASTRUCT
        If msg = WM_COPYDATA Then
            cds.dwData = dwData
            cds.cbData = block.Length
            cds.lpData = Marshal.AllocHGlobal(block.Length)
            Marshal.Copy(block, 0, cds.lpData, block.Length)
            lParam = Marshal.AllocHGlobal(Marshal.SizeOf(cds))
            Marshal.StructureToPtr(cds, lParam, False)
        End If
        Dim args As Object() = {Message.Create(hwnd, msg, wParam, lParam)}
        target.Invoke(New MethodInvoker(Sub() wndProc.Invoke(target, args)))
        If msg = WM_COPYDATA Then
            Marshal.FreeHGlobal(cds.lpData)
            Marshal.FreeHGlobal(lParam)
        End If
        Return CType(args(0), Message).Result.ToInt32()
    End Function
End Class
