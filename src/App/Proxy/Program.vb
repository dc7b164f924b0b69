Namespace Proxy

    ''' <summary>Starts the program: the main window.</summary>
    Module Program

        <STAThread()>
        Sub Main()
            Application.EnableVisualStyles()
            Application.Run(New MainForm())
        End Sub

    End Module

End Namespace
