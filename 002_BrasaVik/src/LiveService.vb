Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.IO
Imports Quasavel.IPC
Imports System.Xml.Serialization

''' <summary>
''' Named File only when serialized alone; inside FileList each entry is a FileInfo element
''' holding File children.
''' </summary>
<XmlRoot("File")>
Public Class FileInfo
    <XmlAttribute()>
    Public Property Size() As Long
    <XmlAttribute()>
    Public Property Checksum As Byte()
    <XmlElement("File")>
    Public Property Files As String()
End Class

<XmlRoot()>
Public Class FileList
    <XmlAttribute()>
    Public Property DefaultExecutable As String
    <XmlElement("FileInfo")>
    Public Property Files As FileInfo()
End Class
