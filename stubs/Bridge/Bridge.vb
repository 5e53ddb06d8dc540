' Stand-in for the bridge program that Form1 talks to: a window with the title that Form1 looks
' for, answering its messages. The serial device is not rebuilt: standard output is the send line,
' one line a block in hex, and standard input the receive line.
Public Class Bridge
    Inherits Form

    Private ReadOnly registered As New HashSet(Of IntPtr)
    Private started As Boolean = False

    Shared Sub Main()
        Application.Run(New Bridge)
    End Sub

    Public Sub New()
        Text = "SerialMagic Professional - Direct Data Mode"
    End Sub

    ' List this process so that the window can be found, then tell the caller that it is up.
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(User32).TypeHandle)
        Dim receiver As New Thread(AddressOf Receive)
        receiver.IsBackground = True
        receiver.Start(Handle)
        Console.WriteLine("Bridge window is up.")
    End Sub

    ' Send each line read while started to every registered window. This runs on its own thread,
    ' never inside WndProc, whose caller waits for it.
    Private Sub Receive(ByVal own As Object)
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            If started Then
                Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(line)
                Dim cds As New User32.COPYDATASTRUCT
                cds.cbData = bytes.Length
                cds.lpData = Marshal.AllocHGlobal(bytes.Length)
                Marshal.Copy(bytes, 0, cds.lpData, bytes.Length)
                Dim pMem As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(cds))
                Marshal.StructureToPtr(cds, pMem, False)
                Dim windows As IntPtr()
                SyncLock registered
                    windows = registered.ToArray()
                End SyncLock
                For Each window As IntPtr In windows
                    User32.SendMessage(window, User32.WM_COPYDATA, CType(own, IntPtr), pMem)
                Next
                Marshal.FreeHGlobal(cds.lpData)
                Marshal.FreeHGlobal(pMem)
            End If
            line = Console.ReadLine()
        Loop
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case &H8180
                ' Register: remember the window.
                SyncLock registered
                    registered.Add(m.LParam)
                End SyncLock
                m.Result = 0
            Case &H8181
                ' Unregister: 0 if the window was registered.
                SyncLock registered
                    m.Result = If(registered.Remove(m.LParam), 0, 1)
                End SyncLock
            Case &H8182
                ' Start or stop the data flow.
                started = Not started
                m.Result = If(started, &H100, &H200)
            Case &H8185
                ' State.
                m.Result = If(started, &H100, &H200)
            Case User32.WM_COPYDATA
                ' Write the block to the send line.
                Dim cds As User32.COPYDATASTRUCT = CType(Marshal.PtrToStructure(m.LParam, GetType(User32.COPYDATASTRUCT)), User32.COPYDATASTRUCT)
                Dim bytes(cds.cbData - 1) As Byte
                Marshal.Copy(cds.lpData, bytes, 0, cds.cbData)
                Console.WriteLine(BitConverter.ToString(bytes).Replace("-", " "))
                m.Result = 1
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
End Class
