''' <summary>
''' Startup and exit behaviour here comes entirely from System.Windows.Application.
''' </summary>
Class Application
    Inherits System.Windows.Application
    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.
End Class
