''' <summary>
''' Describes a body material by its unique ID, a thickness and an outline made of ECTPolygonPoint
''' entries, and converts the whole object to and from XML strings and files. One XmlSerializer for
''' this type, created lazily and shared, writes the outline points as nested elements in the same
''' document. Serialize, Deserialize, SaveToFile and LoadFromFile work as a chain, each wrapped by a
''' Boolean overload that catches exceptions. AddPolygonPoint appends to the outline through
''' Tools.AddToCollection.
''' </summary>
<Serializable(), _
Microsoft.VisualBasic.ComClass(ECTWindowDoorAddonsBodyMaterial.ClassId, ECTWindowDoorAddonsBodyMaterial.InterfaceId, _
ECTWindowDoorAddonsBodyMaterial.EventsId)> _
Public Class ECTWindowDoorAddonsBodyMaterial

    Public Sub New()
        MyBase.New()
        ' Only the ID is given a starting value; Thickness stays 0 and the outline array stays
        ' Nothing until points are added or assigned.
        materialUniqueIDField = ""

    End Sub

    'Finally use definitions to create the default GUIDs
#Region " COM GUIDs "
    ''' <summary>
    ''' ComClass uses these constants as fixed COM identifiers, so they must stay the same for COM
    ''' clients that are already registered.
    ''' </summary>
    Public Const ClassId As String = "20036A45-0BD9-4455-B115-0ED6D33C9D88"
    Public Const InterfaceId As String = "8EDB7E5E-C11F-422c-A586-CA20D02369ED"
    Public Const EventsId As String = "B9CA9B59-5F52-4173-9257-CA63897719ED"
#End Region

#Region " Variables "
    Private materialUniqueIDField As String
    Private thicknessField As Single

    ''' <summary>
    ''' Serialized through Polygon as an unqualified array element with each entry written as Item;
    ''' because items are not nullable, a Nothing entry is skipped rather than written as nil, and a
    ''' Nothing array writes no element at all.
    ''' </summary>
    Private polygonField() As ECTPolygonPoint

    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer
#End Region

#Region " Proprerties "

    ''' <summary>
    ''' To get or set the materialuniqueID
    ''' </summary>
    Public Property [MaterialUniqueID]() As String
        Get
            Return materialUniqueIDField
        End Get
        Set(ByVal Value As String)
            materialUniqueIDField = Value
        End Set
    End Property


    ''' <summary>
    ''' To get or set the thickness value
    ''' </summary>
    Public Property [Thickness]() As Single
        Get
            Return thicknessField
        End Get
        Set(ByVal Value As Single)
            thicknessField = Value
        End Set
    End Property


    ''' <summary>
    ''' To get or set the polygon array
    ''' </summary>
    <System.Xml.Serialization.XmlArray( _
    Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
System.Xml.Serialization.XmlArrayItem("Item", _
   Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, _
   IsNullable:=False)> _
    Public Property [Polygon]() As ECTPolygonPoint()
        Get
            Return polygonField
        End Get
        Set(ByVal Value As ECTPolygonPoint())
            polygonField = Value
        End Set
    End Property


#End Region

#Region " Methods "


#Region "Serializer"

    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            ' Created on first access only and reused afterwards, because building a serializer
            ' for a type is the costly step.
            If sSerializer Is Nothing Then
                ' If the XmlSerializer has not been created yet, do so now.
                sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ECTWindowDoorAddonsBodyMaterial))
            End If
            Return sSerializer
            ' Return the XmlSerializer.
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim MemStream As System.IO.MemoryStream = Nothing
        Dim OutString As String
        Dim rdr As System.IO.StreamReader = Nothing

        Try

            MemStream = New System.IO.MemoryStream

            ' The serializer for this type also writes each polygon point inline, so the point
            ' class's own Serialize is not involved; the memory stream is then rewound so the
            ' reader starts at the first byte.
            Serializer.Serialize(MemStream, Me)
            ' Return the serialized object.
            MemStream.Seek(0, System.IO.SeekOrigin.Begin)
            rdr = New System.IO.StreamReader(MemStream)
            OutString = rdr.ReadToEnd()
            Return OutString

        Finally

            ' Dispose streams.
            If rdr IsNot Nothing Then
                rdr.Dispose()
            End If
            If MemStream IsNot Nothing Then
                MemStream.Dispose()
            End If
        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTWindowDoorAddonsBodyMaterial, _
       ByRef exception As System.Exception) _
       As Boolean

        exception = Nothing
        obj = Nothing

        Try
            ' Because obj was cleared above, a caller that checks only obj still sees Nothing when
            ' parsing fails.
            obj = ECTWindowDoorAddonsBodyMaterial.Deserialize(xml)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function Deserialize( _
       ByVal xml As String, _
       ByRef obj As ECTWindowDoorAddonsBodyMaterial) _
       As Boolean

        Return Deserialize(xml, obj, Nothing)

    End Function

    ''' <summary>
    ''' Parses the whole document, including the Item entries of the polygon array, in one call; it
    ''' throws on bad XML or a wrong root element, and the Boolean overloads catch those throws.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String) As ECTWindowDoorAddonsBodyMaterial

        Dim reader As System.IO.StringReader = Nothing

        Try
            ' Create a new stream reader to read the string.
            reader = New System.IO.StringReader(xml)

            ' Return the deserialized object.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTWindowDoorAddonsBodyMaterial)

        Finally

            ' Dispose the stream.
            If reader IsNot Nothing Then
                reader.Dispose()
            End If

        End Try
    End Function

    Public Overridable Function SaveToFile( _
       ByVal fileName As String, _
       ByRef exception As System.Exception) _
       As Boolean

        ' Reset before the attempt so the out parameter reflects only this call.
        exception = Nothing

        Try
            SaveToFile(fileName)
            Return True

        Catch ex As System.Exception
            exception = ex
            Return False
        End Try

    End Function

    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As System.IO.StreamWriter = Nothing

        Try
            ' The full XML, polygon included, is produced in memory first, so a failure during
            ' serialization never truncates the target file.
            Dim xml As String = Serialize()
            Dim arquivo As New System.IO.FileInfo(fileName)
            writer = arquivo.CreateText
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If writer IsNot Nothing Then
                writer.Dispose()
            End If
        End Try
    End Sub

    Public Shared Function LoadFromFile( _
   ByVal fileName As String, _
   ByRef obj As ECTWindowDoorAddonsBodyMaterial, _
   ByRef exception As System.Exception) _
   As Boolean

        exception = Nothing
        obj = Nothing

        Try
            obj = ECTWindowDoorAddonsBodyMaterial.LoadFromFile(fileName)
            Return True

        Catch ex As System.Exception

            exception = ex
            Return False

        End Try
    End Function

    Public Shared Function LoadFromFile( _
   ByVal fileName As String, _
   ByRef obj As ECTWindowDoorAddonsBodyMaterial) _
   As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function


    Public Shared Function LoadFromFile( _
    ByVal fileName As String) _
    As ECTWindowDoorAddonsBodyMaterial

        ' Declare a new StreamReader.
        Dim filestream As System.IO.FileStream = Nothing
        Dim reader As System.IO.StreamReader = Nothing

        Try
            ' Opening with FileMode.Open and read access only; a missing file throws here and
            ' nothing is created.
            filestream = _
                New System.IO.FileStream( _
                    fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' Create a StreamReader that wraps the FileStream.
            reader = New System.IO.StreamReader(filestream)


            ' Read the entire file into a String variable.
            Dim xmlFile As String = reader.ReadToEnd()
            ' The file is closed as soon as its text is in memory, so parsing does not keep it
            ' locked.
            reader.Close()
            filestream.Close()
            ' Deserialize the Object from the File.
            Return Deserialize(xmlFile)

        Finally

            ' Dispose the stream.
            If filestream IsNot Nothing Then
                filestream.Dispose()
            End If

            If reader IsNot Nothing Then
                reader.Dispose()
            End If

        End Try
    End Function


#End Region

#Region "Clone"

    Public Overridable Function Clone() As ECTWindowDoorAddonsBodyMaterial
        ' MemberwiseClone is shallow: the copy shares the same Polygon array and the same point
        ' objects, so editing a point through either object is visible through the other.
        Return CType(Me.MemberwiseClone(), ECTWindowDoorAddonsBodyMaterial)
    End Function

#End Region

    Public Sub AddPolygonPoint(ByVal pPoint As ECTPolygonPoint)
        ' Passes the current Polygon value and the given point to Tools.AddToCollection; the point
        ' object itself is passed, not a copy.
        Tools.AddToCollection(Polygon, pPoint)
    End Sub

    Public Sub AddPolygonPoint(ByVal pX As Single, ByVal pY As Single)
        ' Builds a fresh point from the two coordinates so the caller does not need to create an
        ' ECTPolygonPoint first, then adds it the same way as the other overload.
        Dim lNewPolygon As New ECTPolygonPoint
        lNewPolygon.X = pX
        lNewPolygon.Y = pY
        Tools.AddToCollection(Polygon, lNewPolygon)
    End Sub

#End Region

End Class
