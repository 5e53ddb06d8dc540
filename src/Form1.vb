Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' This form talks to the bridge only through synchronous SendMessage calls on the UI thread, so
''' the form waits until the bridge window has handled each message.
''' </summary>
Public Class Form1

    ' DirectDataDemo sends data to serial port through SerialMagic Direct Data interface.

    ' This sample requires VB.Net
    ' Sample tested on XP


    ' Register to SerialMagic Direct Data
    Private Declare Auto Function FindWindow Lib "User32" (<MarshalAs(UnmanagedType.LPTStr)> ByVal className As String, ByVal WindowsName As String) As IntPtr

    ' Send message to SerialMagic's window
    Private Declare Auto Function SendMessage Lib "User32" (ByVal hwnd As IntPtr, _
    ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    ''' <summary>
    ''' This overload carries this form's handle in wParam, as WM_COPYDATA expects; the Integer
    ''' overload is used where wParam is 0.
    ''' </summary>
    Private Declare Auto Function SendMessage Lib "User32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    ' Memory functions
    Private Declare Auto Function LocalAlloc Lib "Kernel32" (ByVal flags As Integer, ByVal size As Integer) As IntPtr
    Private Declare Auto Function LocalFree Lib "Kernel32" (ByVal p As IntPtr) As UIntPtr

    ''' <summary>
    ''' Windows copies the block described by a COPYDATASTRUCT into the receiving process only for
    ''' the duration of SendMessage, so sent buffers need to live just until the call returns.
    ''' </summary>
    Public Const WM_COPYDATA As Integer = &H4A

    ' Define Msg ID to send data to SerilMagic
    Private Const WM_SM_REGISTER As Integer = &H8180
    ''' <summary>
    ''' These IDs lie in the WM_APP range and must match the values the bridge window listens for.
    ''' </summary>
    Private Const WM_SM_UNREGISTER As Integer = &H8181
    Private Const ERROR_SUCCESS As Integer = 0
    Private Const WM_SM_STARTSTOP As Integer = &H8182
    Private Const WM_SM_GETSTATE As Integer = &H8185

    Private Const SM_RESULT_STARTED As Integer = &H100
    Private Const SM_RESULT_STOPPED As Integer = &H200
    ''' <summary>
    ''' LPTR gives fixed, zero-filled memory, so the returned value is usable directly as a pointer.
    ''' </summary>
    Private Const LPTR As Integer = 64

    ''' <summary>
    ''' Set only after a successful register reply and cleared by unregister; sending is refused
    ''' while it is False.
    ''' </summary>
    Private bRegistered As Boolean = False

    ' Initial.
    Public Sub New()
        MyBase.New()
        ' Create dialog box.
        InitializeComponent()
    End Sub

    ' Handle load event.
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Initial variable.
        bRegistered = False
    End Sub

    Public Sub InitializeForm()
        InitializeComponent()
    End Sub

    ' This structure defines the data to be passed.
    Public Structure COPYDATASTRUCT
        ''' <summary>
        ''' Field order and types must match the native COPYDATASTRUCT, because PtrToStructure and
        ''' StructureToPtr copy it field by field; dwData is pointer-sized so the layout holds on 32
        ''' and 64 bit.
        ''' </summary>
        Dim dwData As IntPtr ' Don't care
        Dim cbData As Integer ' Size of the data being passed
        Dim lpData As IntPtr ' The data to copy (max size is 64KB)
    End Structure

    Sub RespondToMessage(ByVal x As Integer, ByVal y As Integer)
        ' Move the Mouse Location into the Title Bar for display.
        Text = "X = " & x.ToString & ", Y= " & y.ToString
    End Sub

    Private Sub registerMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles registerMenuItem.Click
        ' Register to SerialMagic application.

        Dim hSerialMagic As IntPtr
        Dim nRet As Integer = -1

        ' Search for SerialMagic window.
        logListBox.Items.Add("Searching for SerialMagic window:")
        ' A null class name matches any window class with this exact title; the lookup is repeated
        ' on each action instead of keeping the handle.
        hSerialMagic = FindWindow(Nothing, "SerialMagic Professional - Direct Data Mode")
        If (hSerialMagic <> IntPtr.Zero) Then

            ' Display message.
            logListBox.Items.Add(" - SerialMagic was found.")
            logListBox.Items.Add("Registering to SerialMagic:")

            ' Send register message to serial magic.
            nRet = SendMessage(hSerialMagic, WM_SM_REGISTER, 0, Handle)
            ' The form's handle in lParam identifies it to the bridge, and zero means the bridge
            ' accepted it.
            If nRet = ERROR_SUCCESS Then
                logListBox.Items.Add(" - success.")
                bRegistered = True
            Else
                logListBox.Items.Add(" - fail.")
            End If
        Else
            logListBox.Items.Add(" - SerialMagic wasn't found.")
        End If

        ' Scroll to last line of log list.
        logListBox.SelectedIndex = logListBox.Items.Count - 1
    End Sub

    Private Sub unregisterMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles unregisterMenuItem.Click
        ' Unregister to SerialMagic application.

        Dim hSerialMagic As IntPtr = IntPtr.Zero
        Dim nRet As Integer = -1

        ' Search for SerialMagic window.
        hSerialMagic = FindWindow(Nothing, "SerialMagic Professional - Direct Data Mode")
        If (hSerialMagic <> IntPtr.Zero) Then

            ' Send unregister message to serial magic.
            logListBox.Items.Add("Unregistering to SerialMagic:")
            nRet = SendMessage(hSerialMagic, WM_SM_UNREGISTER, 0, Handle)
            If nRet = ERROR_SUCCESS Then
                logListBox.Items.Add(" - success.")
                bRegistered = False
            Else
                logListBox.Items.Add(" - fail.")
            End If
        Else
            logListBox.Items.Add(" - SerialMagic wasn't found.")
        End If

        ' Scroll to last line of log list.
        logListBox.SelectedIndex = logListBox.Items.Count - 1
    End Sub

    Sub CopyData(ByRef m As Message)
        ' Handle copy data message.

        Dim cds As COPYDATASTRUCT = CType(Marshal.PtrToStructure(m.LParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT)
        Dim strMsg As String
        Dim bytes As Byte()
        ' Zero-length messages are ignored; lpData is only valid while this message is handled, so
        ' the bytes are copied out first.
        If (cds.cbData > 0) Then

            ' Display message.
            strMsg = "Have incoming data:" + cds.cbData.ToString
            logListBox.Items.Add(strMsg)

            ' The array has cbData + 1 elements, but only the first cbData bytes are filled and
            ' decoded.
            ReDim bytes(cds.cbData)

            ' Copy incoming data to bytes array.
            Marshal.Copy(cds.lpData, bytes, 0, cds.cbData)

            ' Display incoming data.
            strMsg = System.Text.Encoding.ASCII.GetString(bytes, 0, cds.cbData)
            logListBox.SelectedIndex = logListBox.Items.Add(strMsg)

        End If
    End Sub

    Private Sub exitMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitMenuItem.Click
        ' Handle exit menu.

        Me.Close()
    End Sub

    Private Sub aboutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aboutMenuItem.Click
        ' Handle about menu.
        AboutForm.ShowDialog()
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As Message)
        ' Hand Window proc

        ' Handle copy data message.
        Select Case (msg.Msg)

            Case WM_COPYDATA
                ' Incoming data is logged first, then the default handler still runs.
                CopyData(msg)
        End Select


        ' Call default handler.
        MyBase.WndProc(msg)

    End Sub

    ''' <summary>
    ''' True only when the window is found and replies SM_RESULT_STARTED; a missing window counts as
    ''' stopped.
    ''' </summary>
    Private Function GetAppState() As Boolean
        ' Check SerialMagic state.

        ' Search for SerialMagic window.
        Dim hSerialMagic As IntPtr = IntPtr.Zero
        Dim bStarted As Boolean = False

        hSerialMagic = FindWindow(Nothing, "SerialMagic Professional - Direct Data Mode")
        If (hSerialMagic <> IntPtr.Zero) Then
            Dim nRet As Integer = 0

            ' Send start stop message.
            nRet = SendMessage(hSerialMagic, WM_SM_GETSTATE, 0, Handle)
            If nRet = SM_RESULT_STARTED Then
                bStarted = True
            End If
        End If

        Return bStarted
    End Function

    Private Sub startMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles startMenuItem.Click
        ' Start or stop SerialMagic data.

        Dim hSerialMagic As IntPtr = IntPtr.Zero
        Dim nRet As Integer = -1

        ' Search for SerialMagic window.
        hSerialMagic = FindWindow(Nothing, "SerialMagic Professional - Direct Data Mode")
        If (hSerialMagic <> IntPtr.Zero) Then

            ' Send start stop message.
            nRet = SendMessage(hSerialMagic, WM_SM_STARTSTOP, 0, Handle)
            If nRet = SM_RESULT_STARTED Then
                logListBox.Items.Add(" - started.")
            ElseIf nRet = SM_RESULT_STOPPED Then
                logListBox.Items.Add(" - stopped.")
            Else
                logListBox.Items.Add(" - fail.")
            End If
        Else
            logListBox.Items.Add(" - SerialMagic wasn't found.")
        End If

        ' Scroll to last line of log list.
        logListBox.SelectedIndex = logListBox.Items.Count - 1

        ' Change menu item state.
        If (GetAppState()) Then
            ' The caption follows a fresh state query, not the toggle reply above.
            startMenuItem.Text = "Stop"
        Else
            startMenuItem.Text = "Start"
        End If

    End Sub

    Private Sub sendMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sendMenuItem.Click
        ' Send data.

        If (Not bRegistered) Then
            logListBox.SelectedIndex = logListBox.Items.Add("Application wasn't registered to SerialMagic")
            Return
        End If

        ' Empty input is rejected before any memory is allocated.
        If (dataTextBox.Text = "") Then
            logListBox.SelectedIndex = logListBox.Items.Add("Nothing to send to SerialMagic")
            Return
        End If

        Dim hSerialMagic As IntPtr = IntPtr.Zero
        hSerialMagic = FindWindow(Nothing, "SerialMagic Professional - Direct Data Mode")

        ' Check serial magic window.
        If (hSerialMagic = IntPtr.Zero) Then
            logListBox.SelectedIndex = logListBox.Items.Add("SerialMagic wasn't found:")
            Return
        End If

        logListBox.SelectedIndex = logListBox.Items.Add("Send data to SerialMagic:")
        Dim pMem As IntPtr = IntPtr.Zero
        Dim pData As IntPtr = IntPtr.Zero
        Dim nRet As Integer

        If (HexCheckBox.Checked) Then

            ' HEX data format.

            ' Get byte data from input.
            Dim strBytes() As String = dataTextBox.Text.Split(" ")
            ' For "0A FF 1" this gives three tokens, sent as bytes 0A, FF, 01 with cbData 3.
            Dim bytes(strBytes.Length) As Byte

            For i As Integer = 0 To strBytes.Length - 1
                Try
                    ' A token that is not hex or is above FF, such as "100", throws and stops the
                    ' send.
                    bytes(i) = Convert.ToByte(strBytes(i), 16)
                Catch
                    ' Display message.
                    logListBox.Items.Add("Invalid input format")
                    Return
                End Try
            Next

            ' Copy byte data to global memory block.
            pData = LocalAlloc(LPTR, strBytes.Length)
            Marshal.Copy(bytes, 0, pData, strBytes.Length)

            ' Initialize and allocate data to send.
            Dim cds As New COPYDATASTRUCT
            cds.dwData = IntPtr.Zero
            cds.cbData = strBytes.Length
            cds.lpData = pData

            ' Copy structure to global memory block.
            pMem = LocalAlloc(LPTR, Marshal.SizeOf(cds))
            ' fDeleteOld is False because pMem is freshly allocated and holds no earlier
            ' structure.
            Marshal.StructureToPtr(cds, pMem, False)
        Else


            ' Default format.
            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(dataTextBox.Text)

            ' Copy byte data to global memory block.
            pData = LocalAlloc(LPTR, bytes.Length + 1)
            ' The block is one byte longer and zero-filled, so the text ends with a zero byte that
            ' cbData does not count; "AB" gives a 3-byte block with cbData 2.
            Marshal.Copy(bytes, 0, pData, bytes.Length)

            ' Initialize and allocate data to send.
            Dim cds As New COPYDATASTRUCT
            cds.dwData = IntPtr.Zero
            cds.cbData = bytes.Length
            cds.lpData = pData

            ' Copy structure to global memory block.
            pMem = LocalAlloc(LPTR, Marshal.SizeOf(cds))
            Marshal.StructureToPtr(cds, pMem, False)
        End If

        ' Send data message to SerialMagic.
        nRet = SendMessage(hSerialMagic, WM_COPYDATA, Handle, pMem)
        ' A receiver that accepts WM_COPYDATA returns 1.
        If nRet = 1 Then
            logListBox.SelectedIndex = logListBox.Items.Add("- success.")
        Else
            logListBox.SelectedIndex = logListBox.Items.Add("- fail.")
        End If

        ' Release global memory block.
        LocalFree(pData)
        ' Both blocks are freed only after SendMessage has returned, when the receiver's copy is
        ' no longer in use.
        LocalFree(pMem)

    End Sub
End Class
