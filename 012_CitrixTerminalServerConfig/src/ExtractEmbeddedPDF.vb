' Copies every manifest resource of the executing assembly into a folder on disk and turns each
' dotted resource name into a relative path. The namespace prefix is stripped, each inner dot
' becomes a folder separator and the last dot keeps the extension. A flag on the instance makes
' later calls on the same object return at once after one full pass.
Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Extracts bundled Files from within the Exe if the exe is started
''' </summary>
Public Class ExtractEmbeddedPDF
    'extract the embedded resources into the given folder once
    Private isUnpacked As Boolean
    Public Async Function EnsureUnpacked(ByVal saveDirectory As String) As Task
        If isUnpacked Then Return

        Dim currentAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly

        Dim manifestResourceNames As String() = currentAssembly.GetManifestResourceNames()

        For Each resourceName As String In manifestResourceNames
            Dim sb As New StringBuilder()
            ' Example: "Ns.docs.manual.pdf" becomes ["docs","manual","pdf"], and the loop below
            ' builds docs\manual.pdf from it; an empty segment from two adjacent dots is written
            ' back as a dot.
            Dim pathNames As List(Of String) = resourceName.Replace(GetType(ExtractEmbeddedPDF).Namespace & ".", String.Empty).Split("."c).ToList()
            For i = 0 To pathNames.Count - 1
                Dim pathName As String = pathNames(i)
                If String.Equals(pathName, String.Empty) Then
                    sb.Append(".")
                Else
                    If i = pathNames.Count - 2 Then
                        sb.Append(pathName)
                        sb.Append("."c)
                    ElseIf i = pathNames.Count - 1 Then
                        sb.Append(pathName)
                    Else
                        sb.Append(pathName)
                        sb.Append("\"c)
                    End If
                End If
            Next
            Dim name As String = Path.Combine(saveDirectory, sb.ToString())

            ' FileMode.Create overwrites an existing file, and every folder in the built path must
            ' already exist because none is created here.
            Using stream As Stream = currentAssembly.GetManifestResourceStream(resourceName), fs As New FileStream(name, FileMode.Create, FileAccess.ReadWrite)
                Await stream.CopyToAsync(fs)
            End Using
        Next

        ' Set only after all resources are written, so an exception part way leaves it false and
        ' the next call copies everything again.
        isUnpacked = True

    End Function
End Class
