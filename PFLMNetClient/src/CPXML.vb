Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' Converts the licensing protocol's message objects to XML text and back. Each Build method
''' creates a fresh XmlDocument with an XML declaration, one root element in that message's own
''' schema namespace and one child element per property, and returns the serialized string. Each
''' Parse method walks a loaded XmlDocument with an XmlNodeReader, matches elements by name wherever
''' they sit, and copies the text node that follows into the object it was given.
''' DetermineMessageType lets a caller pick the right Parse method from the root element name.
''' ParseLicenseFile reads the license file from the application folder, decrypts it, checks it
''' against an embedded XSD through ValidateXMLConformsToSchema, and then extracts the customer data
''' and the licenses. The two validation fields are the only state shared between calls:
''' InitializeValidationEventHandler resets them before each validation, and the schema event
''' handler writes them.
''' </summary>
Friend Class CPXML
    ''' <summary>
    ''' Holds the message of the most recent schema event during a validation. The empty string set
    ''' by the reset means no event was seen, and ValidateXMLConformsToSchema treats any other value
    ''' as a failed validation.
    ''' </summary>
    Private m_strValidationErrors As String = ""
    ''' <summary>
    ''' Set together with m_strValidationErrors by ValidationEventHandler and cleared by
    ''' InitializeValidationEventHandler.
    ''' </summary>
    Private m_bValidationErrors As Boolean = False

    ' This method builds an XML document from a CHelloMessage object
    Public Function BuildHelloMessage(ByVal udtHelloMessage As CHelloMessage) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlNode
        Dim oXmlChildNode As System.Xml.XmlNode

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        ' The processing instruction named xml becomes the declaration at the top of the output.
        ' The encoding it names is only a label inside the string, because OuterXml returns a .NET
        ' string and performs no byte encoding.
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent node
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PHelloMsg", "http://www.flm-schemas.example/flm/PHelloMsgSchema.xsd")
        ' The root is created with a namespace URI and no prefix, so serialization writes that URI
        ' as the default namespace on the root. The children below use the same URI, so they
        ' inherit it without repeating the declaration.
        oXmlDoc.AppendChild(oXmlNode)
        oXmlChildNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "Passkey", "http://www.flm-schemas.example/flm/PHelloMsgSchema.xsd")
        ' InnerText stores the passkey as a single text node. Characters such as < and & are
        ' escaped when the document is serialized and unescaped again by the reader in the Parse
        ' methods, so the value comes back unchanged.
        oXmlChildNode.InnerText = udtHelloMessage.Passkey
        oXmlNode.AppendChild(oXmlChildNode)

        ' OuterXml returns the declaration and the element tree as one unindented string. Each
        ' call builds a new document, so no state carries over between messages.
        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CHelloMessageResponse object
    Public Function BuildHelloMessageResponse(ByVal udtHelloMessageResponse As CHelloMessageResponse) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        ' These are declared as XmlElement while CreateNode returns XmlNode, so the assignments
        ' rely on Visual Basic's implicit narrowing conversion. The conversion succeeds because
        ' every node created here has type Element.
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNode As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PHelloMsgResponse", "http://www.flm-schemas.example/flm/PHelloMsgResponseSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)
        ' OldPasskey is written before NewPasskey. ParseHelloMessageResponse accepts the two in
        ' either order because it keeps a separate flag for each.
        oXmlChildNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "OldPasskey", "http://www.flm-schemas.example/flm/PHelloMsgResponseSchema.xsd")
        oXmlChildNode.InnerText = udtHelloMessageResponse.OldPasskey
        oXmlNode.AppendChild(oXmlChildNode)
        oXmlChildNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "NewPasskey", "http://www.flm-schemas.example/flm/PHelloMsgResponseSchema.xsd")
        oXmlChildNode.InnerText = udtHelloMessageResponse.NewPasskey
        oXmlNode.AppendChild(oXmlChildNode)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CLicenseRequest object
    Public Function BuildLicenseRequest(ByVal udtLicenseRequest As CLicenseRequest) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNodePasskey As System.Xml.XmlElement
        Dim oXmlChildNodeSerialNumber As System.Xml.XmlElement
        Dim oXmlChildNodeAccessCode As System.Xml.XmlElement
        Dim oXmlChildNodePCName As System.Xml.XmlElement
        Dim oXmlChildNodeUserName As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PLicenseRequest", "http://www.flm-schemas.example/flm/PLicenseRequestSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)

        ' The five children follow a fixed order: Passkey, SerialNumber, AccessCode, PCName,
        ' UserName. ParseLicenseRequest needs all five names but does not depend on their order.
        oXmlChildNodePasskey = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "Passkey", "http://www.flm-schemas.example/flm/PLicenseRequestSchema.xsd")
        oXmlChildNodePasskey.InnerText = udtLicenseRequest.Passkey
        oXmlNode.AppendChild(oXmlChildNodePasskey)

        oXmlChildNodeSerialNumber = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "SerialNumber", "http://www.flm-schemas.example/flm/PLicenseRequestSchema.xsd")
        oXmlChildNodeSerialNumber.InnerText = udtLicenseRequest.SerialNumber
        oXmlNode.AppendChild(oXmlChildNodeSerialNumber)

        oXmlChildNodeAccessCode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "AccessCode", "http://www.flm-schemas.example/flm/PLicenseRequestSchema.xsd")
        oXmlChildNodeAccessCode.InnerText = udtLicenseRequest.AccessCode
        oXmlNode.AppendChild(oXmlChildNodeAccessCode)

        oXmlChildNodePCName = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PCName", "http://www.flm-schemas.example/flm/PLicenseRequestSchema.xsd")
        oXmlChildNodePCName.InnerText = udtLicenseRequest.PCName
        oXmlNode.AppendChild(oXmlChildNodePCName)

        oXmlChildNodeUserName = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "UserName", "http://www.flm-schemas.example/flm/PLicenseRequestSchema.xsd")
        oXmlChildNodeUserName.InnerText = udtLicenseRequest.UserName
        oXmlNode.AppendChild(oXmlChildNodeUserName)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CLicenseRequestResponse object
    Public Function BuildLicenseRequestResponse(ByVal udtLicenseRequestResponse As CLicenseRequestResponse) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNodeErrorCode As System.Xml.XmlElement
        Dim oXmlChildNodeErrorDescription As System.Xml.XmlElement
        Dim oXmlChildNodeOldPasskey As System.Xml.XmlElement
        Dim oXmlChildNodeNewPasskey As System.Xml.XmlElement
        Dim oXmlChildNodeCustomerNumber As System.Xml.XmlElement
        Dim oXmlChildNodeHandle As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PLicenseRequestResponse", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)

        ' Each of the six properties is assigned to InnerText. A property that is not a String is
        ' turned into text by Visual Basic's implicit conversion.
        oXmlChildNodeErrorCode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "ErrorCode", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlChildNodeErrorCode.InnerText = udtLicenseRequestResponse.ErrorCode
        oXmlNode.AppendChild(oXmlChildNodeErrorCode)

        oXmlChildNodeErrorDescription = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "ErrorDescription", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlChildNodeErrorDescription.InnerText = udtLicenseRequestResponse.ErrorDescription
        oXmlNode.AppendChild(oXmlChildNodeErrorDescription)

        oXmlChildNodeOldPasskey = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "OldPasskey", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlChildNodeOldPasskey.InnerText = udtLicenseRequestResponse.OldPasskey
        oXmlNode.AppendChild(oXmlChildNodeOldPasskey)

        oXmlChildNodeNewPasskey = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "NewPasskey", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlChildNodeNewPasskey.InnerText = udtLicenseRequestResponse.NewPasskey
        oXmlNode.AppendChild(oXmlChildNodeNewPasskey)

        oXmlChildNodeCustomerNumber = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "CustomerNumber", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlChildNodeCustomerNumber.InnerText = udtLicenseRequestResponse.CustomerNumber
        oXmlNode.AppendChild(oXmlChildNodeCustomerNumber)

        ' Handle is the last of the six children. ParseLicenseRequestResponse needs all six names
        ' present before it reports success, in any order.
        oXmlChildNodeHandle = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "Handle", "http://www.flm-schemas.example/flm/PLicenseRequestResponseSchema.xsd")
        oXmlChildNodeHandle.InnerText = udtLicenseRequestResponse.Handle
        oXmlNode.AppendChild(oXmlChildNodeHandle)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CHeartbeatMessage object
    Public Function BuildHeartbeatMessage(ByVal udtHeartbeatMessage As CHeartbeatMessage) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNodePasskey As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PHeartbeatMsg", "http://www.flm-schemas.example/flm/PHeartbeatMsgSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)
        ' This has the same single-child shape as the hello message but uses the heartbeat
        ' namespace. ParseHeartbeatMessage copies whatever passkey it finds, whereas
        ' ParseHelloMessage compares its passkey with a fixed value.
        oXmlChildNodePasskey = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "Passkey", "http://www.flm-schemas.example/flm/PHeartbeatMsgSchema.xsd")
        oXmlChildNodePasskey.InnerText = udtHeartbeatMessage.Passkey
        oXmlNode.AppendChild(oXmlChildNodePasskey)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CHeartbeatMessageResponse object
    Public Function BuildHeartbeatMessageResponse(ByVal udtHeartbeatMessageResponse As CHeartbeatMessageResponse) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNodeValidationCode As System.Xml.XmlElement
        Dim oXmlChildNodeOldPasskey As System.Xml.XmlElement
        Dim oXmlChildNodeNewPasskey As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PHeartbeatMsgResponse", "http://www.flm-schemas.example/flm/PHeartbeatMsgResponseSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)

        ' ValidationCode, OldPasskey and NewPasskey are the three names that
        ' ParseHeartbeatMessageResponse waits for before it returns True.
        oXmlChildNodeValidationCode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "ValidationCode", "http://www.flm-schemas.example/flm/PHeartbeatMsgResponseSchema.xsd")
        oXmlChildNodeValidationCode.InnerText = udtHeartbeatMessageResponse.ValidationCode
        oXmlNode.AppendChild(oXmlChildNodeValidationCode)

        oXmlChildNodeOldPasskey = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "OldPasskey", "http://www.flm-schemas.example/flm/PHeartbeatMsgResponseSchema.xsd")
        oXmlChildNodeOldPasskey.InnerText = udtHeartbeatMessageResponse.OldPasskey
        oXmlNode.AppendChild(oXmlChildNodeOldPasskey)

        oXmlChildNodeNewPasskey = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "NewPasskey", "http://www.flm-schemas.example/flm/PHeartbeatMsgResponseSchema.xsd")
        oXmlChildNodeNewPasskey.InnerText = udtHeartbeatMessageResponse.NewPasskey
        oXmlNode.AppendChild(oXmlChildNodeNewPasskey)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CLicenseReleaseMessage object
    Public Function BuildLicenseReleaseMessage(ByVal udtLicenseReleaseMessage As CLicenseReleaseMessage) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNodeHandle As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PLicenseReleaseMsg", "http://www.flm-schemas.example/flm/PLicenseReleaseMsgSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)

        ' Only the handle is sent. ParseLicenseReleaseMessage returns on the first Handle element
        ' it meets.
        oXmlChildNodeHandle = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "Handle", "http://www.flm-schemas.example/flm/PLicenseReleaseMsgSchema.xsd")
        oXmlChildNodeHandle.InnerText = udtLicenseReleaseMessage.Handle
        oXmlNode.AppendChild(oXmlChildNodeHandle)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from a CLicenseStatusRequest object
    Public Function BuildLicenseStatusRequest(ByVal udtLicenseStatusRequest As CLicenseStatusRequest) As String
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNodeGUID As System.Xml.XmlElement

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PLicenseStatusRequest", "http://www.flm-schemas.example/flm/PLicenseStatusRequestSchema.xsd")
        oXmlDoc.AppendChild(oXmlNode)

        ' The GUID property is written as plain text, and nothing here checks its format.
        oXmlChildNodeGUID = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "GUID", "http://www.flm-schemas.example/flm/PLicenseStatusRequestSchema.xsd")
        oXmlChildNodeGUID.InnerText = udtLicenseStatusRequest.GUID
        oXmlNode.AppendChild(oXmlChildNodeGUID)

        Return oXmlDoc.OuterXml
    End Function

    ' This method builds an XML document from an array list of CLicense objects
    ' and an array list of CActiveLicense objects (there is a one to many relationship
    ' between active licenses and a serial)
    Public Function BuildLicenseStatusResponse(ByVal udtLicenses As ArrayList, ByVal udtActiveLicenses As ArrayList) As String
        ' This is the loop counter for both lists. Each Item call narrows it to Integer through
        ' implicit conversion.
        Dim lIndex As Long
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim oXmlProcessingInstruction As System.Xml.XmlProcessingInstruction
        Dim oXmlNode As System.Xml.XmlElement
        Dim oXmlChildNode As System.Xml.XmlElement
        Dim oXmlGrandChildNode As System.Xml.XmlElement
        Dim udtLicense As CLicense
        Dim udtActiveLicense As CActiveLicense
        Dim oXmlParentNodeAvailLicenses As System.Xml.XmlElement
        Dim oXmlParentNodeActiveLicenses As System.Xml.XmlElement
        Dim strLastHeartbeat As String
        Dim dtLastHeartbeatDate As DateTime

        oXmlDoc = New System.Xml.XmlDocument        ' Initialize XML document
        ' Create the XML Processing Instruction
        oXmlProcessingInstruction = oXmlDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='utf-8'")
        oXmlDoc.AppendChild(oXmlProcessingInstruction)

        ' Create the parent document element
        oXmlParentNodeAvailLicenses = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "PLicenseStatusResponse", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
        ' Despite its name, this variable holds the document root PLicenseStatusResponse. Both
        ' list elements hang directly under it.
        oXmlDoc.AppendChild(oXmlParentNodeAvailLicenses)

        ' Create the available Licences list element
        oXmlNode = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "AvailableLicenseList", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
        ' AvailableLicenseList is appended before ActiveLicenseList, so a reader of the output
        ' meets every License entry before any ActiveLicense entry.
        oXmlParentNodeAvailLicenses.AppendChild(oXmlNode)

        ' Now write the child nodes
        For lIndex = 0 To udtLicenses.Count - 1
            If TypeOf (udtLicenses.Item(lIndex)) Is CLicense Then
                ' Assigning the Object item to a CLicense variable is an implicit narrowing cast.
                ' It cannot fail here because of the TypeOf test above.
                udtLicense = udtLicenses.Item(lIndex)
                oXmlChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "License", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlNode.AppendChild(oXmlChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "ProductName", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtLicense.ProductName
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "SerialNumber", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtLicense.SerialNumber
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "AccessCode", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtLicense.AccessCode
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "LicensedSeats", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                ' LicensedSeats is written before AvailableSeats. ParseLicenseStatusResponse
                ' subtracts the second value from the first, so it needs LicensedSeats to be
                ' already set when AvailableSeats arrives.
                oXmlGrandChildNode.InnerText = udtLicense.LicensedSeats
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "AvailableSeats", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtLicense.AvailableSeats
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                ' Handle must stay the last child of License. ParseLicenseStatusResponse adds the
                ' license to its list when it reads Handle, and it ignores any later children of
                ' the same entry.
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "Handle", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtLicense.Handle
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
            End If
        Next

        oXmlParentNodeActiveLicenses = oXmlDoc.CreateNode( _
            System.Xml.XmlNodeType.Element, _
            "ActiveLicenseList", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
        oXmlParentNodeAvailLicenses.AppendChild(oXmlParentNodeActiveLicenses)

        ' Each CActiveLicense becomes one ActiveLicense element, and non-matching items are
        ' skipped as above. Several entries may share a SerialNumber, and ParentHandle is copied
        ' exactly as given.
        For lIndex = 0 To udtActiveLicenses.Count - 1
            If TypeOf (udtActiveLicenses.Item(lIndex)) Is CActiveLicense Then
                udtActiveLicense = udtActiveLicenses.Item(lIndex)
                oXmlChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "ActiveLicense", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlParentNodeActiveLicenses.AppendChild(oXmlChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "ProductName", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.ProductName
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "SerialNumber", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.SerialNumber
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "AccessCode", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.AccessCode
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "Passkey", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.Passkey
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "PCName", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.PCName
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "UserName", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.UserName
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "Handle", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.Handle
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "ParentHandle", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                oXmlGrandChildNode.InnerText = udtActiveLicense.ParentHandle
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
                ' LastHeartbeat must remain the last child of ActiveLicense, because the parser
                ' adds the active license to its list when it reads this element.
                oXmlGrandChildNode = oXmlDoc.CreateNode( _
                    System.Xml.XmlNodeType.Element, _
                    "LastHeartbeat", "http://www.flm-schemas.example/flm/PLicenseStatusResponseSchema.xsd")
                dtLastHeartbeatDate = udtActiveLicense.LastHeartbeat
                ' The timestamp is assembled piece by piece into the pattern
                ' yyyy-MM-ddTHH:mm:ss.fffff, with five fractional digits and no time-zone suffix.
                ' For example, a fraction of 0.1234567 seconds is written as 12345. Concatenating
                ' the literal '-', 'T', ':' and '.' keeps the result independent of the culture's
                ' date and time separators. The parser reads the value with XmlConvert.ToDateTime
                ' in Utc mode, so the time comes back as UTC whatever its Kind was here.
                strLastHeartbeat = Format(dtLastHeartbeatDate, "yyyy") _
                                 & "-" & Format(dtLastHeartbeatDate, "MM") _
                                 & "-" & Format(dtLastHeartbeatDate, "dd") _
                                 & "T" & Format(dtLastHeartbeatDate, "HH") _
                                 & ":" & Format(dtLastHeartbeatDate, "mm") _
                                 & ":" & Format(dtLastHeartbeatDate, "ss") _
                                 & "." & Format(dtLastHeartbeatDate, "fffff")
                oXmlGrandChildNode.InnerText = strLastHeartbeat
                oXmlChildNode.AppendChild(oXmlGrandChildNode)
            End If
        Next

        Return oXmlDoc.OuterXml
    End Function

    ' This method parses an XML document to get a CHelloMessage object
    Public Function ParseHelloMessage(ByVal xml As System.Xml.XmlDocument, ByVal udtHelloMessage As CHelloMessage) As Boolean
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        Case "Passkey"
                            ' One more Read moves onto the element's text node, whose Value is the
                            ' passkey. An element with no text yields an empty string here.
                            oXmlReader.Read()
                            ' The first Passkey element decides the result. It is accepted only
                            ' when its text equals this fixed literal exactly, with case
                            ' significant, and only then is it copied into udtHelloMessage. Any
                            ' other value returns False at once, without looking at the rest of
                            ' the document.
                            If oXmlReader.Value.ToString() = "DA3E76FB-CA55-42BB-88F9-52A42F8E1D35" Then
                                udtHelloMessage.Passkey = oXmlReader.Value.ToString()
                                oXmlReader = Nothing
                                Return True
                            Else
                                oXmlReader = Nothing
                                Return False
                            End If
                    End Select
                End If
            End While
            ' Reached only when the document contains no Passkey element at all.
            oXmlReader = Nothing
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            ' Any reader exception maps to False as well, so a caller cannot tell a malformed
            ' document from a rejected passkey.
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CHelloMessageResponse object
    Public Function ParseHelloMessageResponse(ByVal xml As System.Xml.XmlDocument, ByVal udtHelloMessageResponse As CHelloMessageResponse) As Boolean
        ' Each flag records that its element was seen. True is returned as soon as both flags are
        ' set, so any elements after the second one are never read.
        Dim bGotOldPasskey As Boolean = False
        Dim bGotNewPasskey As Boolean = False
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        Case "OldPasskey"
                            oXmlReader.Read()
                            ' A second OldPasskey that arrives before NewPasskey overwrites the
                            ' first. The last value seen before completion is the one kept.
                            udtHelloMessageResponse.OldPasskey = oXmlReader.Value.ToString()
                            bGotOldPasskey = True
                            If bGotOldPasskey And bGotNewPasskey Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "NewPasskey"
                            oXmlReader.Read()
                            udtHelloMessageResponse.NewPasskey = oXmlReader.Value.ToString()
                            bGotNewPasskey = True
                            If bGotOldPasskey And bGotNewPasskey Then
                                oXmlReader = Nothing
                                Return True
                            End If
                    End Select
                End If
            End While
            ' The document ended with one or both elements missing. Whichever value was found is
            ' still left on udtHelloMessageResponse.
            oXmlReader = Nothing
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CLicenseRequest object
    Public Function ParseLicenseRequest(ByVal xml As System.Xml.XmlDocument, ByVal udtLicenseRequest As CLicenseRequest) As Boolean
        ' There is one flag per required element, and the same five-way test follows every
        ' assignment. The method therefore returns True on whichever of the five arrives last, in
        ' any order. For example, with UserName first and Passkey last, the test passes only after
        ' Passkey is copied.
        Dim bGotPasskey As Boolean = False
        Dim bGotSerialNumber As Boolean = False
        Dim bGotAccessCode As Boolean = False
        Dim bGotPCName As Boolean = False
        Dim bGotUserName As Boolean = False
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        Case "Passkey"
                            oXmlReader.Read()
                            udtLicenseRequest.Passkey = oXmlReader.Value.ToString()
                            bGotPasskey = True
                            If bGotPasskey And bGotSerialNumber And bGotAccessCode And _
                                bGotPCName And bGotUserName Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "SerialNumber"
                            oXmlReader.Read()
                            udtLicenseRequest.SerialNumber = oXmlReader.Value.ToString()
                            bGotSerialNumber = True
                            If bGotPasskey And bGotSerialNumber And bGotAccessCode And _
                                bGotPCName And bGotUserName Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "AccessCode"
                            oXmlReader.Read()
                            udtLicenseRequest.AccessCode = oXmlReader.Value.ToString()
                            bGotAccessCode = True
                            If bGotPasskey And bGotSerialNumber And bGotAccessCode And _
                                bGotPCName And bGotUserName Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "PCName"
                            oXmlReader.Read()
                            udtLicenseRequest.PCName = oXmlReader.Value.ToString()
                            bGotPCName = True
                            If bGotPasskey And bGotSerialNumber And bGotAccessCode And _
                                bGotPCName And bGotUserName Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "UserName"
                            oXmlReader.Read()
                            udtLicenseRequest.UserName = oXmlReader.Value.ToString()
                            bGotUserName = True
                            If bGotPasskey And bGotSerialNumber And bGotAccessCode And _
                                bGotPCName And bGotUserName Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                    End Select
                End If
            End While
            oXmlReader = Nothing
            ' Fewer than five distinct names were seen. The fields that were found stay assigned
            ' on udtLicenseRequest.
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CLicenseRequestResponse object
    Public Function ParseLicenseRequestResponse(ByVal xml As System.Xml.XmlDocument, ByVal udtLicenseRequestResponse As CLicenseRequestResponse) As Boolean
        ' All six flags must be True before success. ErrorCode and ErrorDescription are required
        ' as well, so a response without them is rejected even when the passkeys, customer number
        ' and handle are all present.
        Dim bGotErrorCode As Boolean = False
        Dim bGotErrorDescription As Boolean = False
        Dim bGotOldPasskey As Boolean = False
        Dim bGotNewPasskey As Boolean = False
        Dim bGotCustomerNumber As Boolean = False
        Dim bGotHandle As Boolean = False
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        Case "ErrorCode"
                            oXmlReader.Read()
                            ' If a target property is not a String, Visual Basic converts the text
                            ' implicitly. Text that cannot be converted throws, and the Catch
                            ' below turns that into False.
                            udtLicenseRequestResponse.ErrorCode = oXmlReader.Value.ToString()
                            bGotErrorCode = True
                            If bGotErrorCode And bGotErrorDescription And _
                                bGotOldPasskey And bGotNewPasskey And _
                                bGotCustomerNumber And bGotHandle Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "ErrorDescription"
                            oXmlReader.Read()
                            udtLicenseRequestResponse.ErrorDescription = oXmlReader.Value.ToString()
                            bGotErrorDescription = True
                            If bGotErrorCode And bGotErrorDescription And _
                                bGotOldPasskey And bGotNewPasskey And _
                                bGotCustomerNumber And bGotHandle Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "OldPasskey"
                            oXmlReader.Read()
                            udtLicenseRequestResponse.OldPasskey = oXmlReader.Value.ToString()
                            bGotOldPasskey = True
                            If bGotErrorCode And bGotErrorDescription And _
                                bGotOldPasskey And bGotNewPasskey And _
                                bGotCustomerNumber And bGotHandle Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "NewPasskey"
                            oXmlReader.Read()
                            udtLicenseRequestResponse.NewPasskey = oXmlReader.Value.ToString()
                            bGotNewPasskey = True
                            If bGotErrorCode And bGotErrorDescription And _
                                bGotOldPasskey And bGotNewPasskey And _
                                bGotCustomerNumber And bGotHandle Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "CustomerNumber"
                            oXmlReader.Read()
                            udtLicenseRequestResponse.CustomerNumber = oXmlReader.Value.ToString()
                            bGotCustomerNumber = True
                            If bGotErrorCode And bGotErrorDescription And _
                                bGotOldPasskey And bGotNewPasskey And _
                                bGotCustomerNumber And bGotHandle Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "Handle"
                            oXmlReader.Read()
                            udtLicenseRequestResponse.Handle = oXmlReader.Value.ToString()
                            bGotHandle = True
                            If bGotErrorCode And bGotErrorDescription And _
                                bGotOldPasskey And bGotNewPasskey And _
                                bGotCustomerNumber And bGotHandle Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                    End Select
                End If
            End While
            oXmlReader = Nothing
            ' One or more of the six names never appeared. Values already copied remain on
            ' udtLicenseRequestResponse.
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CHeartbeatMessage object
    Public Function ParseHeartbeatMessage(ByVal xml As System.Xml.XmlDocument, ByVal udtHeartbeatMessage As CHeartbeatMessage) As Boolean
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        ' Unlike ParseHelloMessage, any passkey text is accepted and copied, and
                        ' no comparison is made here. The first Passkey element ends the walk.
                        Case "Passkey"
                            oXmlReader.Read()
                            udtHeartbeatMessage.Passkey = oXmlReader.Value.ToString()
                            oXmlReader = Nothing
                            Return True
                    End Select
                End If
            End While
            oXmlReader = Nothing
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CHeartbeatMessageResponse object
    Public Function ParseHeartbeatMessageResponse(ByVal xml As System.Xml.XmlDocument, ByVal udtHeartbeatMessageResponse As CHeartbeatMessageResponse) As Boolean
        ' This follows the same completion pattern as the other responses: all three flags must be
        ' set, in any order, before True is returned.
        Dim bGotValidationCode As Boolean = False
        Dim bGotOldPasskey As Boolean = False
        Dim bGotNewPasskey As Boolean = False
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        Case "ValidationCode"
                            oXmlReader.Read()
                            udtHeartbeatMessageResponse.ValidationCode = oXmlReader.Value.ToString()
                            bGotValidationCode = True
                            If bGotValidationCode And bGotOldPasskey And bGotNewPasskey Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "OldPasskey"
                            oXmlReader.Read()
                            udtHeartbeatMessageResponse.OldPasskey = oXmlReader.Value.ToString()
                            bGotOldPasskey = True
                            If bGotValidationCode And bGotOldPasskey And bGotNewPasskey Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                        Case "NewPasskey"
                            oXmlReader.Read()
                            udtHeartbeatMessageResponse.NewPasskey = oXmlReader.Value.ToString()
                            bGotNewPasskey = True
                            If bGotValidationCode And bGotOldPasskey And bGotNewPasskey Then
                                oXmlReader = Nothing
                                Return True
                            End If
                            Exit Select
                    End Select
                End If
            End While
            oXmlReader = Nothing
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CLicenseReleaseMessage object
    Public Function ParseLicenseReleaseMessage(ByVal xml As System.Xml.XmlDocument, ByVal udtLicenseReleaseMessage As CLicenseReleaseMessage) As Boolean
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        ' The first Handle element found anywhere in the document is taken, and
                        ' any later ones are ignored.
                        Case "Handle"
                            oXmlReader.Read()
                            udtLicenseReleaseMessage.Handle = oXmlReader.Value.ToString()
                            oXmlReader = Nothing
                            Return True
                    End Select
                End If
            End While
            oXmlReader = Nothing
            Return False                            ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get a CLicenseStatusRequest object
    Public Function ParseLicenseStatusRequest(ByVal xml As System.Xml.XmlDocument, ByVal udtLicenseStatusRequest As CLicenseStatusRequest) As Boolean
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        ' The method returns on the first GUID element. Its text is stored without
                        ' any format check.
                        Case "GUID"
                            oXmlReader.Read()
                            udtLicenseStatusRequest.GUID = oXmlReader.Value.ToString()
                            oXmlReader = Nothing
                            Return True
                    End Select
                End If
            End While
            oXmlReader = Nothing
            Return False                             ' Didn't get all the required nodes
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method parses an XML document to get an array list of CLicense objects
    ' and an array list of CActiveLicense objects (there is a one to many relationship
    ' between active licenses and a serial)
    Public Function ParseLicenseStatusResponse( _
                    ByVal xml As System.Xml.XmlDocument, _
                    ByRef udtLicenses As ArrayList, _
                    ByRef udtActiveLicenses As ArrayList _
                    ) As Boolean
        ' These hold the entries currently being filled. A new object is created at each License
        ' or ActiveLicense element, but it is added to its list only when that entry's closing
        ' field is read.
        Dim udtLicense As CLicense = Nothing
        Dim udtActiveLicense As CActiveLicense = Nothing
        ' These two flags act as a small state machine that says which object the shared child
        ' names belong to: ProductName, SerialNumber, AccessCode and Handle. At most one flag is
        ' True at a time, and both are False between entries.
        Dim bLicenseNode As Boolean = False
        Dim bActiveLicenseNode As Boolean = False
        Dim oXmlReader As System.Xml.XmlNodeReader
        Dim lIndex As Long
        ' Number of seats in use, derived as LicensedSeats minus AvailableSeats.
        Dim lSeatCount As Long

        ' Both lists are emptied before parsing, so the caller's earlier contents are gone either
        ' way. After a failure, the lists hold only the entries completed before the error.
        udtLicenses.Clear()
        udtActiveLicenses.Clear()

        Try
            oXmlReader = New System.Xml.XmlNodeReader(xml)

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        Case "License"
                            udtLicense = New CLicense
                            bLicenseNode = True
                            bActiveLicenseNode = False
                        Case "ActiveLicense"
                            ' The constructor takes ten values, so placeholders are passed: empty
                            ' strings and the current time. The child elements that follow assign
                            ' the fields they carry.
                            udtActiveLicense = New CActiveLicense("", "", "", "", "", "", "", Now, "", "")
                            bActiveLicenseNode = True
                            bLicenseNode = False
                        Case "ProductName"
                            ' The text is read whether or not an entry is open. A stray
                            ' ProductName outside any License or ActiveLicense is therefore
                            ' consumed and dropped.
                            oXmlReader.Read()
                            If bLicenseNode Then
                                udtLicense.ProductName = oXmlReader.Value.ToString()
                            ElseIf bActiveLicenseNode Then
                                udtActiveLicense.ProductName = oXmlReader.Value.ToString()
                            End If
                        Case "SerialNumber"
                            oXmlReader.Read()
                            If bLicenseNode Then
                                udtLicense.SerialNumber = oXmlReader.Value.ToString()
                            ElseIf bActiveLicenseNode Then
                                udtActiveLicense.SerialNumber = oXmlReader.Value.ToString()
                            End If
                        Case "AccessCode"
                            oXmlReader.Read()
                            If bLicenseNode Then
                                udtLicense.AccessCode = oXmlReader.Value.ToString()
                            ElseIf bActiveLicenseNode Then
                                udtActiveLicense.AccessCode = oXmlReader.Value.ToString()
                            End If
                        Case "Handle"
                            oXmlReader.Read()
                            ' Handle closes a License entry: the object is added and bLicenseNode
                            ' is cleared, so any License child after Handle is ignored. For an
                            ' ActiveLicense, Handle is an ordinary field, and the entry stays open
                            ' until LastHeartbeat.
                            If bLicenseNode Then
                                udtLicense.Handle = oXmlReader.Value.ToString()
                                udtLicenses.Add(udtLicense)
                                bLicenseNode = False
                            ElseIf bActiveLicenseNode Then
                                udtActiveLicense.Handle = oXmlReader.Value.ToString()
                            End If
                        Case "LicensedSeats"
                            oXmlReader.Read()
                            If bLicenseNode Then
                                ' The value is assigned from text and is used as a number in the
                                ' AvailableSeats subtraction below.
                                udtLicense.LicensedSeats = oXmlReader.Value.ToString()
                            End If
                        Case "AvailableSeats"
                            oXmlReader.Read()
                            If bLicenseNode Then
                                ' The in-use count is rebuilt by calling GrantLicense once per
                                ' used seat. For example, LicensedSeats 10 and AvailableSeats 7
                                ' give lSeatCount 3, so GrantLicense runs three times.
                                ' AvailableSeats 10 gives 0, and a value above LicensedSeats gives
                                ' a negative count; neither grants anything. Non-numeric text
                                ' makes CLng throw, and the whole parse returns False.
                                lSeatCount = udtLicense.LicensedSeats - CLng(oXmlReader.Value.ToString())
                                If lSeatCount > 0 Then
                                    For lIndex = 1 To lSeatCount Step 1
                                        udtLicense.GrantLicense()
                                    Next
                                End If
                            End If
                        Case "Passkey"
                            oXmlReader.Read()
                            ' Passkey, PCName, UserName and ParentHandle exist only on active
                            ' licenses, so they are read and dropped while a License entry is
                            ' open.
                            If bActiveLicenseNode Then
                                udtActiveLicense.Passkey = oXmlReader.Value.ToString()
                            End If
                        Case "PCName"
                            oXmlReader.Read()
                            If bActiveLicenseNode Then
                                udtActiveLicense.PCName = oXmlReader.Value.ToString()
                            End If
                        Case "UserName"
                            oXmlReader.Read()
                            If bActiveLicenseNode Then
                                udtActiveLicense.UserName = oXmlReader.Value.ToString()
                            End If
                        Case "ParentHandle"
                            oXmlReader.Read()
                            If bActiveLicenseNode Then
                                udtActiveLicense.ParentHandle = oXmlReader.Value.ToString()
                            End If
                        Case "LastHeartbeat"
                            oXmlReader.Read()
                            If bActiveLicenseNode Then
                                ' Utc mode gives the parsed time a UTC kind. Text that XmlConvert
                                ' cannot read as a date throws, and the method then returns False.
                                udtActiveLicense.LastHeartbeat = XmlConvert.ToDateTime( _
                                                         oXmlReader.Value.ToString(), _
                                                         XmlDateTimeSerializationMode.Utc)
                                ' LastHeartbeat closes the ActiveLicense entry, so it must be that
                                ' entry's last child. An entry without it is never added to
                                ' udtActiveLicenses.
                                udtActiveLicenses.Add(udtActiveLicense)
                                bActiveLicenseNode = False
                            End If
                    End Select
                End If
            End While
            ' Returns True even when no entries were found. Unlike the other Parse methods, this
            ' one has no required elements.
            Return True
        Catch exc As Exception
            Return False
        End Try
    End Function

    ' This method can be used to verify that an XML document conforms to
    ' a given schema.  Returns TRUE if the document DOES conform to the schema,
    ' FALSE otherwise.
    Public Function ValidateXMLConformsToSchema( _
                    ByVal oXmlDoc As System.Xml.XmlDocument, _
                    ByVal strXSDName As String, _
                    ByRef lErrorCode As Long, _
                    ByRef strError As String _
                    ) As Boolean

        Dim oAssembly As System.Reflection.Assembly
        Dim oAssemblyName As AssemblyName
        Dim oStream As Stream
        Dim oSchema As XmlSchema
        Dim oSettings As XmlReaderSettings
        Dim oReader As XmlReader
        Dim strNameSpace As String
        Dim strResourceName As String

        ' The shared error fields are cleared first. Otherwise a message left over from an earlier
        ' call would make this validation report failure.
        InitializeValidationEventHandler()

        Try

            ' The XSD is read from an embedded resource whose name is the assembly's simple name,
            ' a dot, and strXSDName. For example, PLicenseFileSchema.xsd is looked up as the
            ' assembly name followed by .PLicenseFileSchema.xsd.
            oAssembly = Reflection.Assembly.GetExecutingAssembly()
            oAssemblyName = Me.GetType().Assembly.GetName()
            strNameSpace = oAssemblyName.Name()
            strResourceName = strNameSpace & "." & strXSDName
            oStream = oAssembly.GetManifestResourceStream(strResourceName)

            ' A missing resource is reported with the same error code as a failed validation but
            ' with its own message.
            If oStream Is Nothing Then
                lErrorCode = PErrorType.PERROR_COULD_NOT_VALIDATE_SCHEMA
                m_strValidationErrors = "Unable to locate XSD resources"
                strError = m_strValidationErrors
                Return False
            End If

            ' The handler given to XmlSchema.Read receives problems found while reading the schema
            ' itself and records them in m_strValidationErrors.
            oSchema = XmlSchema.Read(oStream, AddressOf ValidationEventHandler)
            oSettings = New XmlReaderSettings
            ' No ValidationEventHandler is attached to oSettings. An error found in the document
            ' therefore raises an XmlSchemaValidationException from Read, which the Catch below
            ' reports with the full exception text.
            oSettings.ValidationType = ValidationType.Schema
            oSettings.Schemas.Add(oSchema)
            ' The document is serialized back to text and read again, because validation happens
            ' while an XmlReader reads. The XmlDocument passed in is left unchanged.
            oReader = XmlReader.Create(New StringReader(oXmlDoc.OuterXml), oSettings)

            ' The empty loop body runs once, and then Read is called repeatedly until it returns
            ' False at the end of input. Each node is validated as it is read.
            Do                                          ' Call Read to validate the nodes
            Loop While oReader.Read()

            oStream.Close()
            oStream = Nothing
            oReader.Close()
            oReader = Nothing

            ' Any recorded message, whatever its severity, counts as a failure.
            If m_strValidationErrors = "" Then
                lErrorCode = PErrorType.PERROR_SUCCESS
                strError = "Success"
                Return True
            Else
                lErrorCode = PErrorType.PERROR_COULD_NOT_VALIDATE_SCHEMA
                strError = m_strValidationErrors
                Return False
            End If

        Catch exc As Exception
            ' Exceptions, including document validation errors and malformed XSD text, return the
            ' complete exception text instead of a short message.
            lErrorCode = PErrorType.PERROR_COULD_NOT_VALIDATE_SCHEMA
            strError = exc.ToString()
            Return False
        Finally
            ' This runs on every exit, including the early return when the resource is missing. On
            ' the success path both variables were already set to Nothing, so nothing is closed a
            ' second time.
            If oStream IsNot Nothing Then oStream.Close()
            If oReader IsNot Nothing Then oReader.Close()
        End Try
    End Function

    ' This function takes as input an XML document and
    ' returns its type as defined by one of the PMsgType enumerations.  Returns
    ' PMSG_UNKNOWN if the document is an unrecognized XML msg type.
    Public Function DetermineMessageType(ByVal xml As System.Xml.XmlDocument) As PMsgType
        Dim oXmlReader As System.Xml.XmlNodeReader

        Try
            ' Names are compared as qualified names, so a prefixed root such as one written with a
            ' namespace prefix does not match. Namespaces are not checked at all.
            oXmlReader = New System.Xml.XmlNodeReader(xml)
            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    ' Normally the root, as the first element read, decides the result. If the
                    ' root name is not in the list, the walk continues through the descendants,
                    ' and the first listed name among them determines the type.
                    Select Case (oXmlReader.Name)
                        Case "PHelloMsg"
                            Return PMsgType.PMSG_HELLO
                        Case "PHelloMsgResponse"
                            Return PMsgType.PMSG_HELLO_RESPONSE
                        Case "PLicenseRequest"
                            Return PMsgType.PMSG_LICENSE_REQUEST
                        Case "PLicenseRequestResponse"
                            Return PMsgType.PMSG_LICENSE_REQUEST_RESPONSE
                        Case "PHeartbeatMsg"
                            Return PMsgType.PMSG_HEARTBEAT
                        Case "PHeartbeatMsgResponse"
                            Return PMsgType.PMSG_HEARTBEAT_RESPONSE
                        Case "PLicenseReleaseMsg"
                            Return PMsgType.PMSG_LICENSE_RELEASE
                        Case "PLicenseStatusRequest"
                            Return PMsgType.PMSG_STATUS_REQUEST
                        Case "PLicenseStatusResponse"
                            Return PMsgType.PMSG_STATUS_RESPONSE
                    End Select
                End If
            End While
            ' Reached when no element name matches, which includes a document with no elements.
            Return PMsgType.PMSG_UNKNOWN
        Catch exc As Exception
            Return PMsgType.PMSG_UNKNOWN
        End Try
    End Function

    ''' <summary>
    ''' Loads the license file from LicenseFilePath, decrypts it, and schema-checks the plain XML.
    ''' It then returns the customer number and the file's own serial number and access code through
    ''' the ByRef arguments, and fills udtLicenseArray with one CLicense per License entry. On
    ''' failure it returns False with lErrorCode and strError set. On success those two keep the
    ''' success values written by ValidateXMLConformsToSchema.
    ''' </summary>
    Public Function ParseLicenseFile( _
                    ByVal udtLicenseArray As ArrayList, _
                    ByRef lCustomerNumber As Long, _
                    ByRef strSerialNumber As String, _
                    ByRef strAccessCode As String, _
                    ByRef lErrorCode As Long, _
                    ByRef strError As String _
                    ) As Boolean

        Dim oXmlReader As System.Xml.XmlNodeReader
        ' This is the same path that LicenseFileExists tests.
        Dim strLicenseFile As String = Me.LicenseFilePath
        Dim oStreamReader As StreamReader
        Dim strRetVal As String
        Dim strDecryptedDoc As String
        Dim udtLicense As CLicense
        ' Name of the embedded schema resource that ValidateXMLConformsToSchema looks up.
        Dim strXSD As String = "PLicenseFileSchema.xsd"
        Dim oXmlDoc As System.Xml.XmlDocument

        ' Cleared first so the caller never sees licenses from an earlier call. After a failure
        ' part-way through the walk, it holds only the entries added before the error.
        udtLicenseArray.Clear()

        Try
            ' A missing or unreadable file throws here, and the Catch reports it as
            ' PERROR_WINDOWS_ERROR with the exception text.
            oStreamReader = File.OpenText(strLicenseFile)
            strRetVal = oStreamReader.ReadToEnd()                       ' Read in the license file
            oStreamReader.Close()

            strDecryptedDoc = ""
            ' DecryptLicenseFile has already set lErrorCode and strError on failure, so they are
            ' passed back unchanged.
            If Not (Me.DecryptLicenseFile(strRetVal, _
                                          strDecryptedDoc, _
                                          lErrorCode, _
                                          strError)) Then
                Return False
            End If

            oXmlDoc = New System.Xml.XmlDocument
            ' Decrypted text that is not well-formed XML throws from LoadXml, and the Catch below
            ' handles it.
            oXmlDoc.LoadXml(strDecryptedDoc)

            ' Validation runs before any field is read. On failure, its error code and text are
            ' returned unchanged.
            If Not (Me.ValidateXMLConformsToSchema(oXmlDoc, strXSD, lErrorCode, strError)) Then
                Return False
            End If

            ' A fresh reader walks the validated document. udtLicense starts as Nothing until the
            ' first License element.
            oXmlReader = New System.Xml.XmlNodeReader(oXmlDoc)
            udtLicense = Nothing

            While oXmlReader.Read()
                If oXmlReader.NodeType = XmlNodeType.Element Then
                    Select Case (oXmlReader.Name)
                        ' The text is converted to Long by implicit conversion. Non-numeric text
                        ' throws and ends the parse.
                        Case "CustomerNumber"
                            oXmlReader.Read()
                            lCustomerNumber = oXmlReader.Value.ToString()
                        ' The file-level names FLMSerialNumber and FLMAccessCode differ from each
                        ' license's SerialNumber and AccessCode. This difference is what keeps the
                        ' two levels apart during the flat walk.
                        Case "FLMSerialNumber"
                            oXmlReader.Read()
                            strSerialNumber = oXmlReader.Value.ToString()
                        Case "FLMAccessCode"
                            oXmlReader.Read()
                            strAccessCode = oXmlReader.Value.ToString()
                        Case "License"
                            ' Each License element starts a new object. The ProductName,
                            ' SerialNumber, AccessCode and NumSeats elements after it fill that
                            ' object.
                            udtLicense = New CLicense
                        Case "ProductName"
                            oXmlReader.Read()
                            ' If one of these fields appears before any License element,
                            ' udtLicense is Nothing, and the resulting exception makes the method
                            ' return False.
                            udtLicense.ProductName = oXmlReader.Value.ToString()
                        Case "SerialNumber"
                            oXmlReader.Read()
                            udtLicense.SerialNumber = oXmlReader.Value.ToString()
                        Case "AccessCode"
                            oXmlReader.Read()
                            udtLicense.AccessCode = oXmlReader.Value.ToString()
                        Case "NumSeats"
                            oXmlReader.Read()
                            ' NumSeats closes the entry and adds it to the list, so it must follow
                            ' the other license fields. A License without NumSeats is never added,
                            ' and one with two NumSeats elements is added twice.
                            udtLicense.LicensedSeats = oXmlReader.Value.ToString()
                            udtLicenseArray.Add(udtLicense)
                    End Select
                End If
            End While
        Catch exc As Exception
            ' Every failure in this block other than decryption and validation shares this error
            ' code.
            lErrorCode = PErrorType.PERROR_WINDOWS_ERROR
            strError = exc.ToString()
            Return False
        End Try

        ' Reached after the walk completes. File-level fields that are absent do not cause
        ' failure; their ByRef values are simply left as the caller passed them.
        Return True
    End Function

    ''' <summary>
    ''' Wraps CEncrypt.DecryptEnhancedMD53DES so that a thrown exception becomes a False result with
    ''' an error code and text. This matches the ByRef error convention that ParseLicenseFile uses.
    ''' </summary>
    Private Function DecryptLicenseFile( _
                     ByVal strInXML As String, _
                     ByRef strOutXML As String, _
                     ByRef lErrorCode As Long, _
                     ByRef strError As String _
                     ) As Boolean

        Dim oEncrypt As CEncrypt

        Try
            oEncrypt = New CEncrypt
            strOutXML = oEncrypt.DecryptEnhancedMD53DES(strInXML)
            lErrorCode = PErrorType.PERROR_SUCCESS
            strError = "Success"
            Return True
        Catch exc As Exception
            lErrorCode = PErrorType.PERROR_WINDOWS_ERROR
            strError = exc.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The application base directory is joined to a fixed file name with no separator added, so
    ''' the result relies on ApplicationBase ending in a path separator.
    ''' </summary>
    ReadOnly Property LicenseFilePath() As String
        Get
            Return System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & _
            "PFLM Service.license"
        End Get
    End Property

    ''' <summary>
    ''' Any exception while building or checking the path yields False, the same answer as a missing
    ''' file.
    ''' </summary>
    ReadOnly Property LicenseFileExists() As Boolean
        Get
            Try
                Dim strFilename As String = Me.LicenseFilePath
                If File.Exists(strFilename) Then
                    Return True
                End If
            Catch exc As Exception
                ' Will fall through the end of function
            End Try
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Called at the start of each validation so that messages from a previous document do not
    ''' carry over.
    ''' </summary>
    Private Sub InitializeValidationEventHandler()
        m_strValidationErrors = ""
        m_bValidationErrors = False
    End Sub

    ''' <summary>
    ''' Each event replaces the previous message, so after several problems only the last one is
    ''' reported to the caller.
    ''' </summary>
    Private Sub ValidationEventHandler( _
                ByVal sender As Object, _
                ByVal args As ValidationEventArgs)
        m_strValidationErrors = args.Message
        m_bValidationErrors = True
    End Sub

End Class
