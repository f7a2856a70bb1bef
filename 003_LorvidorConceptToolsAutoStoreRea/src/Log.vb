Namespace Global.Lorvidor.Core.Diagnostics.Log

    ''' <summary>
    ''' A log message: its text followed by the named values appended to it.
    ''' </summary>
    Public Class Message
        Private ReadOnly _text As StringBuilder

        Sub New(text As String)
            _text = New StringBuilder(text)
        End Sub

        Public Function Append(name As String, value As String) As Message
            _text.Append($" | {name}: {value}")
            Return Me
        End Function

        Public Overrides Function ToString() As String
            Return _text.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Writes one line per call on the console: time, level and message.
    ''' </summary>
    Public Class Logger
        Public Sub Information(message As Message)
            Write("INFORMATION", message.ToString())
        End Sub

        Public Sub Alert(message As Message)
            Write("ALERT", message.ToString())
        End Sub

        Public Sub Debug(message As Message)
            Write("DEBUG", message.ToString())
        End Sub

        Public Sub [Error](message As Message, exception As Exception)
            Write("ERROR", $"{message} | error: {exception.Message.Replace(Environment.NewLine, " ")}")
        End Sub

        Private Shared Sub Write(level As String, text As String)
            Console.WriteLine($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {level} {text}")
        End Sub
    End Class

End Namespace
