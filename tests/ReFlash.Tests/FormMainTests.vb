Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading
Imports Xunit

' Drives ReFlash's window as a user does. run.sh test sets up the receiver stand-in (RECEIVER_PORT
' is its port end, RECEIVER_END the device's end) and the bootloader stand-in, which writes out.txt.
Public Class FormMainTests
    Implements IDisposable

    Private ReadOnly port As String = Environment.GetEnvironmentVariable("RECEIVER_PORT")
    Private ReadOnly form As New ReFlash.FormMain
    Private ReadOnly guard As New Windows.Forms.Timer With {.Interval = 5000}

    Public Sub New()
        File.Delete("out.txt")
        form.Show()
        ' A dialog that a test does not expect (an error message) is closed, so the test fails.
        AddHandler guard.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList().ForEach(Sub(f) f.Close())
        guard.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        guard.Dispose()
        form.Close()
    End Sub

    ' A control by its name, late bound (Option Strict Off) so that its own members can be used.
    Private Shared Function Part(owner As Control, name As String) As Object
        Return owner.Controls(name)
    End Function

    ' Answers, from a timer, the modal dialog that the next click brings up over the window.
    Private Shared Sub Answer(reply As Action(Of Object))
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   If Application.OpenForms.Count = 1 Then Return
                                   timer.Stop()
                                   reply(Application.OpenForms(Application.OpenForms.Count - 1))
                               End Sub
        timer.Start()
    End Sub

    Private Sub SelectPort(name As String, baud As String, Optional listed As ArrayList = Nothing, Optional answerNext As Action(Of Object) = Nothing)
        Answer(Sub(dialog)
                   listed?.AddRange(Part(dialog, "ddPort").Items)
                   Part(dialog, "ddPort").SelectedItem = name
                   Part(dialog, "RB_" & baud).Checked = True
                   Part(dialog, If(name Is Nothing, "BCancel", "BOK")).PerformClick()
                   If answerNext IsNot Nothing Then Answer(answerNext)
               End Sub)
        Part(form, "Bconnect").PerformClick()
    End Sub

    Private Function Received(send As String) As String
        Dim receiver As New SerialPort(Environment.GetEnvironmentVariable("RECEIVER_END")) With {.ReadTimeout = 500}
        receiver.Open()
        receiver.DiscardInBuffer()
        Part(form, send).PerformClick()
        Dim got = ""
        Try
            Do
                got &= Chr(receiver.ReadByte())
            Loop
        Catch ex As TimeoutException
        End Try
        receiver.Close()
        Return got
    End Function

    Private Function BootloaderArguments() As String()
        Part(form, "Bstart").PerformClick()
        For wait = 1 To 30
            Thread.Sleep(100)
            If File.Exists("out.txt") AndAlso File.ReadAllText("out.txt").EndsWith(vbLf) Then Return File.ReadAllLines("out.txt")
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub StartShowsTheWindowNotConnected()
        Assert.Equal("Flash Reprogram Utility", form.Text)
        Assert.Equal("Not Connected", Part(form, "TBstatus").Text)
    End Sub

    <Fact>
    Public Sub SelectPortCancelChangesNothingAndOkOpensTheChosenPortAtTheTickedBaud()
        SelectPort(Nothing, "9600")
        Assert.Equal("", Part(form, "TBport").Text)
        Assert.Equal(38400, form.Baud)

        Dim listed As New ArrayList
        SelectPort(port, "9600", listed)
        Assert.Equal(SerialPort.GetPortNames().OrderBy(Function(p) p).ToArray(), listed.ToArray(GetType(String)))
        Assert.Equal(port, Part(form, "TBport").Text)
        Assert.Equal("Port On", Part(form, "TBstatus").Text)
        Assert.Equal(9600, form.Baud)

        ' The port opened last, listed last, is unplugged: Select Port lists one port fewer.
        Process.Start("ln", "-s " & port & " /dev/ttyUSB99").WaitForExit()
        SelectPort("/dev/ttyUSB99", "9600")
        File.Delete("/dev/ttyUSB99")
        SelectPort(Nothing, "9600")
    End Sub

    <Fact>
    Public Sub SelectPortShowsTheErrorOfAPortThatFailsToOpen()
        ' A port that is listed but gone, as an unplugged adapter: a link to nothing.
        Dim gone = "/dev/ttyUSB99", shown As String = Nothing
        Process.Start("ln", "-s /nonexistent " & gone).WaitForExit()
        Dim expected = Assert.ThrowsAny(Of IOException)(Sub() Call New SerialPort(gone).Open()).Message
        Try
            ' Mono's message box keeps its text in msgbox_text.
            SelectPort(gone, "38400", Nothing, Sub(box)
                                                   shown = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                                   box.Close()
                                               End Sub)
        Finally
            File.Delete(gone)
        End Try
        Assert.Equal(expected, shown)
        Assert.Equal("Not Connected", Part(form, "TBstatus").Text)
    End Sub

    <Fact>
    Public Sub HexFileShowsThePickedPathAndCancelLeavesIt()
        Dim path = "/tmp/fw 1.hex", filter As String = Nothing
        File.WriteAllText(path, "")
        For Each pick In {path, Nothing}
            ' Mono's file dialog: its first combo box is the file type, its second the file name.
            Answer(Sub(d)
                       Dim dialog As Form = d, boxes = dialog.Controls.OfType(Of ComboBox)()
                       filter = boxes(0).Text
                       boxes(1).Text = pick
                       dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = If(pick Is Nothing, "Cancel", "Open")).PerformClick()
                   End Sub)
            Part(form, "Bfile").PerformClick()
            Assert.Equal(path, Part(form, "TBfile").Text)
        Next
        Assert.Equal("SUR Firmware Files (*.hex)", filter)
    End Sub

    <Theory>
    <InlineData(True, vbCr)>
    <InlineData(False, "")>
    Public Sub SendReflashCommandSendsEscXAndCrWithAddEolOnlyOnAPort(addEol As Boolean, eol As String)
        Part(form, "CB1").Checked = addEol
        Assert.Equal("", Received("Button1"))
        SelectPort(port, "38400")
        Assert.Equal(ChrW(27) & "x" & eol, Received("Button1"))
        ' Afterwards the port is closed; the form keeps it to itself (a WithEvents property).
        Assert.False(form.GetType().GetProperty("serialPort", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form).IsOpen)
        ' A second click sends nothing more.
        Assert.Equal("", Received("Button1"))
    End Sub

    <Fact>
    Public Sub StartRunsTheBootloaderWithPortBaudAndFile()
        SelectPort(port, "9600")
        Part(form, "TBfile").Text = "/tmp/fw dir/fw 1.hex"
        Assert.Equal({"port=" & port, "baud=9600", "debug=out.txt", "/tmp/fw dir/fw 1.hex"}, BootloaderArguments())
    End Sub

    <Fact>
    Public Sub StartWithNoPortOrNoFileRunsNothing()
        Part(form, "TBfile").Text = "/tmp/fw.hex"
        Assert.Null(BootloaderArguments())
        SelectPort(port, "38400")
        Part(form, "TBfile").Text = ""
        Assert.Null(BootloaderArguments())
    End Sub
End Class
