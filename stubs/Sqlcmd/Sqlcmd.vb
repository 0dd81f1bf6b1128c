' sqlcmd stand-in: runs a script file on the server named by -S as the installer calls sqlcmd
' (-S server -i file -v name=value ...). It replaces $(name), splits the script into batches at lines
' that hold only GO and sends each with SqlClient and Windows authentication, printing rows and, as
' "Msg" lines, errors. As sqlcmd without -b, a failing batch is printed and the next one runs, and the
' exit code stays 0. A -v argument without "=", a missing input file or a server that can't be
' reached ends it with exit code 1. Standard input is never read.
Module Sqlcmd

    Function Main(ByVal args() As String) As Integer
        Dim server As String = "localhost"
        Dim inputFile As String = Nothing
        Dim variables As New Dictionary(Of String, String)
        For i As Integer = 0 To args.Length - 1
            Select Case args(i)
                Case "-S"
                    i += 1
                    server = args(i)
                Case "-i"
                    i += 1
                    inputFile = args(i)
                Case "-v"
                    While i + 1 < args.Length AndAlso Not args(i + 1).StartsWith("-")
                        i += 1
                        If Not args(i).Contains("=") Then
                            Console.WriteLine("Sqlcmd: '" & args(i) & "': Invalid argument. Enter '-?' for help.")
                            Return 1
                        End If
                        variables(args(i).Substring(0, args(i).IndexOf("="))) = args(i).Substring(args(i).IndexOf("=") + 1)
                    End While
            End Select
        Next

        If inputFile Is Nothing OrElse Not File.Exists(inputFile) Then
            Console.WriteLine("Sqlcmd: '" & inputFile & "': Invalid filename.")
            Return 1
        End If
        Dim script As String = File.ReadAllText(inputFile)
        For Each variable As KeyValuePair(Of String, String) In variables
            script = script.Replace("$(" & variable.Key & ")", variable.Value)
        Next

        Try
            Using connection As New SqlConnection("Server=" & server & ";Integrated Security=SSPI")
                connection.Open()
                For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim() = "" Then Continue For
                    Try
                        Using reader As SqlDataReader = New SqlCommand(batch, connection).ExecuteReader()
                            Do
                                If reader.FieldCount > 0 Then
                                    Dim values(reader.FieldCount - 1) As Object
                                    Dim rows As Integer = 0
                                    For column As Integer = 0 To reader.FieldCount - 1
                                        values(column) = reader.GetName(column)
                                    Next
                                    Console.WriteLine(String.Join(" ", values))
                                    While reader.Read()
                                        reader.GetValues(values)
                                        Console.WriteLine(String.Join(" ", values))
                                        rows += 1
                                    End While
                                    Console.WriteLine("(" & rows & " rows affected)")
                                End If
                            Loop While reader.NextResult()
                        End Using
                    Catch ex As SqlException
                        WriteErrors(ex)
                    End Try
                Next
            End Using
        Catch ex As SqlException
            WriteErrors(ex)
            Return 1
        End Try
        Return 0
    End Function

    Sub WriteErrors(ByVal ex As SqlException)
        For Each sqlError As SqlError In ex.Errors
            Console.WriteLine("Msg {0}, Level {1}, State {2}, Server {3}, Line {4}", sqlError.Number, sqlError.Class, sqlError.State, sqlError.Server, sqlError.LineNumber)
            Console.WriteLine(sqlError.Message)
        Next
    End Sub
End Module
