' Holds the geometry data of one unit (room dimensions, temperature, heating flag and area values)
' together with arrays of volumes, generic parameters and thermal bridges, and converts it to and
' from XML text or files. Each of the two COM-visible classes keeps its own lazily built shared
' XmlSerializer. Serialize writes the object through a memory stream into a string, SaveToFile
' writes that string to disk, and LoadFromFile reads a file whole and passes the text to
' Deserialize. The Boolean overloads wrap the throwing versions, returning False and handing back
' the exception instead of raising it. Child items are appended one at a time to arrays that stay
' Nothing until the first add.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' The three constants below supply the COM class, interface and events identifiers. XmlSerializer
''' needs the public parameterless constructor declared further down.
''' </summary>
<Serializable(), ComClass(ECTGeometryUnit.ClassId, ECTGeometryUnit.InterfaceId, ECTGeometryUnit.EventsId)> Public Class ECTGeometryUnit

#Region "COM EventSink"
    Public Const ClassId As String = "124B9FF0-2C57-4042-AFAC-EB0FAE1295C6"
    Public Const InterfaceId As String = "022C70B5-F6D7-40CF-9E66-047C7E6B66B7"
    Public Const EventsId As String = "BFCACBB3-4F28-4D86-95B5-AA21D656AB7E"
#End Region

#Region "Properties"
    Public Property Name() As String
    Public Property UniqueID() As String
    Public Property Type() As ENUMECTGeometryUnitType
    ''' <summary>
    ''' Written as a wrapper element with one unqualified "Item" child per entry; IsNullable False
    ''' means a Nothing entry gets no xsi:nil element.
    ''' </summary>
    <XmlArrayItem("Item", Form:=Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> <XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Property Volumes() As ECTGeometryUnitVolume()
    Public Property Heated() As Boolean
    Public Property Temperature() As Single
    Public Property DepthToGround() As Single
    Public Property RoomLength() As Single
    Public Property RoomWidth() As Single
    Public Property RoomHeight() As Single
    Public Property RoomArea() As Single
    Public Property RoomHeightMiddleAboveGround() As Single
    Public Property BruttoFloorAreaReduction() As Single
    <XmlArrayItem("Item", Form:=Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> <XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Property GenericParameters() As ECTGeometryGenericParameter()
    <XmlArrayItem("Item", Form:=Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> <XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Property ThermalBridges() As ECTThermalBridge()
#End Region

#Region "Methods"

    ''' <summary>
    ''' The serializer also runs this constructor, so a document without Name or UniqueID elements
    ''' yields empty strings rather than Nothing. The three arrays stay Nothing until something is
    ''' added or read in.
    ''' </summary>
    Public Sub New()
        Name = ""
        UniqueID = ""
    End Sub

#Region "Serialization"
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Built on first access and then reused by every later Serialize and Deserialize call of this
    ''' class.
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTGeometryUnit))
            End If
            Return sSerializer
        End Get
    End Property


    Public Overridable Function Serialize() As String
        Dim sr As StreamReader = Nothing
        Dim ms As MemoryStream = Nothing
        Try
            ms = New MemoryStream()
            Serializer.Serialize(ms, Me)

            ' Serializing leaves the stream position at the end; without rewinding, ReadToEnd
            ' would return an empty string.
            ms.Seek(0, SeekOrigin.Begin)
            sr = New StreamReader(ms)
            Return sr.ReadToEnd()
        Finally
            If sr IsNot Nothing Then sr.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' obj and exception are cleared first, so on failure the caller sees obj as Nothing and the
    ''' caught exception, and on success sees exception as Nothing.
    ''' </summary>
    Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryUnit, ByRef exception As Exception) As Boolean
        exception = Nothing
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
    ''' Passes Nothing in the exception slot, so error details are dropped and only the False result
    ''' reports a failure.
    ''' </summary>
    Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryUnit) As Boolean
        Return Deserialize(xml, obj, Nothing)
    End Function

    ''' <summary>
    ''' Throws if the text is not well-formed XML or its root element does not match what the
    ''' serializer maps to ECTGeometryUnit.
    ''' </summary>
    Shared Function Deserialize(ByVal xml As String) As ECTGeometryUnit
        Dim sr As StringReader = Nothing
        Try
            sr = New StringReader(xml)
            Return DirectCast(Serializer.Deserialize(System.Xml.XmlReader.Create(sr)), ECTGeometryUnit)
        Finally
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function
#End Region

#Region "Serialization/File"
    ''' <summary>
    ''' Catches anything SaveToFile throws, including path and access errors, and reports it through
    ''' the ByRef argument.
    ''' </summary>
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef Exception As System.Exception) As Boolean
        Exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As System.Exception
            Exception = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' CreateText creates the file or overwrites an existing one and writes UTF-8. WriteLine adds a
    ''' line break after the XML text.
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim objFile As StreamWriter = Nothing
        Try
            Dim strXML As String = Me.Serialize()
            Dim f As FileInfo = New FileInfo(fileName)
            objFile = f.CreateText
            objFile.WriteLine(strXML)
            objFile.Close()
        Finally
            ' Covers a failure during WriteLine. If Serialize throws, objFile is still Nothing and
            ' nothing is disposed.
            If objFile IsNot Nothing Then objFile.Dispose()
        End Try
    End Sub

    Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryUnit, ByRef exception As Exception) As Boolean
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
    Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryUnit) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function

    Shared Function LoadFromFile(ByVal fileName As String) As ECTGeometryUnit
        Dim file As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            ' FileMode.Open requires the file to exist; otherwise the exception propagates and is
            ' caught only by the Boolean overloads.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(file)
            Dim s As String = sr.ReadToEnd
            sr.Close()
            file.Close()

            ' Both streams are closed before parsing starts, so a parse error does not keep the
            ' file open.
            Return Deserialize(s)
        Finally
            If file IsNot Nothing Then file.Dispose()
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The copy is shallow: both objects share the same Volumes, GenericParameters and
    ''' ThermalBridges arrays, so replacing an element in one shows in the other. AddVolume and
    ''' AddThermalBridge assign a new array to the object they are called on, which detaches that
    ''' object from the shared array.
    ''' </summary>
    Public Overridable Function Clone() As ECTGeometryUnit
        Return DirectCast(MemberwiseClone(), ECTGeometryUnit)
    End Function

    ''' <summary>
    ''' Grows Volumes by one and stores the item last. For example, with Volumes Nothing, ReDim
    ''' newecgp(0) makes a one-slot array and the item lands at index 0. With three entries (UBound
    ''' 2), it grows to four and the item lands at index 3.
    ''' </summary>
    Public Sub AddVolume(ByVal pECTGeometryUnitVolume As ECTGeometryUnitVolume)

        Dim newecgp() As ECTGeometryUnitVolume
        If Me.Volumes Is Nothing Then
            ReDim newecgp(0)
            Me.Volumes = newecgp
        Else
            newecgp = Me.Volumes
            ' ReDim Preserve allocates a new array and copies the old entries. Assigning it back
            ' to Volumes is what makes the property hold the grown array.
            ReDim Preserve newecgp(UBound(Me.Volumes) + 1)
            Me.Volumes = newecgp
        End If
        Me.Volumes(UBound(Me.Volumes)) = pECTGeometryUnitVolume
    End Sub
    ''' <summary>
    ''' Growing GenericParameters is left to BelriVanM.AddGenericParameterGeneric, which receives
    ''' the property and the new item.
    ''' </summary>
    Public Sub AddGenericParameter(ByVal pECTGenericGeometryParameter As ECTGeometryGenericParameter)
        BelriVanM.AddGenericParameterGeneric(Me.GenericParameters, pECTGenericGeometryParameter)

    End Sub
    ''' <summary>
    ''' Same pattern as AddVolume: starts a one-slot array when ThermalBridges is Nothing, otherwise
    ''' extends it by one slot and puts the item in the last slot.
    ''' </summary>
    Public Sub AddThermalBridge(ByVal pECTThermalBridge As ECTThermalBridge)

        Dim newtb() As ECTThermalBridge
        If Me.ThermalBridges Is Nothing Then
            ReDim newtb(0)
            Me.ThermalBridges = newtb
        Else
            newtb = Me.ThermalBridges
            ReDim Preserve newtb(UBound(Me.ThermalBridges) + 1)
            Me.ThermalBridges = newtb
        End If
        Me.ThermalBridges(UBound(Me.ThermalBridges)) = pECTThermalBridge
    End Sub
#End Region
    Public Const ECTGEOMETRYUNIT_AUSSEN_UNIQUEID As String = "ECTGEOMETRYUNIT_AUSSEN_UNIQUEID"
    Private mVarBruttoFloorAreaRelevant As Single

#Region "Not Stored Properties"
    ''' <summary>
    ''' XmlIgnore keeps this value out of the XML. After Deserialize or LoadFromFile it is 0,
    ''' whereas Clone copies it along with the other fields.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property BruttoFloorAreaRelevant() As Single
        Get
            Return mVarBruttoFloorAreaRelevant
        End Get
        Set(ByVal value As Single)
            mVarBruttoFloorAreaRelevant = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' One volume of a geometry unit. It follows the same XML, file and clone pattern as
''' ECTGeometryUnit but uses its own serializer and its own COM identifiers.
''' </summary>
<Serializable(), ComClass(ECTGeometryUnitVolume.ClassId, ECTGeometryUnitVolume.InterfaceId, ECTGeometryUnitVolume.EventsId)> Public Class ECTGeometryUnitVolume

    Public Const ClassId As String = "1D6665F6-6C15-4C5A-B089-35284C445895"
    Public Const InterfaceId As String = "6A18994A-78A9-4C01-AC06-26311AC1127C"
    Public Const EventsId As String = "B84C264D-5449-43A4-BF18-AF015B115E5D"

#Region "Public Properties"
    Public Property Name() As String
    Public Property Type() As ENUMECTGeometryVolumeType
    Public Property Sign() As Integer
    Public Property Parameters() As String
    Public Property Volume() As Single
    ''' <summary>
    ''' Same XML layout as the unit's GenericParameters: a wrapper element with unqualified "Item"
    ''' children and no nil entries.
    ''' </summary>
    <XmlArrayItem("Item", Form:=Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> <XmlArray(Form:=Schema.XmlSchemaForm.Unqualified)> _
    Public Property GenericParameters() As ECTGeometryGenericParameter()

    ''' <summary>
    ''' Name and Parameters start as empty strings. GenericParameters stays Nothing until a
    ''' parameter is added or read.
    ''' </summary>
    Public Sub New()
        Name = ""
        Parameters = ""
    End Sub
#End Region

#Region "Serialization"
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Separate from the unit's serializer because it is built for ECTGeometryUnitVolume as the
    ''' root type.
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTGeometryUnitVolume))
            End If
            Return sSerializer
        End Get
    End Property

    Public Overridable Function Serialize() As String
        Dim sr As StreamReader = Nothing
        Dim ms As MemoryStream = Nothing
        Try
            ms = New MemoryStream()
            Serializer.Serialize(ms, Me)

            ' Rewind needed for the same reason as in the unit's Serialize, or the returned string
            ' would be empty.
            ms.Seek(0, SeekOrigin.Begin)
            sr = New StreamReader(ms)
            Return sr.ReadToEnd()
        Finally
            If sr IsNot Nothing Then sr.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Clears both outputs first, then reports success as True or passes the caught exception out
    ''' with False.
    ''' </summary>
    Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryUnitVolume, ByRef exception As Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        End Try
    End Function

    Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryUnitVolume) As Boolean
        Return Deserialize(xml, obj, Nothing)
    End Function

    ''' <summary>
    ''' A document whose root is a whole geometry unit does not match this serializer and throws
    ''' here.
    ''' </summary>
    Shared Function Deserialize(ByVal xml As String) As ECTGeometryUnitVolume
        Dim sr As StringReader = Nothing
        Try
            sr = New StringReader(xml)
            Return DirectCast(Serializer.Deserialize(System.Xml.XmlReader.Create(sr)), ECTGeometryUnitVolume)
        Finally
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function
#End Region

#Region "Serialization/File"
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef Exception As System.Exception) As Boolean
        Exception = Nothing
        Try
            SaveToFile(fileName)
            Return True
        Catch ex As System.Exception
            Exception = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Overwrites any existing file with the UTF-8 XML text followed by a line break.
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim objFile As StreamWriter = Nothing
        Try
            Dim strXML As String = Me.Serialize()
            Dim f As FileInfo = New FileInfo(fileName)
            objFile = f.CreateText
            objFile.WriteLine(strXML)
            objFile.Close()
        Finally
            If objFile IsNot Nothing Then objFile.Dispose()
        End Try
    End Sub

    Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryUnitVolume, ByRef exception As Exception) As Boolean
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
    Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryUnitVolume) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function

    ''' <summary>
    ''' Reads the whole file into memory and closes it before handing the text to Deserialize.
    ''' </summary>
    Shared Function LoadFromFile(ByVal fileName As String) As ECTGeometryUnitVolume
        Dim file As FileStream = Nothing
        Dim sr As StreamReader = Nothing
        Try
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            sr = New StreamReader(file)
            Dim s As String = sr.ReadToEnd
            sr.Close()
            file.Close()

            Return Deserialize(s)
        Finally
            If file IsNot Nothing Then file.Dispose()
            If sr IsNot Nothing Then sr.Dispose()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Shallow copy: the clone shares the GenericParameters array with the original.
    ''' </summary>
    Public Overridable Function Clone() As ECTGeometryUnitVolume
        Return DirectCast(MemberwiseClone(), ECTGeometryUnitVolume)
    End Function

    ''' <summary>
    ''' Uses the same shared helper as the unit's AddGenericParameter, applied to this volume's own
    ''' array.
    ''' </summary>
    Public Sub AddGenericParameter(ByVal pECTGenericGeometryParameter As ECTGeometryGenericParameter)
        BelriVanM.AddGenericParameterGeneric(Me.GenericParameters, pECTGenericGeometryParameter)
    End Sub

End Class
