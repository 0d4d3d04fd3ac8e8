Public Module ProcessExtensions
    ''' <summary>
    ''' The character's name of a client: its window title up to the first " - ", the whole title
    ''' where there is none.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Name(ByVal p As Process) As String
        Dim title As String = p.MainWindowTitle
        Dim cut As Integer = title.IndexOf(" - ")
        If cut < 0 Then
            Return title
        End If
        Return title.Substring(0, cut)
    End Function

    ''' <summary>
    ''' The icon of the process's program file, 32x32 when large and 16x16 when not; Nothing where
    ''' that file can't be read.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetIcon(ByVal p As Process, ByVal large As Boolean) As Icon
        Dim size As Integer = If(large, 32, 16)
        Try
            Using ico As Icon = Icon.ExtractAssociatedIcon(p.MainModule.FileName)
                Return New Icon(ico, size, size)
            End Using
        Catch
            Return Nothing
        End Try
    End Function
End Module
