Imports System.Resources
Imports System.Windows
Imports System.Reflection
Imports System.IO

Partial Class Application
    Inherits Global.System.Windows.Application
#Region "Main function"

    <STAThread> _
    Public Shared Sub Main()
        Dim strArgs As String
        Dim strLoc As String

        ' The editor must sit in the same folder as this assembly.
        strLoc = Path.GetDirectoryName(GetType(Application).Assembly.Location) & "\ProfileEditor.exe"
        If File.Exists(strLoc) = True Then

            strArgs = String.Empty

            Dim args() As String = Environment.GetCommandLineArgs()

            ' Index 0 holds this program's own path, so the first user argument is at index 1. Any
            ' further arguments are dropped. It is quoted so that a path with spaces stays one
            ' argument.
            If args.Count > 1 Then

                strArgs = """" & args(1) & """"

            End If

            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(strLoc, strArgs))
        Else
            System.Windows.MessageBox.Show("CustomWorks Profile Editor is not installed." & vbCrLf & "Please run CustomWorks setup to install profile editor.", "Profile Editor not found", MessageBoxButton.OK, MessageBoxImage.Asterisk)
        End If
    End Sub

#End Region

End Class
