Imports Mono.Unix
Imports Mono.Unix.Native

''' <summary>
''' The service's console start: opens MainApp and closes it on Enter, Ctrl+C or SIGTERM.
''' </summary>
Module Program
    Sub Main()
        Dim app As New MainApp
        Dim stopRequested As New Threading.ManualResetEvent(False)

        app.Open()
        Console.WriteLine("LanraLor is running. Press Enter to stop.")

        Dim signals As New Threading.Thread(Sub()
                                                UnixSignal.WaitAny(New UnixSignal() {New UnixSignal(Signum.SIGTERM), New UnixSignal(Signum.SIGINT)})
                                                stopRequested.Set()
                                            End Sub)
        signals.IsBackground = True
        signals.Start()

        ' Without a console (stdin at its end) only a signal stops the service.
        Dim keyboard As New Threading.Thread(Sub()
                                                 If Console.ReadLine() IsNot Nothing Then stopRequested.Set()
                                             End Sub)
        keyboard.IsBackground = True
        keyboard.Start()

        stopRequested.WaitOne()
        app.Close()
        Environment.Exit(0)
    End Sub
End Module
