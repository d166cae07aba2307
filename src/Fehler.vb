Namespace Fehler

    ''' <summary>
    ''' Thrown when the help cannot be used at all, e.g. no configuration file can be obtained.
    ''' </summary>
    Public Class WarningException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Thrown when a help topic cannot be shown; the message can be shown to the user as it is.
    ''' </summary>
    Public Class InfoException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Fehlerprotokoll: schreibt über System.Diagnostics.Trace, das aufrufende Programm wählt die
    ''' Listener.
    ''' </summary>
    Public Class Protocol

        ''' <summary>
        ''' Writes the exception with its inner exceptions and stack traces.
        ''' </summary>
        Public Shared Sub Write(ex As Exception)
            Trace.TraceError(ex.ToString())
        End Sub

    End Class

End Namespace
