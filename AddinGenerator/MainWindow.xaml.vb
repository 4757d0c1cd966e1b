' Validates a profile file, target directory, service port, GUID and class name from the window's
' text boxes and passes them to AddinBase.GenerateAddIn, then reports its compiler errors or
' success in a message box. The GUID and class name must come from the generate-GUID button, which
' fills both boxes together. Target directory and profile path are restored from user settings on
' load and saved on close, so they carry over between sessions. The GUID and class name are not
' saved and must be regenerated each run.
Imports System.IO
Imports SolbeLia.SolidWorks.EpdmAddin
Imports System.Text
Imports System.Windows

Public Class MainWindow
    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure with one message. Generation is
    ''' only reached once every field has passed.
    ''' </summary>
    Private Sub GenerateButton_Click(sender As Object, e As RoutedEventArgs) Handles GenerateButton.Click
        If String.IsNullOrEmpty(FilenameTextBox.Text) Then
            MessageBox.Show("Please enter or browse profile filename.")
            Return
        End If

        If Not File.Exists(FilenameTextBox.Text) Then
            MessageBox.Show("The profile does not exist. Please browse for an existing profile.")
            Return
        End If

        If String.IsNullOrEmpty(TargetDirectoryTextBox.Text) Then
            MessageBox.Show("Please enter or browse target directory.")
            Return
        End If

        If String.IsNullOrEmpty(ServicePortTextBox.Text) Then
            MessageBox.Show("Please enter service port number.")
            Return
        End If

        ' Any value Integer.TryParse accepts passes, including zero or negative numbers, because
        ' no range check follows.
        Dim servicePort As Integer = 0
        If Not Integer.TryParse(ServicePortTextBox.Text, servicePort) Then
            MessageBox.Show("Service port number must be an integer.")
            Return
        End If

        If Not Directory.Exists(TargetDirectoryTextBox.Text) Then
            MessageBox.Show("The target directory does not exist. Please browse for an existing directory.")
            Return
        End If

        Dim guidText As String = GuidTextBox.Text
        If String.IsNullOrWhiteSpace(guidText) Then
            MessageBox.Show("Please generate guid.")
            Return
        End If

        Dim className As String = ClassNameTextBox.Text
        If String.IsNullOrWhiteSpace(className) Then
            MessageBox.Show("Please generate class name.")
            Return
        End If

        Dim compilerResults As System.CodeDom.Compiler.CompilerResults = Nothing

        Try
            ' If generation throws, the handler returns before reading compilerResults. The
            ' Nothing it starts with is never dereferenced.
            compilerResults = AddinBase.GenerateAddIn(FilenameTextBox.Text, TargetDirectoryTextBox.Text, servicePort, guidText, className)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Failed to generate add-in")
            Return
        End Try

        Dim messageBuilder = New StringBuilder
        messageBuilder.AppendLine("Results:")

        ' The CodeDom Errors collection also holds warnings, so a warning alone lands in this
        ' branch and is listed under "Errors:".
        If compilerResults.Errors.Count > 0 Then
            messageBuilder.AppendLine("Errors:")
            For Each [error] As System.CodeDom.Compiler.CompilerError In compilerResults.Errors
                messageBuilder.AppendLine([error].ErrorText)
            Next
        Else
            messageBuilder.AppendLine("Add-in generated successfully.")
        End If

        MessageBox.Show(messageBuilder.ToString())
    End Sub

    Private Sub BrowseTargetDirectoryButton_Click(sender As Object, e As RoutedEventArgs) Handles BrowseTargetDirectoryButton.Click
        Using dialog As New Forms.FolderBrowserDialog
            dialog.Description = "Browse for target directory"
            ' An empty box opens the dialog at the user's Desktop. Otherwise it starts at the
            ' current text, which may not exist.
            If String.IsNullOrEmpty(TargetDirectoryTextBox.Text) Then
                dialog.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Else
                dialog.SelectedPath = TargetDirectoryTextBox.Text
            End If

            If dialog.ShowDialog = Forms.DialogResult.OK Then
                TargetDirectoryTextBox.Text = dialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub BrowseProfileButton_Click(sender As Object, e As RoutedEventArgs) Handles BrowseProfileButton.Click
        Using dlg As New Forms.OpenFileDialog
            dlg.Filter = "CustomWorks Profiles (*.cwpx)|*.cwpx"

            ' Preselects the previously chosen profile so the dialog opens beside it.
            If Not String.IsNullOrEmpty(FilenameTextBox.Text) Then
                dlg.FileName = FilenameTextBox.Text
            End If

            ' A cancelled dialog leaves the text box unchanged.
            If dlg.ShowDialog = Forms.DialogResult.OK Then
                FilenameTextBox.Text = dlg.FileName
            End If
        End Using
    End Sub

    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Values are saved as typed, even if invalid. MainWindow_Loaded puts them back on the next
        ' start.
        My.Settings.TargetDirectory = TargetDirectoryTextBox.Text
        My.Settings.SelectedProfile = FilenameTextBox.Text
        My.Settings.Save()
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        TargetDirectoryTextBox.Text = My.Settings.TargetDirectory
        FilenameTextBox.Text = My.Settings.SelectedProfile
    End Sub

    Private Sub OpenTargetDirectoryButton_Click(sender As Object, e As RoutedEventArgs) Handles OpenTargetDirectoryButton.Click
        ' A missing directory is ignored without a message.
        If Not Directory.Exists(TargetDirectoryTextBox.Text) Then
            Return
        End If

        Process.Start("Explorer.exe", TargetDirectoryTextBox.Text)
    End Sub

    Private Sub GenerateGuid_Click(sender As Object, e As RoutedEventArgs) Handles GenerateGuidButton.Click
        Dim guidValue = System.Guid.NewGuid().ToString
        GuidTextBox.Text = guidValue
        ' Hyphens are replaced because they can't appear in an identifier. For example,
        ' 1b4e28ba-2fa1-11d2-883f-0016d3cca427 becomes
        ' CustomWorksEpdmAddin_1b4e28ba_2fa1_11d2_883f_0016d3cca427.
        ClassNameTextBox.Text = $"CustomWorksEpdmAddin_{guidValue.Replace("-"c, "_"c)}"
    End Sub
End Class
