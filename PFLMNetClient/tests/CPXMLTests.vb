' Builds a licence status response with CPXML from one licence, reloads it as XML and checks that
' CPXML's parser reports success and recovers that licence's product name.
Imports System.Xml
Imports Xunit

Public Class CPXMLTests
    <Fact>
    Public Sub LicenseStatusResponseParsesWhatItsBuilderWrote()
        Dim xmlUtil As New CPXML
        Dim udtLicense As New CLicense
        udtLicense.ProductName = "Product"
        udtLicense.LicensedSeats = 2
        Dim Doc As New XmlDocument
        Doc.LoadXml(xmlUtil.BuildLicenseStatusResponse(New ArrayList From {udtLicense}, New ArrayList))

        Dim udtLicenses As New ArrayList
        ' The parser fills the udtLicenses list it is handed.
        Assert.True(xmlUtil.ParseLicenseStatusResponse(Doc, udtLicenses, New ArrayList))
        Assert.Equal("Product", CType(udtLicenses(0), CLicense).ProductName)
    End Sub
End Class
