Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

Friend Module Harness

    ' The tests' folder, where the build puts the program, eflash.exe and the adapter stand-in.
    Friend ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    ' Pumps the form's messages until the condition holds or five seconds have passed.
    Friend Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = Now.AddSeconds(5)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    ' Mono's System.Drawing opens and closes the display as it starts, and Xvfb at times resets a
    ' connection made right after a close: so it starts first, and the forms connect a moment later.
    Friend Sub StartDrawing()
        Using bitmap As New Bitmap(1, 1)
        End Using
        Thread.Sleep(200)
    End Sub

    ' Starts the adapter stand-in with one adapter on each address, once it listens.
    Friend Function StartAdapters(ByVal ParamArray addresses() As String) As Process
        Dim info As New ProcessStartInfo(Path.Combine(Folder, "AdapterStandIn.exe"), String.Join(" ", addresses))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim adapters As Process = Process.Start(info)
        adapters.StandardOutput.ReadLine()
        Return adapters
    End Function

End Module

' The program's start, which the tests can't run whole, for it would block in the form's message loop.
Friend Class StartedApplication
    Inherits Global.EthernetConfigurator.My.MyApplication

    Friend Function CreateMainForm() As Form
        OnCreateMainForm()
        Return MainForm
    End Function

End Class
