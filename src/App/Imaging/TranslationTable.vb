' Keeps a process-wide map from ID to value, read from ini.xml beside the executing assembly.
' LoadTranslations fills it from the ID and VALUE attributes of each child of every Values
' element. Callers can then edit entries through Translations, and SaveTranslations writes them
' back into those same attributes.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace App.Imaging
    Public Class TranslationTable
        Private Shared _translations As Dictionary(Of String, String) = New Dictionary(Of String, String)()

        Public Shared ReadOnly Property Translations() As Dictionary(Of String, String)
            Get
                Return _translations
            End Get
        End Property

        Private Shared Function GetFileName() As String
            Dim folder As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Return Path.Combine(folder, "ini.xml")
        End Function

        Public Shared Sub LoadTranslations()
            If Not File.Exists(GetFileName()) Then
                Throw New Exception("Imposible de localizar archivo de config")
            End If
            Dim doc As New XmlDocument()
            ' With no resolver, external DTDs and entities are not fetched while the file loads.
            doc.XmlResolver = Nothing
            doc.Load(GetFileName())
            Dim nodes As XmlNodeList = doc.GetElementsByTagName("Values")
            For Each node As XmlNode In nodes
                For Each item As XmlNode In node.ChildNodes
                    ' The dictionary is never cleared, so a repeated ID throws, and so does a
                    ' second call to LoadTranslations. A child node without an ID or VALUE
                    ' attribute also throws.
                    _translations.Add(item.Attributes("ID").Value, item.Attributes("VALUE").Value)
                Next item
            Next node
        End Sub

        Public Shared Sub SaveTranslations()
            If Not File.Exists(GetFileName()) Then
                Throw New Exception("Imposible de localizar archivo de config")
            End If
            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            doc.Load(GetFileName())
            Dim nodes As XmlNodeList = doc.GetElementsByTagName("Values")
            For Each node As XmlNode In nodes
                For Each item As XmlNode In node.ChildNodes
                    ' The file's IDs drive the loop. Dictionary keys that are absent from the file
                    ' are never written, and a file ID that is missing from the dictionary throws.
                    item.Attributes("VALUE").Value = _translations(item.Attributes("ID").Value)
                Next item
            Next node
            doc.Save(GetFileName())
        End Sub
    End Class
End Namespace
