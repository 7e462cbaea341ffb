' Stand-in for the Windows Script runtime's Scripting.FileSystemObject, which CreateObject finds by its ProgId:
' only what DataLayer's TextFileLogging calls, OpenTextFile for writing and its TextStream.
Namespace Global.Scripting

    <Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
    Friend Class FileSystemObject

        ''' <summary>IOMode 8 appends and 2 writes anew; the file is made when missing, as TextFileLogging asks.</summary>
        Public Function OpenTextFile(ByVal FileName As String, ByVal IOMode As Integer, ByVal Create As Boolean) As TextStream
            Return New TextStream(New IO.StreamWriter(FileName, IOMode = 8))
        End Function
    End Class

    Friend Class TextStream
        Private ReadOnly Writer As IO.StreamWriter

        Public Sub New(ByVal writer As IO.StreamWriter)
            Me.Writer = writer
        End Sub

        Public Sub WriteLine(ByVal Text As String)
            Writer.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            Writer.Close()
        End Sub
    End Class

End Namespace
