' Opens a serial port chosen in a connect dialog, lets the user pick a .hex firmware file, and
' launches an external bootloader program with the port, baud and file path as arguments. The
' connect handler stores the port name and baud in fields that the start handler reads, and the
' list index that the next connect dialog reuses. The start handler closes any open port first, so
' the port is released before the bootloader is launched. Button1 sends an "x" command through
' SURcommand, which flushes input, sends an escape sync character and reads one reply, then sends
' the command characters one at a time.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Threading
Imports System.IO.Ports

Namespace ReFlash
Public Class FormMain
    Public Baud As Integer = 38400
    Dim WithEvents serialPort As New SerialPort
    Dim comPort As String
    Dim HexFile As String

    Dim status As String = ""
    Dim comsel As Short = -1

    Dim syncChar As String = "0"

    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        status = "Not Connected"
        TBstatus.Text = status
        Me.Refresh()
    End Sub
    Private Sub Bconnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bconnect.Click
        Dim cd As New connectForm
        Dim cnt As Integer = 0

        Dim buff As String
        Dim right1 As String

        Dim oneport As String
        ' A port name whose last character is not a digit loses that one character, so "COM3x" is
        ' listed as "COM3"; only one trailing character is ever removed.
        For Each oneport In System.IO.Ports.SerialPort.GetPortNames()
            buff = oneport
            right1 = VB.Right(buff, 1)
            If right1 > "9" Or right1 < "0" Then
                buff = VB.Left(buff, Len(buff) - 1)  'chop off unwanted char at end
            End If
            cd.ddPort.Items.Add(buff)
            cnt = cnt + 1
        Next

        If cnt = 0 Then
            MessageBox.Show("No Serial Ports Available!")
            Return
        End If
        cd.ddPort.Sorted = True

        ' comsel is -1 until a connect succeeds, and an index past the end of the rebuilt, sorted
        ' list falls back to the first entry.
        If comsel = -1 Or comsel >= cd.ddPort.Items.Count Then
            cd.ddPort.SelectedIndex = 0
        Else
            cd.ddPort.SelectedIndex = comsel
        End If
        cd.ShowDialog()

        If cd.DialogResult = DialogResult.OK Then
            If serialPort.IsOpen Then
                serialPort.Close()
            End If
            ' If neither radio button is checked, Baud keeps its previous value, which is 38400 at
            ' start.
            If cd.RB_38400.Checked Then Baud = 38400
            If cd.RB_9600.Checked Then Baud = 9600

            comPort = cd.ddPort.Text
            Try
                With serialPort
                    .PortName = cd.ddPort.Text
                    .BaudRate = Baud
                    .Parity = Parity.None
                    .DataBits = 8
                    .StopBits = StopBits.One
                    .ReadBufferSize = 1000
                    .ReadTimeout = 1000
                    .WriteTimeout = 1000
                    .Handshake = Handshake.None

                    serialPort.Open()
                End With
            Catch ex As Exception
                status = "Error"
                MessageBox.Show(ex.Message)
                Exit Sub
            End Try
            comsel = cd.ddPort.SelectedIndex
            TBport.Text = cd.ddPort.Text

            TBstatus.Text = "Port On"
            Me.Refresh()

        End If
    End Sub
    Private Sub Bfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bfile.Click

        Dim hx As String
        Dim ofd As New OpenFileDialog

        Try
            ofd.Filter = "SUR Firmware Files (*.hex)|*.hex"
            ofd.DefaultExt = ".hex"

            If ofd.ShowDialog <> DialogResult.OK Then Exit Sub

            hx = ofd.FileName
            If hx = "" Then Exit Sub
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
        TBfile.Text = hx
    End Sub

    Private Sub Bstart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bstart.Click

        If serialPort.IsOpen Then
            serialPort.Close()
            Thread.Sleep(1000)
        End If

        Dim cmd, hx As String

        ' The quotes keep a file path containing spaces together as one argument.
        hx = """" & TBfile.Text & """"

        If comPort = "" Or TBfile.Text = "" Then Exit Sub

        ' For example, COM3 at 9600 gives the startup folder path followed by the bootloader name,
        ' then port=COM3 baud=9600 debug=out.txt and the quoted hex path.
        cmd = "\ccsbootloader.exe " & "port=" & comPort & " baud=" & Baud & " debug=out.txt " & hx
        cmd = Application.StartupPath & cmd

        Try
            ' The bootloader starts minimized with focus, and Shell returns without waiting for it.
            Shell(cmd, AppWinStyle.MinimizedFocus)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub


    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If comPort <> "" And serialPort.IsOpen Then

            serialPort.DiscardInBuffer() ' flush any input first so we do not confuse
            SURcommand("x")

            If serialPort.IsOpen Then
                serialPort.Close()
            End If


        End If

    End Sub
    Private Sub SURcommand(ByVal command As String)
        ' The 100 ms pauses separate the flush, the sync write and the reply read, which waits up
        ' to the 1000 ms ReadTimeout; a timeout is ignored.
        Thread.Sleep(100)
        serialPort.DiscardInBuffer() ' flush any input first so we do not confuse

        Thread.Sleep(100)
        serialPort.Write(Chr(27)) ' sync character

        Thread.Sleep(100)
        Dim switch As Byte
        Try
            switch = serialPort.ReadChar()
        Catch
        End Try

        Dim startchar As Short
        ' Each character goes out in its own write with a 50 ms gap; an empty command sends only
        ' the sync.
        For startchar = 1 To Len(command)
            serialPort.Write(command, startchar - 1, 1)
            Thread.Sleep(50)
        Next

        If CB1.Checked Then
            serialPort.Write(vbCr)  'add EOL
        End If

    End Sub

End Class
End Namespace
