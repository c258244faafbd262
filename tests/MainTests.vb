Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' The program's jobs, each through the form as the program's start shows it, with the adapter
' stand-in answering on loopback; App.config points the broadcast at 127.255.255.255.
Public Class MainTests
    Implements IDisposable

    ''' <summary>
    ''' The form under test, set by Show and disposed by Dispose after each test.
    ''' </summary>
    Private form As main
    Private adapters As Process

    ''' <summary>
    ''' Runs once, before any test builds a form, so the display is opened and closed by
    ''' System.Drawing before the first form connects.
    ''' </summary>
    Shared Sub New()
        StartDrawing()
    End Sub

    ''' <summary>
    ''' The result of WaitFor is not checked here: if "Program Loaded" never shows within five
    ''' seconds, the test goes on and its own assertions fail.
    ''' </summary>
    Private Sub Show(ByVal shown As main)
        form = shown
        form.Show()
        WaitFor(Function() form.log.Text.Contains("Program Loaded"))
    End Sub

    Private Sub Scan(ByVal rows As Integer)
        form.scan_button.PerformClick()
        Assert.True(WaitFor(Function() form.ip_list.Items.Count = rows), "rows listed: " & form.ip_list.Items.Count)
    End Sub

    Private Function Rows() As String()
        Return form.ip_list.Items.Cast(Of String)().OrderBy(Function(row) row).ToArray()
    End Function

    ' One stand-in adapter at 127.0.0.2, scanned and selected.
    Private Sub SelectOneAdapter()
        adapters = StartAdapters("127.0.0.2")
        Show(New main())
        Scan(1)
        form.ip_list.SelectedIndex = 0
    End Sub

    Private Sub StopAdapters()
        If adapters IsNot Nothing AndAlso Not adapters.HasExited Then
            adapters.Kill()
            adapters.WaitForExit()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopAdapters()
        If form IsNot Nothing Then form.Dispose()
    End Sub

    <Fact>
    Public Sub Start_ShowsTheMainFormWithProgramLoaded()
        ' The form comes from OnCreateMainForm, as the program's start would make it.
        Show(New StartedApplication().CreateMainForm())
        Assert.Contains("Program Loaded", form.log.Text)
    End Sub

    <Fact>
    Public Sub Scan_ListsEachAnsweringAdapterOnce()
        adapters = StartAdapters("127.0.0.2", "127.0.0.3")
        Show(New main())
        Scan(2)
        Dim expected() As String = {
            "127.0.0.2 | 255.0.0.0 | 1 | 500k | 02-00-00-00-00-01 | Static IP | F0101",
            "127.0.0.3 | 255.0.0.0 | 2 | 800k | 02-00-00-00-00-02 | DHCP Active | F0102"}
        Assert.Equal(expected, Rows())
        Assert.Equal("1 scan(s) and 2 Ethernet-CAN Adapter(s) found", form.status_text.Text)

        ' Three broadcasts a scan, and a second scan: once all twelve answers are in, each
        ' adapter still stands once.
        form.scan_button.PerformClick()
        ' Twelve occurrences of the text split the log into 13 pieces.
        WaitFor(Function() form.log.Text.Split({"New message received"}, StringSplitOptions.None).Length = 13)
        Assert.Equal(expected, Rows())
        Assert.Equal("2 scan(s) and 2 Ethernet-CAN Adapter(s) found", form.status_text.Text)
    End Sub

    <Fact>
    Public Sub Scan_AnswerFromAnotherAddress_IsLoggedNotListed()
        Show(New main())
        Using listener As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp),
              sender As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            listener.Bind(New IPEndPoint(IPAddress.Parse("127.255.255.255"), 30689))
            sender.Bind(New IPEndPoint(IPAddress.Parse("127.0.0.9"), 30689))
            form.scan_button.PerformClick()
            Dim scanner As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            ' The call blocks until the scan broadcast arrives, and it fills scanner with the
            ' form's endpoint, to which the answer is sent.
            listener.ReceiveFrom(New Byte(99) {}, scanner)

            Dim answer(41) As Byte
            answer(17) = 1
            IPAddress.Parse("127.0.0.8").GetAddressBytes().CopyTo(answer, 23)
            IPAddress.Parse("255.0.0.0").GetAddressBytes().CopyTo(answer, 27)
            sender.SendTo(answer, scanner)
        End Using

        Assert.True(WaitFor(Function() form.log.Text.Contains("wrong IP")))
        Assert.Contains("IP from IP header : 127.0.0.9IP from Adapter config : 127.0.0.8", form.log.Text)
        Assert.Empty(form.ip_list.Items)
    End Sub

    <Fact>
    Public Sub SelectAdapter_FillsTheFields_AndShowsUpdateFirmwareOnlyBesideEflash()
        adapters = StartAdapters("127.0.0.2", "127.0.0.3")
        Show(New main())
        Scan(2)
        ' Whether the firmware button is visible follows the current directory, so the directory
        ' is changed and then restored in Finally.
        Dim start As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = Folder
            form.ip_list.SelectedItem = Rows()(1)
            Assert.Equal({"127.0.0.3", "127.0.0.3", "255.0.0.0", "2", "800k"},
                         {form.select_text.Text, form.ip_text.Text, form.mask_text.Text, form.axis_text.Text, form.baud_text.SelectedItem})
            Assert.True(form.use_dhcp.Checked)
            Assert.True(form.update_button.Enabled)
            Assert.True(form.but_update_firmware.Visible)

            Environment.CurrentDirectory = Path.GetTempPath()
            form.ip_list.SelectedItem = Rows()(0)
            Assert.Equal("500k", form.baud_text.SelectedItem)
            Assert.False(form.use_dhcp.Checked)
            Assert.False(form.but_update_firmware.Visible)
        Finally
            Environment.CurrentDirectory = start
        End Try
    End Sub

    <Fact>
    Public Sub UpdateSetup_SendsEverySetting_AndTheRowComesBackWithThem()
        SelectOneAdapter()
        form.ip_text.Text = "127.0.0.7"
        form.mask_text.Text = "255.255.0.0"
        form.axis_text.Text = "42"
        form.baud_text.SelectedItem = "1000k"
        form.use_dhcp.Checked = True
        form.update_button.PerformClick()

        Dim updated As String = "127.0.0.7 | 255.255.0.0 | 42 | 1000k | 02-00-00-00-00-01 | DHCP Active | F0101"
        Assert.True(WaitFor(Function() form.ip_list.Items.Contains(updated)), form.log.Text)
        Assert.Equal({updated}, Rows())
    End Sub

    <Fact>
    Public Sub UpdateSetup_AdapterThatDoesNotAnswer_StopsAfterConnecting()
        SelectOneAdapter()
        StopAdapters()
        form.update_button.PerformClick()

        ' The log is checked right after the click with no wait, so the failed connection must be
        ' logged before PerformClick returns.
        Assert.Contains("Could NOT connect to adapter with IP address 127.0.0.2", form.log.Text)
        Assert.DoesNotContain("Sending IP Address", form.log.Text)
    End Sub

    <Fact>
    Public Sub IsValidIP_AcceptsDottedAddressesOnly()
        Show(New main())
        For Each address As String In {"127.0.0.2", "1.0.0.0", "255.255.255.255"}
            Assert.True(form.IsValidIP(address), address)
        Next
        ' These are rejected for being empty, having a first octet of 0, having an octet above
        ' 255, having too few or too many octets, having a leading zero, containing letters or
        ' having a leading space.
        For Each address As String In {"", "0.1.2.3", "256.1.1.1", "1.2.3", "1.2.3.4.5", "1.02.3.4", "a.b.c.d", " 1.2.3.4"}
            Assert.False(form.IsValidIP(address), address)
        Next
    End Sub

    <Fact>
    Public Sub UpdateFirmware_RunsEflash_LogsItsLines_AndEnablesTheButtonsWhenItEnds()
        ' eflash pauses after each progress line, as a flasher does: every line must still be read.
        Dim firmware As String = Path.GetTempFileName()
        ' With 1000 bytes, eflash prints ten progress lines, 10 through 100, each followed by a
        ' pause.
        File.WriteAllBytes(firmware, New Byte(999) {})
        ' The test exe runs FirmwareRun from Folder, so the program's startup folder is the one
        ' holding eflash.exe.
        Dim info As New ProcessStartInfo(Path.Combine(Folder, "EthernetConfigurator.Tests.exe"), """" + firmware + """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.WorkingDirectory = Folder
        Dim output As String
        Using run As Process = Process.Start(info)
            If Not run.WaitForExit(20000) Then run.Kill()
            output = run.StandardOutput.ReadToEnd()
        End Using
        File.Delete(firmware)

        Assert.Contains("] % Complete: 100", output)
        Assert.Contains("] Adapter 127.0.0.2 (02-00-00-00-00-01) flashed with 1000 bytes", output)
        ' The handlers record each Enabled change: both buttons are disabled while eflash runs and
        ' enabled again when it ends.
        Assert.Contains("Buttons: update False firmware False update True firmware True", output)
    End Sub

End Class
