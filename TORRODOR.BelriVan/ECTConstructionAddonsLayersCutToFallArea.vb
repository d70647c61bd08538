Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' COM-visible data class for one sloped cut-to-fall area. The Guid attribute must equal
''' ClassId, and changing any of the three IDs breaks registered clients. Only read/write
''' properties go to XML, so area and AreaTotal are recomputed after loading and never stored.
''' </summary>
<System.Serializable()> _
<Microsoft.VisualBasic.ComClass(ECTConstructionAddonsLayersCutToFallArea.ClassId, _
 ECTConstructionAddonsLayersCutToFallArea.InterfaceId, _
 ECTConstructionAddonsLayersCutToFallArea.EventsId)> _
Public Class ECTConstructionAddonsLayersCutToFallArea

    Private cutToFallIDField As Short
    Private typField As ENUMCutToFallAreaType
    ''' <summary>
    ''' "" so the Name element is always written; a null string would be omitted.
    ''' </summary>
    Private nameField As String = ""
    ''' <summary>
    ''' Single, so fractional counts are accepted; it is the multiplier in AreaTotal.
    ''' </summary>
    Private countField As Single
    Private baseLengthOfShapeElementField As Single
    Private heightOfShapeElementField As Single
    Private slopeField As Single
    Private thicknessField As Single
    Private slopeInputTypeField As ENUMCutToFallAreaType

    ''' <summary>
    ''' Built once on first use and shared by every instance.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Must match the Guid attribute on the class.
    ''' </summary>
    Public Const ClassId As String = "45B76810-3CE1-45D2-8A2E-08D20FB3FB18"
    Public Const InterfaceId As String = "D311A04D-147D-436B-8F48-3B5782FE74CA"
    Public Const EventsId As String = "E0317079-F189-4ACB-93E0-01C37CB51830"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property CutToFallID() As Short
        Get
            Return cutToFallIDField
        End Get
        Set(ByVal value As Short)
            cutToFallIDField = value
        End Set
    End Property

    Public Property Typ() As ENUMCutToFallAreaType
        Get
            Return typField
        End Get
        Set(ByVal value As ENUMCutToFallAreaType)
            typField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return nameField
        End Get
        Set(ByVal value As String)
            nameField = value
        End Set
    End Property

    Public Property Count() As Single
        Get
            Return countField
        End Get
        Set(ByVal value As Single)
            countField = value
        End Set
    End Property

    Public Property BaseLengthOfShapeElement() As Single
        Get
            Return baseLengthOfShapeElementField
        End Get
        Set(ByVal value As Single)
            baseLengthOfShapeElementField = value
        End Set
    End Property

    Public Property HeightOfShapeElement() As Single
        Get
            Return heightOfShapeElementField
        End Get
        Set(ByVal value As Single)
            heightOfShapeElementField = value
        End Set
    End Property

    Public Property Slope() As Single
        Get
            Return slopeField
        End Get
        Set(ByVal value As Single)
            slopeField = value
        End Set
    End Property

    Public Property Thickness() As Single
        Get
            Return thicknessField
        End Get
        Set(ByVal value As Single)
            thicknessField = value
        End Set
    End Property

    Public Property SlopeInputType() As ENUMCutToFallAreaType
        Get
            Return slopeInputTypeField
        End Get
        Set(ByVal value As ENUMCutToFallAreaType)
            slopeInputTypeField = value
        End Set
    End Property

#Region "Serialize"
    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersCutToFallArea object into an XML document
    ''' </summary>
    ''' <returns>string XML value</returns>
    Public Overridable Function Serialize() As String

        Dim xml As String
        Dim reader As StreamReader = Nothing

        Dim memStream As MemoryStream = Nothing
        Try
            memStream = New MemoryStream

            ' Serialize the object
            Serializer.Serialize(memStream, Me)

            ' Rewind needed: after Serialize the position is at the end, and ReadToEnd would
            ' return "".
            memStream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(memStream)
            xml = reader.ReadToEnd

        Finally
            If reader IsNot Nothing Then reader.Dispose()
            If memStream IsNot Nothing Then memStream.Dispose()
        End Try
        Return xml

    End Function

    ''' <summary>
    ''' Deserializes ECTConstructionAddonsLayersCutToFallArea from XML string using default serializer
    ''' </summary>
    ''' <param name="xml">String object XML value</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersCutToFallArea new object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Deserializes ECTConstructionAddonsLayersCutToFallArea from XML string using default serializer</overloads>
    Public Shared Function Deserialize(ByVal xml As String, _
                                            ByRef obj As ECTConstructionAddonsLayersCutToFallArea, _
                                            ByRef exception As Exception) As Boolean

        ' obj is reset first, so a failed parse leaves it Nothing.
        exception = Nothing
        obj = Nothing

        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False  ' Exception occurred
        End Try

    End Function


    ''' <summary>
    ''' Deserializes ECTConstructionAddonsLayersCutToFallArea from XML string using default serializer
    ''' </summary>
    ''' <param name="xml">String object XML value</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersCutToFallArea new object</param>
    ''' <overloads>Deserializes ECTConstructionAddonsLayersCutToFallArea from XML string using default serializer</overloads>
    Public Shared Function Deserialize(ByVal xml As String, _
                                            ByRef obj As ECTConstructionAddonsLayersCutToFallArea) As Boolean
        Dim exception As Exception = Nothing

        Return Deserialize(xml, obj, exception)

    End Function


    ''' <summary>
    ''' Deserializes XML as an ECTConstructionAddonsLayersCutToFallArea object
    ''' </summary>
    ''' <param name="xml">The string XML value.</param>
    ''' <returns>The deserialized ECTConstructionAddonsLayersCutToFallArea object.</returns>
    Public Shared Function Deserialize(ByVal xml As String) As ECTConstructionAddonsLayersCutToFallArea
        Dim reader As StringReader = Nothing

        ' If the XML value contains invalid data, 
        ' Deserialize could throw an exception. 
        ' This exception must be handled by the users
        Try
            ' A Nothing xml throws ArgumentNullException here; parse errors also propagate to
            ' the caller.
            reader = New StringReader(xml)

            Return DirectCast(Serializer.Deserialize(XmlReader.Create(reader)), ECTConstructionAddonsLayersCutToFallArea)

        Finally
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersCutToFallArea object into file
    ''' </summary>
    ''' <param name="fileName">Name of the file where to save the object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Serializes current ECTConstructionAddonsLayersCutToFallArea object into file</overloads>
    Public Overridable Function SaveToFile(ByVal fileName As String, _
                                            ByRef exception As Exception) As Boolean

        exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersCutToFallArea object into file
    ''' </summary>
    ''' <param name="fileName">Name of the file where to save the object</param>
    ''' <overloads>Serializes current ECTConstructionAddonsLayersCutToFallArea object into file</overloads>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            ' Serialized before CreateText truncates the target, so a failed serialization
            ' keeps an existing file intact.
            Dim xmlString As String = Serialize()

            Dim fi As New System.IO.FileInfo(fileName)
            writer = fi.CreateText()
            writer.WriteLine(xmlString)
            writer.Close()
        Finally
            If writer IsNot Nothing Then writer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new ECTConstructionAddonsLayersCutToFallArea object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersCutToFallArea Xml</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersCutToFallArea new object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersCutToFallArea object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                            ByRef obj As ECTConstructionAddonsLayersCutToFallArea, _
                                            ByRef exception As Exception) As Boolean

        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False  ' Exception occurred
        End Try
    End Function


    ''' <summary>
    ''' Creates a new ECTConstructionAddonsLayersCutToFallArea object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersCutToFallArea Xml</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersCutToFallArea new object</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersCutToFallArea object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                            ByRef obj As ECTConstructionAddonsLayersCutToFallArea) As Boolean

        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function


    ''' <summary>
    ''' Creates a new ECTConstructionAddonsLayersCutToFallArea object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersCutToFallArea Xml</param>
    ''' <returns>ECTConstructionAddonsLayersCutToFallArea object</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersCutToFallArea object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstructionAddonsLayersCutToFallArea
        Dim file As FileStream = Nothing
        Dim reader As StreamReader = Nothing

        ' The constructor opens the file.
        Try
            ' Opens an existing file only; a missing one throws FileNotFoundException.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(file)

            ' Read fully and closed before parsing, so the file is not held open during
            ' deserialization.
            Dim s As String = reader.ReadToEnd
            reader.Close()
            file.Close()

            Return Deserialize(s)
        Finally
            If file IsNot Nothing Then file.Dispose()
            If reader IsNot Nothing Then reader.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns a shallow copy of an ECTConstructionAddonsLayersCutToFallArea object.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstructionAddonsLayersCutToFallArea

        ' Shallow copy. Every field here is a value type or a String, so the copy does not
        ' share mutable state with the original.
        Return CType(Me.MemberwiseClone, ECTConstructionAddonsLayersCutToFallArea)

    End Function


#Region "Static serializer information"

    Private Shared ReadOnly Property Serializer As XmlSerializer
        Get
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsLayersCutToFallArea))
            Return sSerializer
        End Get
    End Property
#End Region


#End Region

    ''' <summary>
    ''' Area of one shape element times Count; for example, area 6 and Count 2.5 give 15. Count
    ''' 0 gives 0, and a negative Count gives a negative total.
    ''' </summary>
    Public ReadOnly Property AreaTotal() As Single
        Get
            Return Me.area * Me.Count
        End Get
    End Property

    ''' <summary>
    ''' Depends only on Typ, HeightOfShapeElement and BaseLengthOfShapeElement; Slope and
    ''' Thickness do not enter it.
    ''' </summary>
    Public ReadOnly Property area() As Single
        Get
            Select Case Me.Typ
                ' The undefined type yields no area.
                Case ENUMCutToFallAreaType.undefinied
                    Return 0.0F
                Case ENUMCutToFallAreaType.A
                    ' Full product: height 3 and base 4 give 12.
                    Return Me.HeightOfShapeElement * Me.BaseLengthOfShapeElement
                Case ENUMCutToFallAreaType.B
                    ' Half the product: height 3 and base 4 give 6.
                    Return Me.HeightOfShapeElement * Me.BaseLengthOfShapeElement / 2.0F
                Case ENUMCutToFallAreaType.C
                    ' Same half-product formula as type B.
                    Return Me.HeightOfShapeElement * Me.BaseLengthOfShapeElement / 2.0F
            End Select
            ' Reached for any Typ value not listed above, giving 0 rather than an error.
            Return 0.0F
        End Get
    End Property

End Class
