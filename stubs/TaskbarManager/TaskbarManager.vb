' Stand-in for TaskbarManager of the WindowsAPICodePack shell package, which no registry here
' serves: only the members GHB calls. It keeps the application id given to each window and prints
' it, so a run shows which taskbar group the window joined.
Namespace Microsoft.WindowsAPICodePack.Taskbar
    Public Class TaskbarManager
        Private ReadOnly appIds As New Dictionary(Of IntPtr, String)

        ' The stand-in taskbar is always there.
        Public Shared ReadOnly Property IsPlatformSupported As Boolean = True

        Public Shared ReadOnly Property Instance As New TaskbarManager()

        Public Sub SetApplicationIdForSpecificWindow(ByVal windowHandle As IntPtr, ByVal appId As String)
            appIds(windowHandle) = appId
            Console.WriteLine("taskbar: window " & windowHandle.ToString() & " joins group " & appId)
        End Sub
    End Class
End Namespace
