Imports System.CodeDom.Compiler
Imports System.IO

''' <summary>
''' Base class of every add-in that the generator compiles; it carries the service port that the
''' add-in was made for.
''' </summary>
Public MustInherit Class AddinBase
    Public ReadOnly Property ServicePort As Integer

    Protected Sub New(servicePort As Integer)
        Me.ServicePort = servicePort
    End Sub

    ''' <summary>
    ''' Compiles a COM-visible add-in class named <paramref name="className"/> into the target
    ''' directory, with the profile embedded under its file name, and copies this library beside it.
    ''' A source that does not compile comes back as errors in the results.
    ''' </summary>
    Public Shared Function GenerateAddIn(profileFilename As String, targetDirectory As String, servicePort As Integer, guid As String, className As String) As CompilerResults
        Dim libraryPath = GetType(AddinBase).Assembly.Location
        Dim source = String.Join(vbCrLf,
            "<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.Guid(""" & guid & """)>",
            "Public Class " & className,
            "    Inherits SolbeLia.SolidWorks.EpdmAddin.AddinBase",
            "    Public Sub New()",
            "        MyBase.New(" & servicePort & ")",
            "    End Sub",
            "End Class")

        Dim parameters As New CompilerParameters({libraryPath}, Path.Combine(targetDirectory, className & ".dll"))
        ' Mono's provider ignores EmbeddedResources; the compiler option works on both platforms.
        parameters.CompilerOptions = "/resource:""" & profileFilename & """"

        File.Copy(libraryPath, Path.Combine(targetDirectory, Path.GetFileName(libraryPath)), True)
        Using provider As New VBCodeProvider
            Return provider.CompileAssemblyFromSource(parameters, source)
        End Using
    End Function
End Class
