Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Xunit

Public Class AddinBaseTests
    ''' <summary>
    ''' Each call makes a fresh, empty directory under the temp path, named by a new GUID without
    ''' hyphens, so tests never share output files.
    ''' </summary>
    Private Shared Function NewTargetDirectory() As String
        Dim directory = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(directory)
        Return directory
    End Function

    <Fact>
    Public Sub GenerateAddIn_CompilesTheClassWithItsGuidPortAndProfile()
        Dim targetDirectory = NewTargetDirectory()
        Dim profileFilename = Path.Combine(targetDirectory, "sample.cwpx")
        ' The bytes include 0 and 255, so the embedded resource is checked byte for byte rather
        ' than as text.
        Dim profileBytes = New Byte() {60, 112, 47, 62, 0, 255}
        File.WriteAllBytes(profileFilename, profileBytes)
        ' Guid and class name made as the Generate button makes them.
        Dim guidValue = Guid.NewGuid().ToString
        ' Hyphens become underscores so the name is a valid identifier; for example, "ab-cd" gives
        ' "CustomWorksEpdmAddin_ab_cd".
        Dim className = $"CustomWorksEpdmAddin_{guidValue.Replace("-"c, "_"c)}"

        Dim results = AddinBase.GenerateAddIn(profileFilename, targetDirectory, 8123, guidValue, className)

        Assert.Empty(results.Errors)
        Dim addin = Assembly.LoadFrom(Path.Combine(targetDirectory, className & ".dll"))
        Dim addinType = addin.GetType(className, True)
        Assert.Equal(guidValue, addinType.GetCustomAttribute(Of GuidAttribute)().Value)
        Assert.True(addinType.GetCustomAttribute(Of ComVisibleAttribute)().Value)
        ' This works because the generated class has a public parameterless constructor that
        ' passes the port to the base constructor.
        Dim instance = Activator.CreateInstance(addinType)
        Assert.Equal(8123, CInt(addinType.GetProperty("ServicePort").GetValue(instance)))
        ' The resource is looked up by the profile's file name alone, because the /resource option
        ' embeds it under that name.
        Using resource = addin.GetManifestResourceStream("sample.cwpx"), copy As New MemoryStream
            resource.CopyTo(copy)
            Assert.Equal(profileBytes, copy.ToArray())
        End Using
        ' GenerateAddIn copies the base library beside the add-in, which references it.
        Assert.True(File.Exists(Path.Combine(targetDirectory, "SolbeLiaSolidWorksEpdmAddin.dll")))
    End Sub

    <Fact>
    Public Sub GenerateAddIn_ReturnsErrorsForAClassNameThatIsNoIdentifier()
        Dim targetDirectory = NewTargetDirectory()
        Dim profileFilename = Path.Combine(targetDirectory, "sample.cwpx")
        File.WriteAllText(profileFilename, "<profile/>")

        ' A name that starts with a digit and contains a space makes the generated source fail to
        ' compile, and the failure comes back in the results.
        Dim results = AddinBase.GenerateAddIn(profileFilename, targetDirectory, 8123, Guid.NewGuid().ToString, "1 bad name")

        Assert.True(results.Errors.HasErrors)
    End Sub
End Class
