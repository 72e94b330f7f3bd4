' Reads and writes objects as XML files with XmlSerializer, using one shared method for each
' direction. Reading returns Nothing when the content cannot be deserialized. Writing overwrites
' the target and reports a missing folder or denied access in a message box whose title holds the
' product name, version and file name, while other errors reach the caller.
Option Strict On

Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' XML Serializer to handle Objects
''' </summary>
Public NotInheritable Class cXML_Serializer

    ''' <summary>
    ''' Built once, when the class is first used.
    ''' </summary>
    Private Shared _MessageBoxCaption As String = String.Format("Dalnono - {0} {1}", Application.ProductName, Application.ProductVersion)

    ''' <summary>
    ''' Returns Nothing for an empty file name or for content that cannot be deserialised. A
    ''' missing file throws from the FileStream constructor, outside the Try.
    ''' </summary>
    Public Shared Function XMLDeSerialize(Of T)(ByVal FileName As String) As T
        If String.IsNullOrEmpty(FileName) Then Return Nothing

        Dim _Value As Object = Nothing
        Dim ReaderSerializer As New XmlSerializer(GetType(T))
        Dim myFileStream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
        Try
            _Value = ReaderSerializer.Deserialize(myFileStream)
        Catch ex As Exception
        Finally
            ' Closed in Finally, so the file is released whether or not deserialization succeeded.
            myFileStream.Close()
        End Try
        Return DirectCast(_Value, T)
    End Function

    Public Shared Sub XMLSerialize(ByVal Obj As Object, ByVal FileName As String)
        ' The serializer is built from the runtime type of Obj, so members of a derived type are
        ' written too; an Obj of Nothing throws here, outside the Try.
        Dim SerializerType As XmlSerializer = New XmlSerializer(Obj.GetType)
        Try
            ' FileMode.Create replaces any existing file at that path.
            Using myReaderStream = New FileStream(FileName, FileMode.Create)
                SerializerType.Serialize(myReaderStream, Obj) : myReaderStream.Close()
            End Using
        Catch ex As DirectoryNotFoundException
            MessageBox.Show(String.Format(My.Resources.CanNotWrite_NoFileNameSpecified, Environment.NewLine), String.Format("{0} {1}", _MessageBoxCaption, FileName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As UnauthorizedAccessException
            MessageBox.Show(String.Format(My.Resources.CanNotWrite_UnauthorizedException, Environment.NewLine, FileName), String.Format("{0} {1}", _MessageBoxCaption, FileName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
