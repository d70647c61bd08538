' Describes one layer of a construction: its name, type, thickness, materials, cut-to-fall areas,
' emissivity and temperature settings, and a renovated flag, together with two pictures held only
' in memory. It uses the same XML round trip as the construction add-ons, with a lazily created
' XmlSerializer shared by all instances for this type. Serialize feeds SaveToFile, LoadFromFile
' feeds Deserialize, and the Boolean overloads catch exceptions and report them through ByRef
' arguments. AddMaterial and AddCutToFallArea grow the two arrays, and Clone copies the layer
' shallowly.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.Drawing

<Serializable()>
<ComClass("9B708153-54F3-460C-8BDB-4652BB03DF2F", "95FA831B-D88A-47B6-89C3-DFE8E77CC826", "C5220F25-3049-4FCE-879C-0B806A5330CF")>
Public Class ECTConstructionAddonsLayer
#Region "Propertys"
    ''' <summary>
    ''' Backing field for Serializer, created on first use and reused by every call in this class.
    ''' </summary>
    Private Shared sSerializer As XmlSerializer
    ''' <summary>
    ''' These constants repeat the GUIDs in the ComClass attribute and must stay in step with them.
    ''' </summary>
    Public Const ClassId As String = "9B708153-54F3-460C-8BDB-4652BB03DF2F"
    Public Const InterfaceId As String = "95FA831B-D88A-47B6-89C3-DFE8E77CC826"
    Public Const EventsId As String = "C5220F25-3049-4FCE-879C-0B806A5330CF"
    Public Property Name As String = ""
    Public Property LayerType As ENUMLayerType
    Public Property Thickness As Single
    ''' <summary>
    ''' Written as a Materials element that wraps unqualified Item elements, one per material.
    ''' </summary>
    <XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)>
    <XmlArrayItem("Item", IsNullable:=False, Form:=Schema.XmlSchemaForm.Unqualified)>
    Public Property Materials As ECTConstructionAddonsLayersMaterial()
    Public Property IsCutToFallLayer As Boolean
    Public Property CalcThermic As ENUMCalcThermicType
    ''' <summary>
    ''' Serialized like Materials, as a CutToFallAreas element that contains Item elements.
    ''' </summary>
    <XmlArrayItem("Item", IsNullable:=False, Form:=Schema.XmlSchemaForm.Unqualified)>
    <XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)>
    Public Property CutToFallAreas As ECTConstructionAddonsLayersCutToFallArea()
    Public Property Epsilon1 As Single
    Public Property Epsilon2 As Single
    Public Property Epsilon1Type As ENUMEpsilonType
    Public Property Epsilon2Type As ENUMEpsilonType
    Public Property deltaT As Single
    Public Property deltaTType As ENUMdeltaTType
    Public Property MeanTemperatureType As ENUMMeanTemperatureType
    Public Property InhomogeneousSettings As ECTConstructionAddonsLayersInhomogeneousSettings
    ''' <summary>
    ''' Has the same enum type as CalcThermic and is paired with CalcOI3Picture in the same way that
    ''' CalcThermic is paired with CalcThermicPicture.
    ''' </summary>
    Public Property CalcOI3 As ENUMCalcThermicType
    Public Property Renovated As Boolean
    Public Property UniqueID As String = ""

    ''' <summary>
    ''' Private fields are ignored by XmlSerializer, so these bitmaps are lost in any save and load
    ''' and must be set again after loading.
    ''' </summary>
    Private mVarCalcThermicPicture As Bitmap
    Private mVarCalcOI3Picture As Bitmap
#End Region
#Region "Serialization / Deserialization"
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsLayer))
            End If
            Return sSerializer
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim reader As StreamReader = Nothing
        Dim strm As MemoryStream = Nothing
        Try
            strm = New MemoryStream
            Serializer.Serialize(strm, Me)
            ' Rewinds the stream after writing so that the reader starts at the first byte of the
            ' XML.
            strm.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(strm)
            Return reader.ReadToEnd()
        Finally
            If Not (reader Is Nothing) Then reader.Dispose()
            If Not (strm Is Nothing) Then strm.Dispose()
        End Try
    End Function

    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstructionAddonsLayer, ByRef exception As Exception) As Boolean
        exception = Nothing
        ' Cleared first so the caller never keeps a stale object when parsing fails.
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Discards the exception from the three-argument overload, so callers see only True or False.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTConstructionAddonsLayer) As Boolean
        Dim ex As Exception = Nothing
        Return Deserialize(xml, obj, ex)
    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTConstructionAddonsLayer
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            ' Throws if the text is not XML for this type, and the throw reaches the caller unless
            ' it comes through a wrapper overload.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(reader)), ECTConstructionAddonsLayer)
        Finally
            If Not (reader Is Nothing) Then reader.Dispose()
        End Try
    End Function

    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As Exception) As Boolean
        exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim streamWriter As StreamWriter = Nothing

        Try
            Dim xmlString As String = Serialize()
            Dim fileInfo As FileInfo = New FileInfo(fileName)
            ' CreateText overwrites any existing file of that name, and WriteLine adds a line
            ' break after the XML.
            streamWriter = fileInfo.CreateText()
            streamWriter.WriteLine(xmlString)
            streamWriter.Close()
        Finally
            If Not (streamWriter Is Nothing) Then streamWriter.Dispose()
        End Try
    End Sub

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstructionAddonsLayer, ByRef exception As Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTConstructionAddonsLayer) As Boolean
        Dim ex As Exception = Nothing
        Return LoadFromFile(fileName, obj, ex)
    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTConstructionAddonsLayer
        Dim fileStream As FileStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try
            ' Opens the file read-only and throws if it is missing, so only the wrapper overloads
            ' return False for that case.
            fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            streamReader = New StreamReader(fileStream)
            Dim xmlString As String = streamReader.ReadToEnd()
            streamReader.Close()
            fileStream.Close()
            Return Deserialize(xmlString)
        Finally
            If Not (fileStream Is Nothing) Then fileStream.Dispose()
            If Not (streamReader Is Nothing) Then streamReader.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The copy is shallow: Materials, CutToFallAreas, InhomogeneousSettings and both pictures are
    ''' the same objects in the clone and in the original.
    ''' </summary>
    Public Overridable Function Clone() As ECTConstructionAddonsLayer
        Return MemberwiseClone()
    End Function

#End Region
#Region "eventhandling"
#End Region
#Region "methodes"
    Public Sub AddMaterial(pMaterial As ECTConstructionAddonsLayersMaterial)
        Dim collection As ECTConstructionAddonsLayersMaterial() = Me.Materials
        ' The updated local is written back to Materials after the call, so a new array made by
        ' the helper replaces the old one on the layer.
        Tools.AddToCollection(Of ECTConstructionAddonsLayersMaterial)(collection, pMaterial)
        Me.Materials = collection
    End Sub
    Public Sub AddCutToFallArea(pCutToFallArea As ECTConstructionAddonsLayersCutToFallArea)
        Dim collection As ECTConstructionAddonsLayersCutToFallArea() = Me.CutToFallAreas
        ' Same write-back pattern as AddMaterial, so the property ends up holding the helper's
        ' result.
        Tools.AddToCollection(Of ECTConstructionAddonsLayersCutToFallArea)(collection, pCutToFallArea)
        Me.CutToFallAreas = collection
    End Sub
#End Region
#Region "Pictures"
    ''' <summary>
    ''' XmlIgnore keeps this public Bitmap property out of the XML, since XmlSerializer would
    ''' otherwise try to write every public property.
    ''' </summary>
    <XmlIgnore()> Public Property CalcThermicPicture As Bitmap
        Get
            CalcThermicPicture = mVarCalcThermicPicture
        End Get
        Set(value As Bitmap)
            mVarCalcThermicPicture = value
        End Set
    End Property
    ''' <summary>
    ''' Also excluded from the XML, so a layer loaded from a file has no picture here until one is
    ''' set.
    ''' </summary>
    <XmlIgnore()> Public Property CalcOI3Picture As Bitmap
        Get
            CalcOI3Picture = mVarCalcOI3Picture
        End Get
        Set(value As Bitmap)
            mVarCalcOI3Picture = value
        End Set
    End Property
#End Region
End Class
