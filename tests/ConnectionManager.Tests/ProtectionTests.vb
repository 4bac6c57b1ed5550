Imports System.Configuration
Imports System.Xml

''' <summary>
''' A custom protection provider for the tests: its "encryption" keeps the section as it is.
''' </summary>
Public Class PlainProtectedConfigurationProvider
    Inherits ProtectedConfigurationProvider

    ''' <summary>
    ''' Encrypt wraps the node's inner XML in one EncryptedData element, so the saved section keeps
    ''' its add elements readable inside that wrapper, which is the shape the final assertion looks
    ''' for.
    ''' </summary>
    Public Overrides Function Encrypt(ByVal node As XmlNode) As XmlNode
        Dim document As New XmlDocument()
        document.LoadXml("<EncryptedData>" & node.InnerXml & "</EncryptedData>")
        Return document.DocumentElement
    End Function

    ''' <summary>
    ''' Decrypt returns the node it is given, so the section is read from the EncryptedData element
    ''' that Encrypt or the test file wrote.
    ''' </summary>
    Public Overrides Function Decrypt(ByVal encryptedNode As XmlNode) As XmlNode
        Return encryptedNode
    End Function
End Class

Public Class ProtectionTests
    <Fact>
    Public Sub CustomProviderReadFromTheFileIsShownAndKeptOnSave()
        Dim fileName As String = TempFile("app.config", "<?xml version=""1.0"" encoding=""utf-8""?>
<configuration>
  <configProtectedData>
    <providers>
      <add name=""PlainProvider"" type=""ConnectionManager.Tests.PlainProtectedConfigurationProvider, ConnectionManager.Tests"" />
    </providers>
  </configProtectedData>
  <connectionStrings configProtectionProvider=""PlainProvider"">
    <EncryptedData><add name=""Main"" connectionString=""Data Source=a"" providerName=""System.Data.SqlClient"" /></EncryptedData>
  </connectionStrings>
</configuration>")
        ' The file declares PlainProvider under configProtectedData and names it on the section,
        ' so the protection combo box must select it at index 3, after the three entries ahead of
        ' it.
        Using form As FormConnectionManager = OpenForm(fileName)
            Assert.Equal(3, form.ToolStripComboBoxProtection.SelectedIndex)
            Assert.Equal("PlainProvider", form.ToolStripComboBoxProtection.Text)
            ' Renaming a row gives the save something to write; the saved text must still name
            ' PlainProvider and hold the renamed row wrapped by Encrypt, so the provider read from
            ' the file is used again on save.
            form.ConnectionStrings.Rows(0)("Name") = "Renamed"
            form.MenuItemFileSave.PerformClick()
            Dim saved As String = IO.File.ReadAllText(fileName)
            Assert.Contains("configProtectionProvider=""PlainProvider""", saved)
            Assert.Contains("<EncryptedData><add name=""Renamed""", saved)
        End Using
    End Sub
End Class
