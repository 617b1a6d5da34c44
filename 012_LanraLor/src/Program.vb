Imports Mono.Unix
Imports Mono.Unix.Native

''' <summary>
''' The service's console start: opens MainApp and closes it on Enter, Ctrl+C or SIGTERM.
''' </summary>
Module Program
    Sub Main()
        Dim app As New MainApp
        Dim stopRequested As New Threading.ManualResetEvent(False)

        ' Under Mono the first form sets up the fonts of Windows Forms, which is not safe on two
        ' threads at once; the iPod and USB watcher threads each make a hidden form, so one is
        ' made here first.
        Using first As New Windows.Forms.Form
        End Using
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
