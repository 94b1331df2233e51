' The start program: opens the project folder (the one given, or the one this program runs from)
' in the Foxtable stand-in host and runs it until the main window closes.
Module Program
    <STAThread>
    Sub Main(args As String())
        Foxtable.Host.Run(If(args.Length > 0, args(0), AppDomain.CurrentDomain.BaseDirectory))
    End Sub
End Module
