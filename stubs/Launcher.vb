' Stand-in launcher for Mono: starts the DataReceived stand-in (DataReceivedPump.vb) and then the
' program, or with --loggers the stand-in for the three loggers (Loggers.vb).
'   mono Launcher.exe XBeeLogger.exe [program's arguments]
'   mono Launcher.exe --loggers <far end of the serial line>
Module Launcher
    <STAThread>
    Sub Main(args As String())
        If args(0) = "--loggers" Then
            Loggers.Run(args(1))
            Return
        End If
        Dim program = Assembly.LoadFrom(args(0))
        DataReceivedPump.Start()
        program.EntryPoint.Invoke(Nothing, New Object() {args.Skip(1).ToArray()})
    End Sub
End Module
