' Stand-in for ArcMap of ArcGIS Desktop, which cannot be had here: the start of the host. Usage:
' mono ArcMap.exe <folder.gdb>
Public Module Program
    <STAThread>
    Public Function Main(ByVal args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("Usage: mono ArcMap.exe <folder.gdb>")
            Return 1
        End If
        Application.EnableVisualStyles()
        Dim host As HostApplication
        Try
            host = New HostApplication(args(0))
        Catch ex As IO.IOException
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        Application.Run(host.MainForm)
        Return 0
    End Function
End Module
