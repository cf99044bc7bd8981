Public Class XMLValidator

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim doc As Xml.XmlDocument = New Xml.XmlDocument
        ' Relative paths resolve against the current working directory; Load throws if the file is
        ' absent.
        doc.Load("Projects\sw28069.xml")

        ' Add the "Project_v1.1.0.xsd" file to the schemas collection. The "" is the targetNamespace,
        ' which is for our purposes useless.

        doc.Schemas.Add("", "Projects\Project_v1.1.0.xsd")

        ' You can use a validating reader or XmlDocument.Validate to validate the document.
        doc.Validate(AddressOf ValidationEventHandler)
    End Sub

    ''' <summary>
    ''' Since Validate gets this handler, schema errors and warnings arrive here instead of being
    ''' thrown.
    ''' </summary>
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As Xml.Schema.ValidationEventArgs)
        Select Case e.Severity

            Case Xml.Schema.XmlSeverityType.Error
                MsgBox("Error: " & e.Message)
            Case Xml.Schema.XmlSeverityType.Warning
                MsgBox("Warning: " & e.Message)

        End Select
    End Sub
End Class
