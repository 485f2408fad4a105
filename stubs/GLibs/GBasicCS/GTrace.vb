' Stand-in for the maker's GBasicCS assembly: trace output.
Namespace GBasicCS

    Public Enum TraceLevel
        Info = 1
        Warning = 2
    End Enum

    Public Enum TraceSourceEnum
        Handshake2 = 1
    End Enum

    ''' <summary>
    ''' Writes trace lines of one source to System.Diagnostics.Trace.
    ''' </summary>
    Public Class GTrace
        Private ReadOnly Source As TraceSourceEnum

        Public Sub New(ByVal Source As TraceSourceEnum)
            Me.Source = Source
        End Sub

        ''' <summary>The text is written as it is, never formatted.</summary>
        Public Sub Print(ByVal Level As TraceLevel, ByVal Text As String)
            Diagnostics.Trace.WriteLine(Date.Now.ToString("s") & " " & Source.ToString() & " " & Level.ToString() & ": " & Text)
        End Sub

        Public Sub Print(ByVal Level As TraceLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Print(Level, String.Format(Format, Args))
        End Sub
    End Class

End Namespace
