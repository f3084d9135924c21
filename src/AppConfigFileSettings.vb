' Rewrites the proxy settings in the running application's own configuration file and saves the
' result back to the same path. The method walks the root's children to the system.net element and
' edits its defaultProxy element and that element's proxy child according to keytype. A keytype of
' "1" selects the system default proxy, "0" sets the explicit proxy address passed in KeyName and
' bypasses local addresses, and "3" disables the proxy. Any other keytype leaves the document
' unchanged but still rewrites the file. A checkbox on Form1's default instance decides whether
' useDefaultCredentials is added.
Imports System
Imports System.Xml
Imports System.IO


Public Class AppConfigFileSettings
    'Update App Config file on proxy
    Public Shared Sub UpdateAppSettings(ByVal KeyName As String, _
                                  ByVal KeyValue As String, ByVal keytype As String)
        Dim xmlDoc As New System.Xml.XmlDocument()
        xmlDoc.Load(System.AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Dim xmlElem As XmlNode
        Dim xmlNode1, xmlNode2 As XmlNode
        Dim xmlAttr1, xmlAttr2, xmlAttr3, xmlAttr4, xmlAttr5, xmlAttr6 As XmlAttribute

        For Each xmlElem In xmlDoc.DocumentElement
            If xmlElem.Name = "system.net" Then

                ' The elements are taken by name, so XML comments beside them are passed over.
                xmlNode1 = xmlElem("defaultProxy")("proxy")
                xmlNode2 = xmlElem("defaultProxy")

                ' Both lookups above need system.net to contain defaultProxy with a proxy child,
                ' or a null reference is raised.
                If keytype = "1" Then
                    ' Clearing first stops attributes from an earlier mode, such as
                    ' enabled="false", from surviving the switch.
                    xmlNode2.Attributes.RemoveAll()

                    xmlAttr1 = xmlDoc.CreateAttribute("enabled")
                    xmlAttr1.Value = "true"
                    xmlNode2.Attributes.Append(xmlAttr1)

                    If Form1.CheckBox14.Checked = True Then
                        xmlAttr5 = xmlDoc.CreateAttribute("useDefaultCredentials")
                        xmlAttr5.Value = "true"
                        xmlNode2.Attributes.Append(xmlAttr5)
                    End If

                    xmlNode1.Attributes.RemoveAll()

                    xmlAttr2 = xmlDoc.CreateAttribute("usesystemdefault")
                    xmlAttr2.Value = "true"
                    xmlNode1.Attributes.Append(xmlAttr2)

                ElseIf keytype = "0" Then
                    xmlNode2.Attributes.RemoveAll()

                    xmlAttr3 = xmlDoc.CreateAttribute("enabled")
                    xmlAttr3.Value = "true"
                    xmlNode2.Attributes.Append(xmlAttr3)

                    If Form1.CheckBox14.Checked = True Then
                        xmlAttr6 = xmlDoc.CreateAttribute("useDefaultCredentials")
                        xmlAttr6.Value = "true"
                        xmlNode2.Attributes.Append(xmlAttr6)
                    End If

                    ' Replacing all proxy attributes drops usesystemdefault, so only bypassonlocal
                    ' and the new address remain.
                    xmlNode1.Attributes.RemoveAll()

                    xmlAttr4 = xmlDoc.CreateAttribute("bypassonlocal")
                    xmlAttr4.Value = "true"
                    xmlNode1.Attributes.Append(xmlAttr4)

                    xmlAttr5 = xmlDoc.CreateAttribute("proxyaddress")
                    xmlAttr5.Value = KeyName
                    xmlNode1.Attributes.Append(xmlAttr5)
                ElseIf keytype = "3" Then
                    ' Only defaultProxy is reset here, and the proxy child keeps its last
                    ' attributes.
                    xmlNode2.Attributes.RemoveAll()

                    xmlAttr3 = xmlDoc.CreateAttribute("enabled")
                    xmlAttr3.Value = "false"
                    xmlNode2.Attributes.Append(xmlAttr3)

                End If

            End If
        Next

        xmlDoc.Save(System.AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
    End Sub
End Class
