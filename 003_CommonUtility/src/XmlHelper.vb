Imports System.Xml

''' <summary>
''' Each method loads the whole XML file, finds one node with an XPath query, makes a single change
''' and saves the file back. Calls share no state, so every call reads the file again from disk.
''' </summary>
Public Class XmlHelper

    ''' <returns>True when the file was saved; False when it, the node or the save failed.</returns>
    Public Shared Function Update(ByVal path As String, _
                                  ByVal node As String, _
                                  ByVal attribute As String, _
                                  ByVal value As String) As Boolean

        Dim element As XmlElement
        Dim hasAttribute As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            ' SelectSingleNode returns Nothing when nothing matches, and using element then
            ' throws, so the method returns False. It also returns False when the match is not an
            ' element, because the conversion to XmlElement fails.
            element = xmlDoc.SelectSingleNode(node)
            ' An empty attribute name targets the element's text instead. For example, Update(p,
            ' "/config/port", "", "8080") sets the text to 8080, while passing "value" as the
            ' attribute writes value="8080".
            hasAttribute = Not attribute.Equals("")
            If hasAttribute = True Then
                element.SetAttribute(attribute, value)
            Else
                element.InnerText = value
            End If
            xmlDoc.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <returns>True when the file was saved; False when it, the node or the save failed.</returns>
    Public Shared Function Delete(ByVal path As String, _
                                  ByVal node As String, _
                                  ByVal attribute As String) As Boolean

        Dim currentNode As XmlNode
        Dim currentXe As XmlElement
        Dim hasAttribute As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            currentNode = xmlDoc.SelectSingleNode(node)
            currentXe = currentNode
            hasAttribute = Not attribute.Equals("")
            If hasAttribute = True Then
                currentXe.RemoveAttribute(attribute)
            Else
                ' With no attribute name, the selected node is removed from its parent together
                ' with all of its children.
                currentNode.ParentNode.RemoveChild(currentNode)
            End If
            xmlDoc.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <returns>True when the file was saved; False when it, the node or the save failed.</returns>
    Public Shared Function Insert(ByVal path As String, _
                                  ByVal node As String, _
                                  ByVal element As String, _
                                  ByVal attribute As String, _
                                  ByVal value As String) As Boolean

        Dim currentNode As XmlNode
        Dim hasElement As Boolean
        Dim newElement As XmlElement
        Dim hasAttribute As Boolean
        Dim hasNodeAttribute As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            currentNode = xmlDoc.SelectSingleNode(node)
            ' With an element name, a new child is appended after the node's existing children and
            ' carries either the attribute or the text. With no element name, only an attribute on
            ' the node itself is set. If both names are empty, nothing changes, yet the file is
            ' still saved and True is returned.
            hasElement = Not element.Equals("")
            If hasElement = True Then
                newElement = xmlDoc.CreateElement(element)
                hasAttribute = Not attribute.Equals("")
                If hasAttribute = True Then
                    newElement.SetAttribute(attribute, value)
                Else
                    newElement.InnerText = value
                End If
                currentNode.AppendChild(newElement)
            Else
                hasNodeAttribute = Not attribute.Equals("")
                If hasNodeAttribute = True Then
                    CType(currentNode, XmlElement).SetAttribute(attribute, value)
                End If
            End If
            xmlDoc.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns "" on every failure: an unreadable file, no matching node, or a missing attribute. A
    ''' caller cannot tell a failure apart from an empty value.
    ''' </summary>
    Public Shared Function Read(ByVal path As String, _
                                ByVal node As String, _
                                ByVal attribute As String) As String
        Dim str As String
        Dim selectedNode As XmlNode
        str = ""
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            selectedNode = xmlDoc.SelectSingleNode(node)
            If attribute.Equals("") Then
                str = selectedNode.InnerText
            Else
                ' ItemOf gives Nothing for an absent attribute, so reading .Value throws and str
                ' stays "".
                str = selectedNode.Attributes.ItemOf(attribute).Value
            End If
        Catch ex As Exception
        End Try
        Return str
    End Function
End Class
