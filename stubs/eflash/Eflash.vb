' Stand-in for eflash.exe, the adapter maker's flasher, which can't be had here. It takes the
' command line that main passes (-i IP -m MAC "file"), works through the firmware file's bytes
' and reports its progress and result as the flasher's output; no adapter is written to, but each
' tenth of the file takes a short pause, as writing it to an adapter would.
Imports System.IO

Module Eflash

    Function Main(ByVal args() As String) As Integer
        ' Each line is written out as soon as it is made, as a flasher's progress is.
        Dim output As New StreamWriter(Console.OpenStandardOutput())
        output.AutoFlush = True
        Try
            Dim ip As String = args(Array.IndexOf(args, "-i") + 1)
            Dim mac As String = args(Array.IndexOf(args, "-m") + 1)
            Dim firmware() As Byte = File.ReadAllBytes(args(args.Length - 1))
            Dim reported As Integer = 0
            For n As Integer = 1 To firmware.Length
                Dim percent As Integer = n * 100L \ firmware.Length
                If percent >= reported + 10 Then
                    reported = percent - percent Mod 10
                    output.WriteLine("% Complete: " & reported)
                    Threading.Thread.Sleep(50)
                End If
            Next
            output.WriteLine("Adapter {0} ({1}) flashed with {2} bytes", ip, mac, firmware.Length)
            Return 0
        Catch ex As Exception
            output.WriteLine("Flashing failed: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
