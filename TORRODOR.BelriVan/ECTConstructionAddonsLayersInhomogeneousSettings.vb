Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' COM-visible settings for a layer mixed from several materials. The Guid attribute must equal
''' ClassId, and changing any of the three IDs breaks registered clients.
''' </summary>
<System.Serializable()> _
<Microsoft.VisualBasic.ComClass(ECTConstructionAddonsLayersInhomogeneousSettings.ClassId, _
 ECTConstructionAddonsLayersInhomogeneousSettings.InterfaceId, _
 ECTConstructionAddonsLayersInhomogeneousSettings.EventsId)> _
Public Class ECTConstructionAddonsLayersInhomogeneousSettings

    Private entryTypeField As ENUMEntryType
    Private orientationField As ENUMOrientation
    ''' <summary>
    ''' Nothing until the first AddMaterial call or an assignment. With no XmlArray attributes,
    ''' XmlSerializer writes each entry inside a Material element, as an element named after the
    ''' entry's type.
    ''' </summary>
    Private materialField() As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials

    ''' <summary>
    ''' Built on first use and reused, since creating an XmlSerializer is costly.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Must match the Guid attribute on the class.
    ''' </summary>
    Public Const ClassId As String = "E6958025-E93A-4F7D-B50B-99BF678E775D"
    Public Const InterfaceId As String = "C7D886AB-4CA7-426A-A035-46AE4AD1BCCE"
    Public Const EventsId As String = "352D4BB8-7201-4D3B-9B9F-6BD902CBF1D7"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property EntryType() As ENUMEntryType
        Get
            Return entryTypeField
        End Get
        Set(ByVal value As ENUMEntryType)
            entryTypeField = value
        End Set
    End Property

    Public Property Orientation() As ENUMOrientation
        Get
            Return orientationField
        End Get
        Set(ByVal value As ENUMOrientation)
            orientationField = value
        End Set
    End Property

    Public Property Material() As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials()
        Get
            Return materialField
        End Get
        Set(ByVal value As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials())
            materialField = value
        End Set
    End Property

#Region "Serialize"
    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersInhomogeneousSettings object into an XML document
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
    ''' Deserializes ECTConstructionAddonsLayersInhomogeneousSettings from XML string using default serializer
    ''' </summary>
    ''' <param name="xml">String object XML value</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersInhomogeneousSettings new object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Deserializes ECTConstructionAddonsLayersInhomogeneousSettings from XML string using default serializer</overloads>
    Public Shared Function Deserialize(ByVal xml As String, _
                                            ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettings, _
                                            ByRef exception As Exception) As Boolean

        exception = Nothing
        ' obj is reset first, so a failed parse leaves it Nothing.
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
    ''' Deserializes ECTConstructionAddonsLayersInhomogeneousSettings from XML string using default serializer
    ''' </summary>
    ''' <param name="xml">String object XML value</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersInhomogeneousSettings new object</param>
    ''' <overloads>Deserializes ECTConstructionAddonsLayersInhomogeneousSettings from XML string using default serializer</overloads>
    Public Shared Function Deserialize(ByVal xml As String, _
                                            ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettings) As Boolean
        Dim exception As Exception = Nothing

        Return Deserialize(xml, obj, exception)

    End Function


    ''' <summary>
    ''' Deserializes XML as an ECTConstructionAddonsLayersInhomogeneousSettings object
    ''' </summary>
    ''' <param name="xml">The string XML value.</param>
    ''' <returns>The deserialized ECTConstructionAddonsLayersInhomogeneousSettings object.</returns>
    Public Shared Function Deserialize(ByVal xml As String) As ECTConstructionAddonsLayersInhomogeneousSettings
        Dim reader As StringReader = Nothing

        ' If the XML value contains invalid data, 
        ' Deserialize could throw an exception. 
        ' This exception must be handled by the users
        Try
            ' A Nothing xml throws ArgumentNullException here; parse errors also propagate to
            ' the caller.
            reader = New StringReader(xml)

            Return DirectCast(Serializer.Deserialize(XmlReader.Create(reader)), ECTConstructionAddonsLayersInhomogeneousSettings)

        Finally
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersInhomogeneousSettings object into file
    ''' </summary>
    ''' <param name="fileName">Name of the file where to save the object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Serializes current ECTConstructionAddonsLayersInhomogeneousSettings object into file</overloads>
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
    ''' Serializes current ECTConstructionAddonsLayersInhomogeneousSettings object into file
    ''' </summary>
    ''' <param name="fileName">Name of the file where to save the object</param>
    ''' <overloads>Serializes current ECTConstructionAddonsLayersInhomogeneousSettings object into file</overloads>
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
    ''' Creates a new ECTConstructionAddonsLayersInhomogeneousSettings object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersInhomogeneousSettings Xml</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersInhomogeneousSettings new object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersInhomogeneousSettings object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                            ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettings, _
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
    ''' Creates a new ECTConstructionAddonsLayersInhomogeneousSettings object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersInhomogeneousSettings Xml</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersInhomogeneousSettings new object</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersInhomogeneousSettings object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                            ByRef obj As ECTConstructionAddonsLayersInhomogeneousSettings) As Boolean

        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function


    ''' <summary>
    ''' Creates a new ECTConstructionAddonsLayersInhomogeneousSettings object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersInhomogeneousSettings Xml</param>
    ''' <returns>ECTConstructionAddonsLayersInhomogeneousSettings object</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersInhomogeneousSettings object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstructionAddonsLayersInhomogeneousSettings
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
    ''' Returns a shallow copy of an ECTConstructionAddonsLayersInhomogeneousSettings object.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstructionAddonsLayersInhomogeneousSettings

        ' Shallow copy. The clone shares the Material array and its entries with the original.
        ' Because AddMaterial swaps in a new array, an entry added to one afterwards is not
        ' seen by the other, while edits to a shared entry are.
        Return CType(Me.MemberwiseClone, ECTConstructionAddonsLayersInhomogeneousSettings)

    End Function


#Region "Static serializer information"

    Private Shared ReadOnly Property Serializer As XmlSerializer
        Get
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsLayersInhomogeneousSettings))
            Return sSerializer
        End Get
    End Property
#End Region


#End Region

    ''' <summary>
    ''' Grows the array by exactly one per call and copies all existing entries each time. The
    ''' entry is stored by reference, and Nothing is not rejected.
    ''' </summary>
    Public Sub AddMaterial(ByVal pMaterial As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials)
        Dim arr() As ECTConstructionAddonsLayersInhomogeneousSettingsMaterials
        If Me.Material Is Nothing Then
            ' ReDim arr(0) makes a one-element array with index 0.
            ReDim arr(0)
            Me.Material = arr
        Else
            arr = Me.Material
            ' ReDim Preserve allocates a new array one longer and copies the entries. With 2
            ' entries UBound is 1, the new array has indices 0 to 2, and the new entry lands
            ' at index 2.
            ReDim Preserve arr(UBound(Me.Material) + 1)
            ' Assigned back because ReDim Preserve replaced arr with a new array; without this
            ' the property would still hold the old, shorter array.
            Me.Material = arr
        End If
        ' Always the last slot, which is empty right after either branch.
        Me.Material(UBound(Me.Material)) = pMaterial
    End Sub

End Class
