''' <summary>
''' The shortcut in the user's Startup folder that starts this program when the user signs in.
''' </summary>
Public Class StartupShortcut

    Dim path As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Startup),
                                         IO.Path.GetFileNameWithoutExtension(Environment.ProcessPath) & ".lnk")

    Public ReadOnly Property Exists As Boolean
        Get
            Return IO.File.Exists(path)
        End Get
    End Property

    Public Sub Add()
        Dim shell As Object = CreateObject("WScript.Shell")
        Dim link As Object = shell.CreateShortcut(path)
        link.TargetPath = Environment.ProcessPath
        ' icon.ico is loaded from the working directory, so the shortcut starts in the program's folder.
        link.WorkingDirectory = IO.Path.GetDirectoryName(Environment.ProcessPath)
        link.Save()
    End Sub

    Public Sub Remove()
        IO.File.Delete(path)
    End Sub

End Class
