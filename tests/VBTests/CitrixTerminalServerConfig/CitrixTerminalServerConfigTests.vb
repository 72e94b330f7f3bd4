Imports System.IO
Imports Citrix_TerminalServer_Config
Imports Xunit

Namespace CitrixTerminalServerConfigTests

    Public Class ConfigFileTests

        <Fact>
        Public Sub ConfigFileIsWrittenAndReadBackBySerializer()
            ' The file name is built from a new Guid, so repeated or parallel runs do not collide;
            ' the Finally block deletes the file.
            Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cfg")
            Try
                Dim data As New cConfigData With {.RequestKey = "1234-ABCD-BA9X", .Path_ExcelWorkbook = "D:\Excel", .Path_ConfigFileUser = "%APPDATA%\HDB"}
                ' The data is written and then read back through the same serializer, so the test
                ' checks both directions.
                cXML_Serializer.XMLSerialize(data, file)

                Dim back As cConfigData = cXML_Serializer.XMLDeSerialize(Of cConfigData)(file)
                Assert.Equal("1234-ABCD-BA9X", back.RequestKey)
                Assert.Equal("D:\Excel", back.Path_ExcelWorkbook)
                Assert.Equal("%APPDATA%\HDB", back.Path_ConfigFileUser)
                ' AuthorisationCode is never set here, so it must come back as an empty string
                ' rather than Nothing.
                Assert.Equal(String.Empty, back.AuthorisationCode)
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub UnreadableConfigFileGivesNothing()
            ' GetTempFileName creates an empty file, which is then filled with text the serializer
            ' cannot read.
            Dim file As String = Path.GetTempFileName()
            Try
                IO.File.WriteAllText(file, "not a configuration")
                ' A file with other content and an empty path must both give Nothing instead of
                ' throwing.
                Assert.Null(cXML_Serializer.XMLDeSerialize(Of cConfigData)(file))
                Assert.Null(cXML_Serializer.XMLDeSerialize(Of cConfigData)(String.Empty))
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

    End Class

    Public Class SoftwareRegistrationTests

        <Fact>
        Public Sub WrongAnswerKeyIsRefused()
            Dim registration As New SoftwareRegistration("BA9", String.Empty)

            ' Once the key is refused, the registration stays a demo version with keys not valid
            ' and no remaining term.
            Assert.False(registration.Check("DEMO123-4567X"))
            Assert.True(registration.IsDemoVersion)
            Assert.False(registration.IsKeysOk)
            Assert.Equal(0, registration.RemainingTerm)
            ' An empty general key lets no empty answer pass.
            Assert.Equal(SoftwareRegistration.RegKeyVerifikation.RegKey_Falsche_Länge, registration.VerifyRegKey(registration.Requestkey, String.Empty))
        End Sub

        <Fact>
        Public Sub ChecksumWeighsHexDigitsAndRejectsOtherCharacters()
            Dim registration As New SoftwareRegistration("BA9", String.Empty)

            ' The hyphen is accepted, while G lies outside the hex digits and makes the checksum
            ' -1.
            Assert.Equal(53, registration.Pruefsumme_Code("1-A"))
            Assert.Equal("H", registration.Pruefzeichen_Code("1A"))
            Assert.Equal(-1, registration.Pruefsumme_Code("1G"))
        End Sub

    End Class

End Namespace
