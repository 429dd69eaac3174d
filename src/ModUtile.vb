Imports System.Xml
Imports System.Xml.Serialization

Module ModUtile
    ''' <summary>
    ''' Écrit obj en XML UTF-8 dans path, en remplaçant le fichier s'il existe.
    ''' </summary>
    Public Sub SerializeObjectUtf8AndReplace(ByVal path As String, ByVal obj As Object)
        Using w As XmlWriter = XmlWriter.Create(path, New XmlWriterSettings With {.Indent = True})
            Dim ser As New XmlSerializer(obj.GetType())
            ser.Serialize(w, obj)
        End Using
    End Sub
End Module
