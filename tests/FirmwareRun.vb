Imports System.Reflection
Imports System.Threading

' The firmware test's own process. main runs eflash.exe from Application.StartupPath, the folder of
' the process's entry, which under the test host is the host's folder: so the test starts this one
' from the folder where the build puts eflash.exe, and reads what it prints.
Module FirmwareRun

    Sub Main(ByVal args() As String)
        StartDrawing()
        Dim form As New main()
        form.Show()
        form.ip_list.Items.Add("127.0.0.2 | 255.0.0.0 | 1 | 500k | 02-00-00-00-00-01 | Static IP | F0101")
        form.ip_list.SelectedIndex = 0
        Dim buttons As String = "Buttons:"
        AddHandler form.update_button.EnabledChanged, Sub() buttons &= " update " & form.update_button.Enabled
        AddHandler form.but_update_firmware.EnabledChanged, Sub() buttons &= " firmware " & form.but_update_firmware.Enabled

        ' The steps of but_update_firmware_Click after its file dialog, which no test can answer.
        Dim row() As String = form.ip_list.SelectedItem.Split(" "c)
        GetType(main).GetField("Arguments", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, "-i " + row(0) + " -m " + row(8) + " """ + args(0) + """")
        Dim flash As New Thread(Sub() GetType(main).GetMethod("Firmware_UPDATE", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing))
        flash.Start()

        WaitFor(Function() Not flash.IsAlive AndAlso form.log.Text.Contains(" bytes"))
        Console.WriteLine(form.log.Text)
        Console.WriteLine(buttons)
    End Sub

End Module
