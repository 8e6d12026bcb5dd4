''' <summary>
''' Filters and routes diagnostic text by numeric level. checkForReconnectErrorText, which
''' checkForReconnectError also uses for an exception, matches English, Russian, French and Spanish
''' fragments of broken-connection, null-reference and open-reader errors, and Send drops those plus
''' a second list of transport and timeout texts. Above level 6 a remaining message gets the current
''' stack trace, cut at the timer tick frame. Above 3 it is time-stamped and prepended to the main
''' form's debug box (emptied past 10240 characters), and the debug button turns red. At level 9 it
''' goes to SendErrorEmail, with subjectDetails or the text before the first stack frame as subject.
''' </summary>
Module DebugMessages
    Sub Send(ByVal message As String, Optional ByRef level As Integer = 1, Optional ByVal subjectDetails As String = "", Optional ByRef database As DatabaseHealth2.Database = Nothing)
        ' Reconnect-type messages are dropped at every level, including MSG_ERROR.
        If checkForReconnectErrorText(message) = True Then
            'do nothing.  We will wait for reconnect events until the final on fail.
        Else

            'messages containing any of these texts are suppressed.
            Dim position As Integer = message.IndexOf("A transport-level error has occurred when sending the request to the server.")
            If position = -1 Then position = message.IndexOf("is in transition")
            If position = -1 Then position = message.IndexOf("Valor de tiempo de espera caducado.") 'spanish for "timeout expired"
            If position = -1 Then position = message.IndexOf("Named Pipes Provider, error: 40")
            If position = -1 Then position = message.IndexOf("Shared Memory Provider, error: 0")
            If position = -1 Then position = message.IndexOf("el servidor no responde") '"The server is not responding" spanish
            If position = -1 Then position = message.IndexOf("de transporte al enviar la solicitud") 'spanish for "A transport-level error has occurred when sending the request to the server"
            If position = -1 Then

                If level > 6 Then
                    Dim stacktrace As String = System.Environment.StackTrace
                    Dim i As Integer = stacktrace.IndexOf("  at System.Windows.Forms.Timer.OnTick")
                    If i > 0 Then
                        stacktrace = stacktrace.Substring(0, i)
                    End If
                    stacktrace = stacktrace.Replace("   at System.Environment.get_StackTrace()", "")
                    message = message & vbCrLf & stacktrace
                End If

                If level > 3 Then
                    If MainForm IsNot Nothing Then
                        Dim existingMessages As String = MainForm.DebugTextBox.Text
                        Dim newMessage As String = Format(Now, "Long Time")
                        If existingMessages IsNot Nothing Then
                            If (existingMessages.Length > 10240) Then
                                existingMessages = ""
                            End If
                            MainForm.DebugTextBox.Text = newMessage & " : " & message & vbCrLf & existingMessages
                        Else
                            MainForm.DebugTextBox.Text = newMessage & " : " & message

                        End If
                        MainForm.DebugButton.BackColor = Color.Red
                    End If
                End If

                If level = MessageTypes.MSG_ERROR Then
                    Dim subject = "Debug Level 9"
                    Dim bottomLine As Integer = 0
                    If subjectDetails.Length > 0 Then
                        subject = subjectDetails
                    Else
                        bottomLine = message.IndexOf(vbCrLf & "   at ")
                        If bottomLine > 0 Then
                            subject = message.Substring(0, bottomLine)
                        End If
                    End If
                    SendErrorEmail(message, subject, database)
                End If
            End If
        End If

    End Sub

    Function checkForReconnectError(ByRef ex As Exception) As Boolean
        Dim reconnect As Boolean = checkForReconnectErrorText(ex.Message)
        Return (reconnect)
    End Function

    Function checkForReconnectErrorText(ByVal message As String) As Boolean
        Dim reconnect As Boolean = False
        If message.IndexOf("already an open DataReader associated with") <> -1 Then reconnect = True
        If message.IndexOf("не указывает на экземпляр объекта") <> -1 Then reconnect = True 'Russian
        If message.IndexOf("reference not set to an instance of an object") <> -1 Then reconnect = True
        If message.IndexOf("La référence d'objet n'est pas définie à une instance d'un objet.") <> -1 Then reconnect = True 'French
        If message.IndexOf("Referencia a objeto no establecida como instancia de un objeto") <> -1 Then reconnect = True 'spanish
        If message.IndexOf("el nivel del transporte al recibir los resultados del servidor") <> -1 Then reconnect = True 'spanish
        If message.IndexOf("transport-level error has occurred") <> -1 Then reconnect = True
        If message.IndexOf("connection Is broken And recovery Is Not possible") <> -1 Then reconnect = True
        If message.IndexOf("specified network name is no longer available") <> -1 Then reconnect = True
        If message.IndexOf("connection is broken") <> -1 Then reconnect = True
        Return reconnect
    End Function

    Enum MessageTypes
        MSG_ERROR = 9
    End Enum
End Module
