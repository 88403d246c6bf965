' Serves localized strings from an XML resource embedded in this assembly, named after the
' assembly and the constructor's context. The first lookup parses the whole file for the current
' culture into a dictionary under a lock. Changing Culture empties the dictionary, so the next
' lookup reloads. GetString expands escapes and %n placeholders and never throws, while Contains
' reports whether an id resolves.
Imports System.Reflection
Imports System.IO
Imports System.Xml

Friend Class Localization

    Private _strings As New Dictionary(Of String, String)
    Private _loaded As Boolean
    Private _culture As String = "es-ES"
    Private _getString As New Object
    Private _context As String

    Public Sub New(ByVal strContext As String)
        _context = strContext
    End Sub

    Public Property Culture() As String
        Get
            Return _culture
        End Get
        Set(ByVal value As String)
            ' Only a different culture clears the cache; reloading waits for the next lookup.
            If value <> _culture Then
                _culture = value
                _loaded = False
                _strings.Clear()
            End If
        End Set
    End Property

    Private Function FindString(ByVal Id As String) As String
        Try
            SyncLock _getString
                If Not _loaded Then
                    'Create empty XML Document
                    Dim doc As New XmlDocument()
                    ' With no resolver, loading fetches no external DTDs or entities.
                    doc.XmlResolver = Nothing

                    'Get original assembly of this class
                    Dim originalAsm As Assembly = GetType(Localization).Assembly

                    'Open embedded resource of this assembly
                    Using reader As New StreamReader( _
                        originalAsm.GetManifestResourceStream( _
                        originalAsm.GetName().Name & "." & _context & ".xml"))

                        'Load embedded XML-resource
                        doc.Load(reader)

                        'Load all strings of current culture
                        Dim pos As Integer = InStr(_culture, "-")
                        Dim idioma As String
                        Dim pais As String
                        If pos > 0 Then
                            idioma = Left(_culture, pos - 1)
                            pais = Mid(_culture, pos + 1)
                        Else
                            idioma = _culture
                            pais = ""
                        End If
                        Dim nodes As XmlNodeList = doc.SelectNodes( _
                            "//string/" & idioma)
                        ' Each string element, identified by its id attribute, holds one child per
                        ' language. The country attribute wins over "value": <es value="Hola"
                        ' ES="Buenas"/> gives "Buenas" for es-ES. A repeated id makes
                        ' Dictionary.Add throw.
                        For Each node As XmlElement In nodes
                            Dim v As String = ""
                            If pais <> "" Then
                                v = node.GetAttribute(pais)
                            End If
                            If v = "" Then
                                v = node.GetAttribute("value")
                            End If
                            _strings.Add(node.ParentNode.Attributes("id").Value, v)
                        Next node

                        'Mark localization as completed
                        _loaded = True
                    End Using
                End If
            End SyncLock
            ' An unknown id throws KeyNotFoundException, which the Catch rethrows; a missing
            ' resource already fails when the StreamReader is built.
            Return _strings(Id)
        Catch ex As Exception
            'No message for user for the moment, it's a MISSING CONFIGURATION ERROR.
            Throw
        End Try
    End Function

    Public Function GetString(ByVal Id As String, ByVal ParamArray arguments As String()) As String
        'Find required localized string and replace 
        'arguments (%1, %2 and so on).
        Dim retVal As String
        Try
            retVal = FindString(Id)
            ' The two characters \n become a real line break. Then %1, %2 and so on take the
            ' arguments in order, so "Hola %1" with "mundo" gives "Hola mundo". With no arguments,
            ' UBound is -1 and the loop is skipped.
            retVal = Replace(retVal, "\n", vbNewLine)
            For i As Integer = 0 To UBound(arguments)
                retVal = Replace(retVal, "%" & CStr(i + 1), arguments(i))
            Next
            Return retVal
        Catch ex As Exception
            'if there are some problems, just return the Id itself
            Return "** " & Id & " **"
        End Try
    End Function

    Public Function Contains(ByVal Id As String) As Boolean
        'Return true if string Id contains in resources
        Try
            ' Loads the resource on first use, like GetString; any failure, including an unknown
            ' id, gives False.
            FindString(Id)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
