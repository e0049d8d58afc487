Imports System.Xml

Public Class XmlHelper

    ''' <returns>True when the file was saved; False when it, the node or the save failed.</returns>
    Public Shared Function Update(ByVal path As String, _
                                  ByVal node As String, _
                                  ByVal attribute As String, _
                                  ByVal value As String) As Boolean

        Dim element As XmlElement
        Dim b As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            element = xmlDoc.SelectSingleNode(node)
            b = Not attribute.Equals("")
            If b = True Then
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
        Dim b As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            currentNode = xmlDoc.SelectSingleNode(node)
            currentXe = currentNode
            b = Not attribute.Equals("")
            If b = True Then
                currentXe.RemoveAttribute(attribute)
            Else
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
        Dim b1 As Boolean
        Dim xe As XmlElement
        Dim b2 As Boolean
        Dim b3 As Boolean
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            currentNode = xmlDoc.SelectSingleNode(node)
            b1 = Not element.Equals("")
            If b1 = True Then
                xe = xmlDoc.CreateElement(element)
                b2 = Not attribute.Equals("")
                If b2 = True Then
                    xe.SetAttribute(attribute, value)
                Else
                    xe.InnerText = value
                End If
                currentNode.AppendChild(xe)
            Else
                b3 = Not attribute.Equals("")
                If b3 = True Then
                    CType(currentNode, XmlElement).SetAttribute(attribute, value)
                End If
            End If
            xmlDoc.Save(path)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function Read(ByVal path As String, _
                                ByVal node As String, _
                                ByVal attribute As String) As String
        Dim str As String
        Dim node2 As XmlNode
        str = ""
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(path)
            node2 = xmlDoc.SelectSingleNode(node)
            If attribute.Equals("") Then
                str = node2.InnerText
            Else
                str = node2.Attributes.ItemOf(attribute).Value
            End If
        Catch ex As Exception
        End Try
        Return str
    End Function
End Class
