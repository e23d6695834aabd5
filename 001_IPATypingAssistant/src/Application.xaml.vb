Imports System.Windows.Threading

''' <summary>
''' The partial declarations in Classes add the Startup, Exit and unhandled-exception handlers to
''' this class.
''' </summary>
Class Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

End Class
