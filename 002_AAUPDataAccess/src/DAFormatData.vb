Imports System.IO
Imports System.Xml
Imports System.Data

''' <summary>
''' Turns XML reply strings into DataSets and reshapes the server list so it can be loaded.
''' </summary>
Public Class DAFormatData

    ''' <summary>
    ''' Fills a dataset with the data of the given XML string.
    ''' </summary>
    ''' <param name="XML">The XML response as a string.</param>
    ''' <param name="DS">The dataset to fill with the XML response.</param>
    ''' <remarks>Loads the string into an XmlDocument and reads it into the dataset.</remarks>
    Public Sub FillDataSet(ByVal XML As String, ByRef DS As DataSet)
        Dim xmlD As New XmlDocument
        Dim XMLS As New IO.MemoryStream
        ' Malformed or empty input throws an XmlException here, before DS is touched.
        xmlD.LoadXml(XML)
        xmlD.Save(XMLS)
        ' Without rewinding, ReadXml starts at the end of the stream and reads nothing.
        XMLS.Position = 0
        DS.ReadXml(XMLS)
    End Sub

    Public Sub FillDataSet(ByVal XML As Xml.XmlDocument, ByRef DS As DataSet)
        Dim XMLS As New IO.MemoryStream
        XML.Save(XMLS)
        XMLS.Position = 0
        DS.ReadXml(XMLS)
    End Sub

    ''' <summary>
    ''' This function returns a modified version of a given XmlDocument.
    ''' The vanilla XmlDocument returned by the webserver needs to be modified in 
    ''' order to be saved in a DataSet. Server elements that are marked 'down' or
    ''' 'timeout' are removed, as are servers with an empty child element.
    ''' For each rule element, an element named after the rule's first attribute
    ''' and holding the rule's text is added after it.
    ''' </summary>
    ''' <param name="data">The string returned by the server.</param>
    ''' <returns>A modified System.Xml.XmlDocument.</returns>
    Public Function ReformatXmlDocument(ByVal data As String) As XmlDocument
        ' Only the children of top-level elements are scanned; deeper server elements are left as
        ' they are.
        Dim previousRule As System.Xml.XmlNode = Nothing
        Dim xmlDoc As New Xml.XmlDocument()
        Dim down As Boolean = False
        Dim toRemove As New ArrayList()
        xmlDoc.LoadXml(data)

        For Each node As Xml.XmlNode In xmlDoc.ChildNodes
            If node.NodeType = XmlNodeType.Element Then
                For Each subNode As Xml.XmlNode In node

                    If subNode.Name = "server" Then

                        ' In this For clause, we need to iterate trough each Attribute of each server Nodeobject
                        ' and check if it's value equals "down" or "timeout" - in this case, it MUST BE REMOVED.
                        ' To do this, mark it as 'down'. the condition for removal of that particular subNode of 'node'
                        ' is to search for 'down' as a value.

                        For i = 0 To subNode.Attributes.Count - 1
                            ' The match ignores case, and the first match decides.
                            If subNode.Attributes.Item(i).Value.ToLower = "down" Or subNode.Attributes.Item(i).Value.ToLower = "timeout" Then
                                toRemove.Add(subNode)
                                down = True
                                Exit For
                            Else
                                down = False
                            End If
                        Next

                        If Not down Then ' For "down" Or "timeout" nodeObject we must NOT step into this part - 
                            ' because we want to leave their structure intact and don't delete any element.

                            For Each subSubNode As Xml.XmlNode In subNode.ChildNodes

                                ' A single blank or whitespace-only child drops the whole server.
                                If Trim(subSubNode.InnerText) = "" Or subSubNode.InnerText = Nothing Then

                                    toRemove.Add(subNode)
                                    Exit For
                                ElseIf subSubNode.Name = "rules" Then
                                    ' add an element named after each rule
                                    previousRule = Nothing
                                    For Each rule As Xml.XmlNode In subSubNode.ChildNodes

                                        If rule.Name = "rule" Then
                                            ' For example, rule name="maxplayers" with text 24
                                            ' gains a sibling maxplayers element holding 24. An
                                            ' attribute value that is not a valid XML name throws.
                                            Dim newRules As System.Xml.XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, rule.Attributes.Item(0).Value, "")
                                            newRules.InnerText = rule.InnerText
                                            ' The new element is not named "rule", so the loop
                                            ' skips it.
                                            subSubNode.InsertAfter(newRules, rule)
                                            ' The rule before this one is removed now; removing
                                            ' this one would end the loop.
                                            If previousRule IsNot Nothing Then subSubNode.RemoveChild(previousRule)
                                            previousRule = rule
                                        End If
                                    Next
                                    If previousRule IsNot Nothing Then subSubNode.RemoveChild(previousRule)

                                End If

                            Next

                        End If

                    End If

                    ' Cleared so the next child starts without this server's result.
                    down = False

                Next
            End If

            ' Queued servers are removed only here, after the loop over node has finished.
            For i = 0 To toRemove.Count - 1
                node.RemoveChild(CType(toRemove.Item(i), Xml.XmlNode))
            Next
        Next

        Return xmlDoc
    End Function

End Class
