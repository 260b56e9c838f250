' Does the host program's part for the date-processing node (prjDateProcessApp): loads it on a CSV table and calls it.
Imports System.IO

Module DateProcessHost

    ' DateProcessHost.exe table.csv [-run]
    ' Without -run the node's dialog opens; with -run the node runs on the settings saved last time.
    Sub Main(args As String())
        Dim workDir As String = Path.Combine(Path.GetTempPath(), "DateProcessHost")
        Dim host As New prjBextActiveX.clsVmsObj(args(0), workDir)
        Dim node As Object = CreateObject("prjDateProcessApp.clsStartDateProc")
        node.initSet(host)
        If node.loadObject(host) = False Then
            Console.WriteLine("loadObject failed")
            Environment.Exit(1)
        End If
        If args.Length > 1 AndAlso args(1) = "-run" Then
            Console.WriteLine("run: " & node.run())
        Else
            node.show()
            Console.WriteLine("cancel: " & node.paramFormCancelIsPushed())
        End If
        If host.scriptRun <> "" Then
            Console.WriteLine("--- script " & host.scriptRun)
            Console.Write(File.ReadAllText(host.scriptRun))
        End If
        Console.WriteLine("--- saved settings " & host.getMyInfoFile())
        Console.Write(File.ReadAllText(host.getMyInfoFile(), Text.Encoding.GetEncoding("shift_jis")))
        Console.WriteLine("--- host messages: " & host.messages.Count)
        For Each msg As String In host.messages
            Console.WriteLine(msg)
        Next
    End Sub

End Module
