Imports System.Xml

''' <summary>
''' Shared helpers that read skin and preference values from XML attributes and write them back.
''' Points and sizes are "X,Y", rectangles "X,Y,Width,Height" and colours "R,G,B".
''' </summary>
Public Class XMLFunctions

    ''' <summary>
    ''' The first element on a path of child names such as "Canvases/Canvas", or Nothing.
    ''' </summary>
    Public Shared Function SelectSingleNode(ByVal node As XmlNode, ByVal path As String) As XmlElement
        If node Is Nothing Then Return Nothing
        Return CType(node.SelectSingleNode(path), XmlElement)
    End Function

    ''' <summary>
    ''' Returns "" when the element on the path is missing.
    ''' </summary>
    Public Shared Function GetNodeText(ByVal node As XmlNode, ByVal path As String) As String
        Dim found As XmlElement = SelectSingleNode(node, path)
        If found Is Nothing Then Return ""
        Return found.InnerText
    End Function

    Public Shared Function GetAttrib(ByVal node As XmlElement, ByVal name As String) As String
        If node Is Nothing Then Return ""
        Return node.GetAttribute(name)
    End Function

    Public Shared Function GetNumAttrib(ByVal node As XmlElement, ByVal name As String) As Integer
        Dim num As Integer
        Integer.TryParse(GetAttrib(node, name), num)
        Return num
    End Function

    Public Shared Function GetBoolAttrib(ByVal node As XmlElement, ByVal name As String) As Boolean
        Return GetAttrib(node, name).ToLower = "true"
    End Function

    Public Shared Function GetPointAttrib(ByVal node As XmlElement, ByVal name As String) As Point
        Dim nums() As Integer = ToNumbers(GetAttrib(node, name), 2)
        Return New Point(nums(0), nums(1))
    End Function

    Public Shared Function GetRectAttrib(ByVal node As XmlElement, ByVal name As String) As Rectangle
        Dim nums() As Integer = ToNumbers(GetAttrib(node, name), 4)
        Return New Rectangle(nums(0), nums(1), nums(2), nums(3))
    End Function

    ''' <summary>
    ''' "R,G,B" gives that colour; any other text is taken as a colour name such as "White".
    ''' </summary>
    Public Shared Function ConvertToColor(ByVal text As String) As Color
        If text.Split(","c).Length <> 3 Then Return Color.FromName(text.Trim)
        Dim rgb() As Integer = ToNumbers(text, 3)
        Return Color.FromArgb(rgb(0), rgb(1), rgb(2))
    End Function

    Public Shared Function ColorToString(ByVal c As Color) As String
        Return c.R & "," & c.G & "," & c.B
    End Function

    Public Shared Function SizeToString(ByVal s As Size) As String
        Return s.Width & "," & s.Height
    End Function

    Public Shared Function PointToString(ByVal p As Point) As String
        Return p.X & "," & p.Y
    End Function

    Public Shared Function RectToString(ByVal r As Rectangle) As String
        Return r.X & "," & r.Y & "," & r.Width & "," & r.Height
    End Function

    ''' <summary>
    ''' Splits comma-separated whole numbers into count values; missing or unreadable ones are 0.
    ''' </summary>
    Private Shared Function ToNumbers(ByVal text As String, ByVal count As Integer) As Integer()
        Dim nums(count - 1) As Integer
        Dim parts() As String = text.Split(","c)
        For i As Integer = 0 To Math.Min(count, parts.Length) - 1
            Integer.TryParse(parts(i).Trim, nums(i))
        Next
        Return nums
    End Function

End Class
