Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' COM-visible data class for one layer material. The Guid attribute must stay equal to
''' ClassId, and changing any of the three IDs breaks clients registered against the old ones.
''' Instances go to and from XML through the shared XmlSerializer below.
''' </summary>
<System.Serializable()> _
<Microsoft.VisualBasic.ComClass(ECTConstructionAddonsLayersMaterial.ClassId, _
 ECTConstructionAddonsLayersMaterial.InterfaceId, _
 ECTConstructionAddonsLayersMaterial.EventsId)> _
Public Class ECTConstructionAddonsLayersMaterial

    ''' <summary>
    ''' Starts as "" rather than Nothing so XmlSerializer always writes the element; a null
    ''' string would be left out of the XML.
    ''' </summary>
    Private materialUniqueIDField As String = ""
    ''' <summary>
    ''' Nothing until a point is added or an array is assigned; while it is Nothing, the Polygon
    ''' element is absent from the XML.
    ''' </summary>
    Private polygonField() As ECTPolygonPoint
    Private binderMaterialUniqueIDField As String = ""
    Private binderCountField As Single
    Private airgapField As ENUMAirgapType

    ''' <summary>
    ''' Created on first use and then reused, because building an XmlSerializer for a type is
    ''' costly.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Must match the Guid attribute on the class; ComClass takes all three IDs from these
    ''' constants.
    ''' </summary>
    Public Const ClassId As String = "35A57C65-5CAB-4F08-980A-FE199305AF9A"
    Public Const InterfaceId As String = "6FF04849-ED78-4D6A-8AE9-A308A6D603B2"
    Public Const EventsId As String = "5D80E8F1-5A2C-4532-AB43-4865445B4E05"

    ''' <summary>
    ''' Not serialized (see XmlIgnore on Material and BinderMaterial). Only the unique IDs are
    ''' stored, so after Deserialize or LoadFromFile these stay Nothing until the caller sets
    ''' them.
    ''' </summary>
    Dim mVarMaterial As ECTMaterial
    Dim mVarBinderMaterial As ECTMaterial

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property MaterialUniqueID() As String
        Get
            Return materialUniqueIDField
        End Get
        Set(ByVal value As String)
            materialUniqueIDField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as a Polygon element holding one unqualified Item element per point.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItem("Item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False), _
     System.Xml.Serialization.XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Polygon() As ECTPolygonPoint()
        Get
            Return polygonField
        End Get
        Set(ByVal value As ECTPolygonPoint())
            polygonField = value
        End Set
    End Property

    Public Property BinderMaterialUniqueID() As String
        Get
            Return binderMaterialUniqueIDField
        End Get
        Set(ByVal value As String)
            binderMaterialUniqueIDField = value
        End Set
    End Property

    Public Property BinderCount() As Single
        Get
            Return binderCountField
        End Get
        Set(ByVal value As Single)
            binderCountField = value
        End Set
    End Property

    Public Property Airgap() As ENUMAirgapType
        Get
            Return airgapField
        End Get
        Set(ByVal value As ENUMAirgapType)
            airgapField = value
        End Set
    End Property

#Region "Serialize"

    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersMaterial object into an XML document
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

            ' Serialize leaves the position at the end of the stream; without this rewind,
            ' ReadToEnd would return an empty string.
            memStream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(memStream)
            xml = reader.ReadToEnd

        Finally
            ' Disposing the reader also disposes the stream beneath it, so the second Dispose
            ' is a no-op.
            If reader IsNot Nothing Then reader.Dispose()
            If memStream IsNot Nothing Then memStream.Dispose()
        End Try
        Return xml

    End Function

    ''' <summary>
    ''' Deserializes ECTConstructionAddonsLayersMaterial from XML string using default serializer
    ''' </summary>
    ''' <param name="xml">String object XML value</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersMaterial new object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Deserializes ECTConstructionAddonsLayersMaterial from XML string using default serializer</overloads>
    Public Shared Function Deserialize(ByVal xml As String, _
                                            ByRef obj As ECTConstructionAddonsLayersMaterial, _
                                            ByRef exception As Exception) As Boolean

        ' Cleared first so that on failure obj is Nothing and never a partly read object.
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
    ''' Deserializes ECTConstructionAddonsLayersMaterial from XML string using default serializer
    ''' </summary>
    ''' <param name="xml">String object XML value</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersMaterial new object</param>
    ''' <overloads>Deserializes ECTConstructionAddonsLayersMaterial from XML string using default serializer</overloads>
    Public Shared Function Deserialize(ByVal xml As String, _
                                            ByRef obj As ECTConstructionAddonsLayersMaterial) As Boolean
        ' Same as the overload above, but the exception is dropped; only the Boolean result
        ' reports a failure.
        Dim exception As Exception = Nothing

        Return Deserialize(xml, obj, exception)

    End Function


    ''' <summary>
    ''' Deserializes XML as an ECTConstructionAddonsLayersMaterial object
    ''' </summary>
    ''' <param name="xml">The string XML value.</param>
    ''' <returns>The deserialized ECTConstructionAddonsLayersMaterial object.</returns>
    Public Shared Function Deserialize(ByVal xml As String) As ECTConstructionAddonsLayersMaterial
        Dim reader As StringReader = Nothing

        ' If the XML value contains invalid data, 
        ' Deserialize could throw an exception. 
        ' This exception must be handled by the users
        Try
            ' A Nothing xml makes StringReader throw ArgumentNullException, which reaches the
            ' caller like any parse error.
            reader = New StringReader(xml)

            Return DirectCast(Serializer.Deserialize(XmlReader.Create(reader)), ECTConstructionAddonsLayersMaterial)

        Finally
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Serializes current ECTConstructionAddonsLayersMaterial object into file
    ''' </summary>
    ''' <param name="fileName">Name of the file where to save the object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Serializes current ECTConstructionAddonsLayersMaterial object into file</overloads>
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
    ''' Serializes current ECTConstructionAddonsLayersMaterial object into file
    ''' </summary>
    ''' <param name="fileName">Name of the file where to save the object</param>
    ''' <overloads>Serializes current ECTConstructionAddonsLayersMaterial object into file</overloads>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            ' Serialized before the file is opened. CreateText truncates an existing file, so
            ' a serialization failure here leaves the old file untouched.
            Dim xmlString As String = Serialize()

            Dim fi As New System.IO.FileInfo(fileName)
            writer = fi.CreateText()
            ' WriteLine adds a line break after the root element; XML permits whitespace
            ' there, so LoadFromFile reads the file back.
            writer.WriteLine(xmlString)
            writer.Close()
        Finally
            If writer IsNot Nothing Then writer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new ECTConstructionAddonsLayersMaterial object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersMaterial Xml</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersMaterial new object</param>
    ''' <param name="exception">Ref Exception value; null if no exception</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersMaterial object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                            ByRef obj As ECTConstructionAddonsLayersMaterial, _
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
    ''' Creates a new ECTConstructionAddonsLayersMaterial object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersMaterial Xml</param>
    ''' <param name="obj">Ref ECTConstructionAddonsLayersMaterial new object</param>
    ''' <returns>Boolean True if no exception otherwise False</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersMaterial object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                            ByRef obj As ECTConstructionAddonsLayersMaterial) As Boolean

        Dim exception As Exception = Nothing
        Return LoadFromFile(fileName, obj, exception)
    End Function


    ''' <summary>
    ''' Creates a new ECTConstructionAddonsLayersMaterial object and initializes it from a file containing XML
    ''' </summary>
    ''' <param name="fileName">the name of the file containing the serialized ECTConstructionAddonsLayersMaterial Xml</param>
    ''' <returns>ECTConstructionAddonsLayersMaterial object</returns>
    ''' <overloads>Creates a new ECTConstructionAddonsLayersMaterial object and initializes it from a file containing XML</overloads>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstructionAddonsLayersMaterial
        Dim file As FileStream = Nothing
        Dim reader As StreamReader = Nothing

        ' The constructor opens the file.
        Try
            ' FileMode.Open never creates a file; a missing file raises FileNotFoundException.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(file)

            ' The whole file is read and closed before parsing, so it is not held open while
            ' the XML is deserialized.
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
    ''' Returns a shallow copy of an ECTConstructionAddonsLayersMaterial object.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstructionAddonsLayersMaterial

        ' Shallow copy. The clone shares the Polygon array, its points, and the Material and
        ' BinderMaterial objects with the original, so editing a shared point changes both.
        Return CType(Me.MemberwiseClone, ECTConstructionAddonsLayersMaterial)

    End Function


#Region "Static serializer information"

    Private Shared ReadOnly Property Serializer As XmlSerializer
        Get
            ' Every later call returns this same instance.
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsLayersMaterial))
            Return sSerializer
        End Get
    End Property
#End Region

#End Region

    Public Sub AddPolygonPoint(ByVal pPolygonPoint As ECTPolygonPoint)
        Tools.AddToCollection(Polygon, pPolygonPoint)
    End Sub

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Material() As ECTMaterial
        Get
            Return mVarMaterial
        End Get
        Set(ByVal value As ECTMaterial)
            mVarMaterial = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property BinderMaterial() As ECTMaterial
        Get
            Return mVarBinderMaterial
        End Get
        Set(ByVal value As ECTMaterial)
            mVarBinderMaterial = value
        End Set
    End Property

End Class
