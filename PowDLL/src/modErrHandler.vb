''' <summary>Messages and the message-box style of WriteDataToFile (file names and overwriting).</summary>
Public Module modErrHandler
    ''' <summary>OK overwrites, Cancel keeps the existing file.</summary>
    Public Const mDeleteFileBoxStyle As MsgBoxStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation

    ''' <summary>The message for an error code, for a message box.</summary>
    Public Function ErrMsgPop(ByVal code As Integer) As String
        Return ErrMsg(code, "")
    End Function

    ''' <summary>
    ''' The text for a code: 52 no folder given, 53 the overwrite question for the file arg,
    ''' 54 the suffix that numbers a file name (arg is the number), 56 an unknown file type arg.
    ''' Every answer is plain text, which is what mode "TextOnly" asks for.
    ''' </summary>
    Public Function ErrMsg(ByVal code As Integer, ByVal arg As Object, Optional ByVal mode As String = "") As String
        Select Case code
            Case 52
                Return "A folder must be given for the file to write."
            Case 53
                Return "The file " & CStr(arg) & " already exists. OK overwrites it, Cancel writes to a new numbered name."
            Case 54
                Return "_" & CStr(arg)
            Case 56
                Return "Unknown file type: " & CStr(arg)
            Case Else
                Return "Error " & code
        End Select
    End Function
End Module
