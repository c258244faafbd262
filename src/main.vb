' Finds CAN adapters on the local network by UDP broadcast, lists the settings each one reports,
' writes new settings to a chosen adapter and runs an external flasher to load firmware. The scan
' button broadcasts a probe; OnReceive parses each reply, adds one row per adapter to ip_list, and
' then re-arms itself. That makes a single asynchronous receive chain, started on the first scan,
' that runs for the life of the form. Selecting a row copies its fields into the edit boxes, and
' update_button sends them as a fixed sequence of acknowledged UDP commands before scanning again.
' Receive callbacks and worker threads reach the controls only through the Invoke-based helpers.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading


Public Class main

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)


    ''' <summary>
    ''' Counts scan clicks for the status line. It also gates the start of the receive chain: only
    ''' the first scan, when it is still 0, calls BeginReceiveFrom.
    ''' </summary>
    Private broadcast_send As Integer
    ''' <summary>
    ''' Number of rows added by OnReceive since the last scan cleared the list. A successful update
    ''' lowers it by one when it removes the old row.
    ''' </summary>
    Private adapters_found As Integer

    Private Delegate Sub dlgUpdateStatus()
    Private Delegate Sub dlgUpdateLog(ByVal text As String)
    Private Delegate Sub dlgadd_to_ip_list(ByVal text As String)
    Private Delegate Sub dlgprogress_firmware_set(ByVal val As Double)
    Private Delegate Sub dlgprogress_firmware_start()
    Private Delegate Sub dlgprogress_firmware_stop()

    ''' <summary>
    ''' These three labels are written into each list row and later compared against in
    ''' ip_list_SelectedIndexChanged, so those comparisons rely on the exact text.
    ''' </summary>
    Private str_not_available As String = "not available"
    Private str_dhcp_active As String = "DHCP Active"
    Private str_static_ip As String = "Static IP"

    Private SocketNO As Integer = 30689
    Private client As Socket
    Private server As Socket
    Private str As String
    ''' <summary>
    ''' Receive buffer shared by the asynchronous receive chain and by the synchronous replies in
    ''' update_button. At 101 bytes it holds the 42-byte full discovery reply.
    ''' </summary>
    Private bytes_c(100) As Byte
    ''' <summary>
    ''' Replaced by the scan probe's ASCII bytes in scan_button_Click. update_button then overwrites
    ''' its first bytes with commands of up to five bytes, so it must stay at least five bytes long.
    ''' </summary>
    Private bytes_s(100) As Byte
    Private Port_c As Integer = SocketNO
    Private port_s As Integer = SocketNO
    Private server_ip As IPEndPoint
    Private client_ip As IPEndPoint
    Private receive_ip As IPEndPoint
    Private st As Byte
    Private received_len As Integer
    Private msg_key As String
    Private msg_ip As String
    Private msg_subnet As String
    Private msg_axis As String
    Private msg_can_baud As String
    Private msg_can_prot As String
    Private msg_mac_addr As String
    Private msg_is_dhcp As String
    Private msg_fw_ver As String
    Private found As Integer
    Private i As Integer
    Private row As String
    Private row_fields As Array
    Private last_reply As Byte
    Private Arguments As String
    Private FirmwareProcess As New Process()

    ''' <summary>
    ''' Creates the UDP sockets. The one named server does all the sending and receiving for
    ''' discovery.
    ''' </summary>
    Private Sub main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        broadcast_send = 0
        adapters_found = 0

        UpdateLog("Program Loaded")

        client = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        server = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

        ' The broadcast target comes from the broadcast_ip entry in the application settings and
        ' uses the shared port.
        server_ip = New IPEndPoint(IPAddress.Parse(ConfigurationManager.AppSettings("broadcast_ip")), SocketNO)
        client_ip = New IPEndPoint(IPAddress.Any, 0)
        ' Placeholder sender endpoint. EndReceiveFrom overwrites it with the address of each
        ' reply's sender.
        receive_ip = New IPEndPoint(0, SocketNO)

        ' Binding to any local address with port 0 lets the system pick the local port. Adapters
        ' reply to that port, where the receive chain is listening.
        server.Bind(client_ip)
        server.EnableBroadcast = True


    End Sub


    ''' <summary>
    ''' Writes the scan and adapter counters to the status label, marshalling to the UI thread when
    ''' called from the receive callback.
    ''' </summary>
    Private Sub UpdateStatus()
        If Me.status_text.InvokeRequired Then
            Dim d As New dlgUpdateStatus(AddressOf UpdateStatus)
            status_text.Invoke(d)
        Else
            status_text.Text = "" & broadcast_send & " scan(s) and " & adapters_found & " Ethernet-CAN Adapter(s) found"
        End If
    End Sub
    ''' <summary>
    ''' Appends a timestamped line to the log and scrolls to it. The time is taken before any
    ''' marshalling, so it records when the caller logged, not when the UI thread ran the update.
    ''' </summary>
    Private Sub UpdateLog(ByVal text As String)
        Dim time As DateTime = Now()
        If Me.log.InvokeRequired Then
            Dim d As New dlgUpdateLog(AddressOf UpdateLog)
            log.Invoke(d, text)
        Else
            log.AppendText("[ " + time.ToString + " ] " + text + vbNewLine)
            log.ScrollToCaret()
        End If
    End Sub
    ''' <summary>
    ''' Broadcasts the discovery probe, starts listening on the first click only, and resets the
    ''' list and edit boxes for a fresh scan.
    ''' </summary>
    Private Sub scan_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scan_button.Click

        str = "Belnonix_Scan"
        bytes_s = Encoding.ASCII.GetBytes(str)

        server_ip = New IPEndPoint(IPAddress.Parse(ConfigurationManager.AppSettings("broadcast_ip")), SocketNO)
        ' The probe is sent three times, with 100 ms and 200 ms pauses between sends. OnReceive
        ' drops duplicate replies by IP, so extra answers do not add rows. The pauses block the UI
        ' thread for about 300 ms.
        server.SendTo(bytes_s, server_ip)
        Thread.Sleep(100)
        server.SendTo(bytes_s, server_ip)
        Thread.Sleep(200)
        server.SendTo(bytes_s, server_ip)

        UpdateLog("Broadcast message sent ...")

        'Receive broadcasts
        If broadcast_send < 1 Then
            Dim ep As EndPoint = client_ip
            ' Starts the receive chain. OnReceive re-arms it after every message, so later scans
            ' must not start a second one, which is why this is guarded by the counter.
            server.BeginReceiveFrom(bytes_c, 0, bytes_c.Length, SocketFlags.None, ep, New AsyncCallback(AddressOf OnReceive), st)
            client_ip = DirectCast(ep, IPEndPoint)
        End If


        broadcast_send = broadcast_send + 1

        'update status
        UpdateStatus()

        ' The count and list are cleared after sending. Replies handled by the callback before
        ' this point would be wiped along with the old rows.
        adapters_found = 0
        ip_list.Items.Clear()
        select_text.Text = ""
        ip_text.Text = ""
        mask_text.Text = ""
        axis_text.Text = ""
        baud_text.Text = ""

        ' Both action buttons stay disabled until a row is selected again.
        update_button.Enabled = False
        but_update_firmware.Enabled = False


    End Sub


    ''' <summary>
    ''' Adds a row to ip_list from any thread, using Invoke when called from the receive callback.
    ''' </summary>
    Private Sub add_to_ip_list(ByVal text As String)

        If Me.ip_list.InvokeRequired Then
            Dim d As New dlgadd_to_ip_list(AddressOf add_to_ip_list)
            ip_list.Invoke(d, text)
        Else
            ip_list.Items.Add(text)
        End If

    End Sub
    ''' <summary>
    ''' Completes one asynchronous receive, turns a long enough reply into a list row, and always
    ''' posts the next receive at the end.
    ''' </summary>
    Private Sub OnReceive(ByVal ar As IAsyncResult)

        ' receive_ip is passed by reference and comes back holding the sender's address.
        ' received_len decides which optional fields exist.
        received_len = server.EndReceiveFrom(ar, receive_ip)

        str = receive_ip.Address.ToString

        UpdateLog("New message received from " + str + " [ " + received_len.ToString + " bytes ] ")

        'IF 31 OK => IP + SUBNET 
        ' then add MAC 37
        ' then add DHCP 38
        ' then add FW Ver 42
        If received_len >= 31 Then

            ' Turns the byte into a decimal number by a hex round trip. For example, byte 0x1F
            ' becomes "1F" and then 31.
            msg_axis = Val("&H" + Hex(bytes_c(17)).ToString)

            ' Bytes 19 to 22 are read most significant first, two hex digits each. For example 00
            ' 07 A1 20 gives "0007A120" = 500000, shown as "500k", the same label format as the
            ' bit-rate combo items.
            msg_can_baud = (Val("&H" + Hex(bytes_c(19)).ToString.PadLeft(2, "0"c) + Hex(bytes_c(20)).ToString.PadLeft(2, "0"c) + Hex(bytes_c(21)).ToString.PadLeft(2, "0"c) + Hex(bytes_c(22)).ToString.PadLeft(2, "0"c)) / 1000).ToString + "k"

            msg_ip = Val("&H" + Hex(bytes_c(23)).ToString).ToString + "." + Val("&H" + Hex(bytes_c(24)).ToString).ToString + "." + Val("&H" + Hex(bytes_c(25)).ToString).ToString + "." + Val("&H" + Hex(bytes_c(26)).ToString).ToString
            msg_subnet = Val("&H" + Hex(bytes_c(27)).ToString).ToString + "." + Val("&H" + Hex(bytes_c(28)).ToString).ToString + "." + Val("&H" + Hex(bytes_c(29)).ToString).ToString + "." + Val("&H" + Hex(bytes_c(30)).ToString).ToString

            ' IF 37 OK => MAC ADDRESS
            msg_mac_addr = str_not_available
            ' The reply grows by stages: 31 bytes carry axis, bit rate, IP and mask (bytes 17 to
            ' 30), 37 bytes add the MAC in bytes 31 to 36, 38 bytes add the DHCP flag in byte 37,
            ' and 42 bytes add the firmware version in bytes 38 to 41.
            If received_len >= 37 Then
                ' Each MAC byte is written as two uppercase hex digits and the six are joined by
                ' hyphens, so 0x0A becomes "0A".
                msg_mac_addr = Hex(bytes_c(31)).ToString.PadLeft(2, "0"c) + "-" + Hex(bytes_c(32)).ToString.PadLeft(2, "0"c) + "-" + Hex(bytes_c(33)).ToString.PadLeft(2, "0"c) + "-" + Hex(bytes_c(34)).ToString.PadLeft(2, "0"c) + "-" + Hex(bytes_c(35)).ToString.PadLeft(2, "0"c) + "-" + Hex(bytes_c(36)).ToString.PadLeft(2, "0"c)
            End If

            ' If 38 OK  => DHCP
            msg_is_dhcp = str_not_available
            If received_len >= 38 Then
                ' A DHCP byte of 1 means DHCP is on. Any other value is shown as a static address.
                If bytes_c(37) = 1 Then
                    msg_is_dhcp = str_dhcp_active
                Else
                    msg_is_dhcp = str_static_ip
                End If
            End If

            ' FW ver
            msg_fw_ver = str_not_available
            If received_len >= 42 Then
                ' The version text is "F" followed by the four payload bytes read as characters.
                msg_fw_ver = "F" + Chr(bytes_c(38)) + Chr(bytes_c(39)) + Chr(bytes_c(40)) + Chr(bytes_c(41))
            End If


            ' A reply is listed only when the UDP sender's address equals the IP the adapter
            ' reports in its payload.
            If str = msg_ip Then

                ' ADD INFO IF NOT ALREADY THERE

                found = 0
                ' Rows are matched by their first space-separated token, the IP. Repeated probe
                ' replies and repeated scans therefore add one row per adapter.
                For i = 0 To ip_list.Items.Count - 1
                    row = ip_list.Items(i)
                    row_fields = row.Split(" "c)
                    If row_fields(0) = msg_ip Then
                        found = 1
                    End If
                Next

                If found = 0 Then
                    ' Row layout: fields are joined by " | ". The selection handler splits on that
                    ' separator, and the firmware handler splits on single spaces, so the MAC must
                    ' stay the fifth field.
                    str = msg_ip + " | " + msg_subnet + " | " + msg_axis.ToString + " | " + msg_can_baud + " | " + msg_mac_addr + " | " + msg_is_dhcp + " | " + msg_fw_ver
                    add_to_ip_list(str)
                    adapters_found = adapters_found + 1
                    'update status
                    UpdateStatus()
                End If

            Else
                UpdateLog("Received a message from wrong IP.IP from IP header : " + str + "IP from Adapter config : " + msg_ip)
            End If

            ' ELSE OF GOOD SIZE => wrong msg
        Else
            ' Replies shorter than 31 bytes add no row; only their first byte is kept.
            last_reply = bytes_c(0)
        End If

        ' WILL GO BACK TO WAITING FOR MSG

        client_ip = New IPEndPoint(IPAddress.Any, SocketNO)

        ' Re-arms the receive before returning. Without this, replies after the first one would
        ' never be read.
        Dim ep As EndPoint = client_ip
        server.BeginReceiveFrom(bytes_c, 0, bytes_c.Length, SocketFlags.None, ep, New AsyncCallback(AddressOf OnReceive), st)
        client_ip = DirectCast(ep, IPEndPoint)


    End Sub

    ''' <summary>
    ''' Fills the edit boxes from the selected row and sets which controls apply to that adapter.
    ''' </summary>
    Private Sub ip_list_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ip_list.SelectedIndexChanged

        If ip_list.SelectedIndex >= 0 Then
            row = ip_list.SelectedItem
            ' Field positions follow the row built in OnReceive, split on its " | " separators: 0
            ' is the IP, 1 the mask, 2 the axis, 3 the bit rate, 4 the MAC and 5 the DHCP status.
            row_fields = row.Split(New String() {" | "}, StringSplitOptions.None)
            select_text.Text = row_fields(0)
            ip_text.Text = row_fields(0)
            mask_text.Text = row_fields(1)
            axis_text.Text = row_fields(2)
            baud_text.Text = row_fields(3)


            ' The DHCP box can be changed only when the adapter reported its DHCP state. When it
            ' did, the box is checked only for the exact DHCP-active label.
            If String.Compare(row_fields(5), str_not_available) <> 0 Then
                use_dhcp.Enabled = True
                If String.Compare(row_fields(5), str_dhcp_active) <> 0 Then
                    use_dhcp.Checked = False
                Else
                    use_dhcp.Checked = True
                End If
            Else
                use_dhcp.Checked = False
                use_dhcp.Enabled = False
            End If

            ' The relative path is resolved against the current working directory. The firmware
            ' button is shown only when the flasher is found there.
            If My.Computer.FileSystem.FileExists("eflash.exe") Then
                but_update_firmware.Enabled = True
                but_update_firmware.Visible = True
            Else
                but_update_firmware.Enabled = False
                but_update_firmware.Visible = False
            End If

            UpdateLog("Adapter with IP address " + row_fields(0) + " selected")

            update_button.Enabled = True
            but_update_firmware.Enabled = True

        End If


    End Sub

    ''' <summary>
    ''' Checks the edited values, then sends connect, IP, mask, axis, DHCP, bit rate and disconnect
    ''' commands in that order. Each step runs only if the one before it was acknowledged, and a new
    ''' scan follows at the end.
    ''' </summary>
    Private Sub update_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles update_button.Click
        Dim ip_octets, mask_octets As Array
        Dim axis As Integer
        Dim ep As IPEndPoint
        Dim server_temp As Socket
        Dim receive_retry As Integer
        Dim ip_index As Integer

        ' found is reused here as an all-checks-passed flag. Every check runs even after one
        ' fails, so the user sees all errors at once.
        found = 1
        If IsValidIP(ip_text.Text) = False Then
            found = 0
            MsgBox("IP address not valid.", MsgBoxStyle.Critical, "Error Occured")
            UpdateLog("IP address not valid.")
        End If
        If IsValidIP(mask_text.Text) = False Then
            found = 0
            MsgBox("Subnet mask not valid.", MsgBoxStyle.Critical, "Error Occured")
            UpdateLog("Subnet mask not valid.")
        End If
        If IsNumeric(axis_text.Text) = False Then
            found = 0
            MsgBox("Axis ID must be a number.", MsgBoxStyle.Critical, "Error Occured")
            UpdateLog("Axis ID must be a number.")
        Else
            ' The axis ID must be a whole number in the range 1 to 255, so it fits in the single
            ' command byte sent later.
            axis = Val(axis_text.Text)
            If (axis < 1) Then
                found = 0
                MsgBox("Axis ID not valid.", MsgBoxStyle.Critical, "Error Occured")
                UpdateLog("Axis ID not valid.")
            End If
            If (axis > 255) Then
                found = 0
                MsgBox("Axis ID not valid.", MsgBoxStyle.Critical, "Error Occured")
                UpdateLog("Axis ID not valid.")
            End If
        End If
        ' Only the five bit-rate labels listed here are accepted. That guarantees the later
        ' bit-rate Select Case writes its bytes.
        Select Case baud_text.SelectedItem
            Case "125k"
            Case "250k"
            Case "500k"
            Case "800k"
            Case "1000k"
            Case Else
                found = 0
                MsgBox("CAN Baudrate not valid.", MsgBoxStyle.Critical, "Error Occured")
                UpdateLog("CAN Baudrate not valid.")
        End Select
        If found = 1 Then

            ' -- DESTROY entry from ip list if possible

            ip_index = -1
            For i = 0 To ip_list.Items.Count - 1
                ' Finds the row for the adapter being changed by its IP, which is the first field.
                If ip_list.Items(i).Split(" | ")(0) = select_text.Text Then
                    ip_index = i
                End If
            Next i

            UpdateLog(ip_index)
            ' The old row is removed so that the rescan at the end can add the adapter again with
            ' its new settings.
            If ip_index >= 0 Then
                ip_list.Items.RemoveAt(ip_index)
                adapters_found = adapters_found - 1
            End If

            ' A separate blocking socket with a 350 ms receive timeout keeps each attempt short. A
            ' timeout raises an exception that the empty Catch swallows, leaving bytes_c(0) at 0
            ' so the attempt counts as a failure.
            server_temp = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            receive_retry = 3
            server_temp.ReceiveTimeout = 350
            ' Connect and the IP command go to the adapter's current address, held in select_text.
            ep = New IPEndPoint(IPAddress.Parse(select_text.Text), SocketNO)


            If found = 1 Then

                receive_retry = 3

                ' An adapter acknowledges a command by replying with the key plus one as its first
                ' byte. For example, connect key 1 expects 2, and the IP key &HB expects &HC. Each
                ' step makes at most three attempts.
                Do
                    UpdateLog("Connecting to " + ip_text.Text)

                    'send key 0x01
                    bytes_s(0) = &H1

                    ' Cleared before each attempt so a reply left over from an earlier step cannot
                    ' pass the check.
                    bytes_c(0) = 0
                    Try
                        server_temp.SendTo(bytes_s, 0, 1, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try

                    ' If key was NOT accepted : RETRY.
                    ' 3-receive_retry times
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("Connected to adapter with IP address " + ip_text.Text)
                        found = 1
                    Else
                        UpdateLog("Could NOT connect to adapter with IP address " + ip_text.Text)
                        found = 0

                    End If

                    receive_retry = receive_retry - 1

                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))


            End If

            'IP SET
            If found = 1 Then

                receive_retry = 3

                Do

                    UpdateLog("Sending IP Address to" + ip_text.Text)
                    ' The octets are strings that are converted to bytes when stored. IsValidIP
                    ' already limited each one to the range 0 to 255.
                    ip_octets = ip_text.Text.Split("."c)

                    'key
                    bytes_s(0) = &HB
                    'ip 1-2-3-4
                    bytes_s(1) = ip_octets(0)
                    bytes_s(2) = ip_octets(1)
                    bytes_s(3) = ip_octets(2)
                    bytes_s(4) = ip_octets(3)

                    bytes_c(0) = 0
                    Try
                        server_temp.SendTo(bytes_s, 0, 5, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try
                    ' If key was NOT accepted : RETRY.
                    ' 3-receive_retry times
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("IP Address updated ")
                        ' From here on the selection tracks the new address.
                        select_text.Text = ip_text.Text
                    Else
                        UpdateLog("Could NOT send message to adapter with IP address " + ip_text.Text)
                        found = 0

                    End If

                    receive_retry = receive_retry - 1
                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))

            End If

            ' The remaining commands go to the address just written, taken from ip_text.
            ep = New IPEndPoint(IPAddress.Parse(ip_text.Text), SocketNO)

            'NETMASK SETTING
            If found = 1 Then

                receive_retry = 3

                Do

                    UpdateLog("Sending SubNet Mask to " + ip_text.Text)
                    mask_octets = mask_text.Text.Split("."c)

                    'key
                    bytes_s(0) = &HD
                    'mask 1-2-3-4
                    bytes_s(1) = mask_octets(0)
                    bytes_s(2) = mask_octets(1)
                    bytes_s(3) = mask_octets(2)
                    bytes_s(4) = mask_octets(3)

                    bytes_c(0) = 0
                    Try
                        server_temp.SendTo(bytes_s, 0, 5, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try

                    ' If key was NOT accepted : RETRY.
                    ' 3-receive_retry times
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("Subnet Mask updated ")
                        found = 1
                    Else
                        UpdateLog("Could NOT send message to adapter with IP address " + ip_text.Text)
                        found = 0

                    End If

                    receive_retry = receive_retry - 1
                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))

            End If


            'axis ID SETTING
            If found = 1 Then

                receive_retry = 3

                Do
                    UpdateLog("Sending axis ID to " + ip_text.Text)

                    'key
                    bytes_s(0) = &H9
                    ' This cannot overflow a byte, because validation limited the axis ID to the
                    ' range 1 to 255.
                    bytes_s(1) = Val(axis_text.Text)


                    bytes_c(0) = 0

                    Try
                        server_temp.SendTo(bytes_s, 0, 2, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try

                    ' If key was NOT accepted : RETRY.
                    ' 3-receive_retry times
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("Axis ID updated ")
                        found = 1
                    Else
                        UpdateLog("Could NOT connect to adapter with IP address " + ip_text.Text)
                        found = 0

                    End If

                    receive_retry = receive_retry - 1
                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))

            End If


            'DHCP SETTING
            If found = 1 Then

                receive_retry = 3

                Do
                    UpdateLog("Sending DHCP configuration to " + ip_text.Text)
                    'key
                    bytes_s(0) = &HF
                    bytes_s(1) = 0
                    ' The DHCP command carries 1 when the box is checked and 0 otherwise.
                    If use_dhcp.Checked = True Then
                        bytes_s(1) = 1
                    Else
                        bytes_s(1) = 0
                    End If


                    bytes_c(0) = 0
                    Try
                        server_temp.SendTo(bytes_s, 0, 2, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try
                    ' If key was NOT accepted : RETRY.
                    ' 3-receive_retry times
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("DHCP configuration updated ")
                        found = 1
                    Else
                        UpdateLog("Could NOT connect to adapter with IP address " + ip_text.Text)
                        found = 0

                    End If

                    receive_retry = receive_retry - 1
                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))
            End If


            'baudrate SETTING
            If found = 1 Then
                receive_retry = 3

                Do
                    UpdateLog("Sending CAN baudrate to" + ip_text.Text)
                    'CAN BAUDRATE CHG
                    'key
                    bytes_s(0) = &H3
                    bytes_c(0) = 0

                    ' Each bit-rate label maps to a fixed value in bytes 1 to 4 after the key. The
                    ' validation at the top guarantees that one of these cases matches.
                    Select Case baud_text.SelectedItem
                        Case "125k"
                            bytes_s(1) = &H80
                            bytes_s(2) = &H25
                            bytes_s(3) = &H0
                            bytes_s(4) = &H0
                        Case "250k"
                            bytes_s(1) = &H0
                            bytes_s(2) = &H4B
                            bytes_s(3) = &H0
                            bytes_s(4) = &H0
                        Case "500k"
                            bytes_s(1) = &H0
                            bytes_s(2) = &H96
                            bytes_s(3) = &H0
                            bytes_s(4) = &H0
                        Case "800k"
                            bytes_s(1) = &H0
                            bytes_s(2) = &HE1
                            bytes_s(3) = &H0
                            bytes_s(4) = &H0
                        Case "1000k"
                            bytes_s(1) = &H0
                            bytes_s(2) = &HC2
                            bytes_s(3) = &H1
                            bytes_s(4) = &H0
                    End Select


                    Try
                        server_temp.SendTo(bytes_s, 0, 5, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("CAN baudrate updated ")
                        found = 1
                    Else
                        UpdateLog("Could NOT send message to adapter with IP address " + ip_text.Text)
                        found = 0

                    End If

                    receive_retry = receive_retry - 1


                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))
            End If


            'DISCONNECT from adapter
            'key
            If (found = 1) Then

                receive_retry = 3

                Do
                    UpdateLog("Disconnecting from " + ip_text.Text)
                    ' Disconnect is a one-byte command. Its acknowledgement is 6.
                    bytes_s(0) = &H5
                    bytes_c(0) = 0
                    Try
                        server_temp.SendTo(bytes_s, 0, 1, SocketFlags.None, ep)
                        server_temp.ReceiveFrom(bytes_c, bytes_c.Length, SocketFlags.None, ep)
                    Catch ex As System.Exception
                    End Try
                    If (Val(bytes_c(0)) = bytes_s(0) + 1) Then
                        UpdateLog("Disconnected from adapter with IP address " + ip_text.Text)
                        found = 1
                    Else
                        UpdateLog("Could NOT disconnect from  adapter with IP address " + ip_text.Text)
                        found = 0

                    End If
                    receive_retry = receive_retry - 1
                Loop While ((found <> 1) And (Val(bytes_c(0)) <> bytes_s(0) + 1) And (receive_retry > 0))

            End If

            ' Only the temporary command socket is closed. The discovery socket and its receive
            ' chain keep running.
            server_temp.Close()


            'start broadcast
            'DO A NEW BROADCAST SERIES

            str = "Belnonix_Scan"
            ' The rescan has no listener of its own. It relies on the receive chain, which is
            ' already running because selecting a row requires an earlier scan.
            bytes_s = Encoding.ASCII.GetBytes(str)
            server.SendTo(bytes_s, server_ip)
            server.SendTo(bytes_s, server_ip)


        Else
            UpdateLog("Setup not sent. See errors above...")
            MsgBox("Setup not sent...", MsgBoxStyle.Critical, "Error Occured")
        End If

    End Sub


    Public Function IsValidIP(ByVal addr As String) As Boolean
        'create our match pattern
        Dim pattern As String = "^([1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])(\.([0-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])){3}$"
        'create our Regular Expression object
        Dim check As New System.Text.RegularExpressions.Regex(pattern)
        'boolean variable to hold the status
        Dim valid As Boolean = False
        'check to make sure an ip address was provided
        If addr = "" Then
            'no address provided so return false
            valid = False
        Else
            'address provided so use the IsMatch Method
            'of the Regular Expression object
            valid = check.IsMatch(addr, 0)
        End If
        'return the results
        Return valid
    End Function

    ''' <summary>
    ''' Asks for a firmware image for the selected adapter, builds the flasher's command line and
    ''' starts the update on a worker thread.
    ''' </summary>
    Private Sub but_update_firmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles but_update_firmware.Click
        Dim bin_file As String


        ' Make sure a row is selected ...
        If (ip_list.SelectedIndex >= 0) Then

            Dim openFileDialog1 As New OpenFileDialog()

            openFileDialog1.InitialDirectory = Environment.CurrentDirectory
            openFileDialog1.Filter = "bin files (*.bin)|*.bin|All files (*.*)|*.*"
            openFileDialog1.FilterIndex = 1
            openFileDialog1.RestoreDirectory = True
            openFileDialog1.Multiselect = False

            If openFileDialog1.ShowDialog() = DialogResult.OK Then
                bin_file = openFileDialog1.FileName

                row = ip_list.SelectedItem
                row_fields = row.Split(" "c)

                ' Passes the IP and the MAC (token 8 of the row), plus the file's full path, quoted
                ' for spaces, as the flasher runs with the program folder as its working directory.
                Arguments = "-i " + row_fields(0) + " -m " + row_fields(8) + " """ + bin_file + """"

                ' The worker reads the command line from the shared Arguments field, which is set
                ' just above before the thread starts.
                Dim FirmwareThread As New Threading.Thread(AddressOf Firmware_UPDATE)

                FirmwareThread.Name = "THS Firmware Update"
                FirmwareThread.Start()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs the flasher hidden with its standard output redirected. A second thread relays that
    ''' output while this thread waits for the process to end.
    ''' </summary>
    Private Sub Firmware_UPDATE()
        Dim filename As String
        Dim mythread As Threading.Thread

        ' The flasher is taken from the program's own folder. The visibility check in the
        ' selection handler used the current directory instead.
        filename = Application.StartupPath + "/" + "eflash.exe"
        FirmwareProcess.StartInfo.FileName = filename
        FirmwareProcess.StartInfo.Arguments = Arguments
        FirmwareProcess.StartInfo.UseShellExecute = False
        FirmwareProcess.StartInfo.CreateNoWindow = True
        FirmwareProcess.StartInfo.RedirectStandardOutput = True
        FirmwareProcess.StartInfo.RedirectStandardError = False
        FirmwareProcess.StartInfo.WorkingDirectory = Application.StartupPath
        FirmwareProcess.Start()


        ' The progress bar is shown and the buttons are disabled before output is read, so
        ' progress lines find the bar ready.
        progress_firmware_start()


        mythread = New Threading.Thread(AddressOf ReadStdOut)
        mythread.Name = "THS Read stdio"
        mythread.Start()

        ' Blocks only this worker thread. When the flasher exits, progress_firmware_stop hides the
        ' bar and re-enables the buttons.
        FirmwareProcess.WaitForExit()

        progress_firmware_stop()

    End Sub


    ' this sub must be run from a seperate thread
    Private Sub ReadStdOut()

        ' Logs each line of flasher output until the stream ends, and turns progress lines into
        ' bar updates.
        While Not FirmwareProcess.StandardOutput.EndOfStream

            Dim text As String = FirmwareProcess.StandardOutput.ReadLine

            UpdateLog(text)

            ' Mid is 1-based, so it reads up to three characters after the 12-character prefix.
            ' Val stops at the first character that is not part of a number, so "% Complete: 45%"
            ' gives 45.
            If text.Length >= 12 AndAlso text.Substring(0, 12) = "% Complete: " Then
                progress_firmware_set(Val(Mid(text, 13, 3)))
            End If
        End While

    End Sub
    ''' <summary>
    ''' Resets the bar to the range 0 to 100 and locks both action buttons while flashing.
    ''' </summary>
    Private Sub progress_firmware_start()

        ' The hidden progress bar has no handle yet to tell its thread by, so the form is asked.
        If Me.InvokeRequired Then
            Dim d As New dlgprogress_firmware_start(AddressOf progress_firmware_start)
            Me.Invoke(d)
        Else
            progress_firmware.Visible = True
            progress_firmware.Minimum = 0
            progress_firmware.Maximum = 100
            progress_firmware.Value = 0

            update_button.Enabled = False
            but_update_firmware.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Hides the bar and unlocks both buttons, marshalling to the UI thread when needed.
    ''' </summary>
    Private Sub progress_firmware_stop()

        If Me.progress_firmware.InvokeRequired Then
            Dim d As New dlgprogress_firmware_stop(AddressOf progress_firmware_stop)
            progress_firmware.Invoke(d)
        Else
            progress_firmware.Visible = False
            update_button.Enabled = True
            but_update_firmware.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Sets the bar from the reader thread. The value must lie in the range 0 to 100 that
    ''' progress_firmware_start sets.
    ''' </summary>
    Private Sub progress_firmware_set(ByVal val As Double)

        If Me.progress_firmware.InvokeRequired Then
            Dim d As New dlgprogress_firmware_set(AddressOf progress_firmware_set)
            progress_firmware.Invoke(d, val)
        Else
            progress_firmware.Value = val
        End If

    End Sub
End Class
