''' <summary>
''' Holds one area's persistent data (identifier strings, gross-area shapes, window and door
''' openings, generic parameters, measurements, requirement flags and a picture) as properties that
''' XmlSerializer reads and writes. One shared serializer, built on first use, backs Serialize and
''' Deserialize. The file methods are layered on those two. Each Boolean-returning overload wraps a
''' throwing one and hands back the exception instead. The Add methods grow the arrays one slot at a
''' time. The XmlIgnore properties are runtime state: they are never written and come back at their
''' defaults after loading.
''' </summary>
<System.Serializable(), ComClass(ECTGeometryArea.ClassId, ECTGeometryArea.InterfaceId, ECTGeometryArea.EventsId)> _
Public Class ECTGeometryArea

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "C477576D-FBE7-4B1A-9CBD-5B2502F26F25"
    Public Const InterfaceId As String = "10E042AA-F4D4-44FC-9E6C-94E8F2C94BBA"
    Public Const EventsId As String = "1EAE0323-55D9-4A58-ACA7-8F9D456CF615"
#End Region

#Region "Attributes"
    ''' <summary>
    ''' String fields start as empty strings, so XmlSerializer writes them as empty elements rather
    ''' than leaving them out, and an element missing from the XML reads back as "" instead of
    ''' Nothing.
    ''' </summary>
    Private nameField As String = ""
    Private uniqueIDField As String = ""
    Private eCTConstructionUniqueIDField As String = ""
    Private eCTGeometryUnit1UniqueIDField As String = ""
    Private eCTGeometryUnit2UniqueIDField As String = ""
    ''' <summary>
    ''' These arrays stay Nothing until a setter or an Add method fills them; the Add methods treat
    ''' Nothing as an empty array.
    ''' </summary>
    Private bruttoAreaField() As ECTGeometryShape
    Private windowsDoorsField() As ECTGeometryAreaWindowDoor
    ''' <summary>
    ''' Single, Integer and Boolean fields default to 0 and False, which is what any element absent
    ''' from the XML reads back as.
    ''' </summary>
    Private perimeterToGroundField As Single
    Private orientationField As Single
    Private pitchField As Single
    Private boundingDim1Field As Single
    Private boundingDim2Field As Single
    Private genericParametersField() As ECTGeometryGenericParameter
    Private shapePictureField() As Byte
    Private neighbourUnitNameField As String = ""
    Private includedInBGFField As Boolean
    Private u_AnforderungField As Single
    Private u_erfuelltField As Boolean
    Private u_Anforderung_TypField As Integer
    Private isPartOfHeatedHullField As Boolean

    Public Property Name() As String
        Get
            Return nameField
        End Get
        Set(ByVal value As String)
            nameField = value
        End Set
    End Property

    Public Property UniqueID() As String
        Get
            Return uniqueIDField
        End Get
        Set(ByVal value As String)
            uniqueIDField = value
        End Set
    End Property

    Public Property ECTConstructionUniqueID() As String
        Get
            Return eCTConstructionUniqueIDField
        End Get
        Set(ByVal value As String)
            eCTConstructionUniqueIDField = value
        End Set
    End Property

    Public Property ECTGeometryUnit1UniqueID() As String
        Get
            Return eCTGeometryUnit1UniqueIDField
        End Get
        Set(ByVal value As String)
            eCTGeometryUnit1UniqueIDField = value
        End Set
    End Property

    Public Property ECTGeometryUnit2UniqueID() As String
        Get
            Return eCTGeometryUnit2UniqueIDField
        End Get
        Set(ByVal value As String)
            eCTGeometryUnit2UniqueIDField = value
        End Set
    End Property

    ''' <summary>
    ''' Each array entry is written as an unqualified "Item" child of the array element; with
    ''' IsNullable False a Nothing entry gets no element at all, so it does not survive a round
    ''' trip.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItem("Item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False), _
     System.Xml.Serialization.XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BruttoArea() As ECTGeometryShape()
        Get
            Return bruttoAreaField
        End Get
        Set(ByVal value As ECTGeometryShape())
            bruttoAreaField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItem("Item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False), _
    System.Xml.Serialization.XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property WindowsDoors() As ECTGeometryAreaWindowDoor()
        Get
            Return windowsDoorsField
        End Get
        Set(ByVal value As ECTGeometryAreaWindowDoor())
            windowsDoorsField = value
        End Set
    End Property

    Public Property PerimeterToGround() As Single
        Get
            Return perimeterToGroundField
        End Get
        Set(ByVal value As Single)
            perimeterToGroundField = value
        End Set
    End Property

    Public Property Orientation() As Single
        Get
            Return orientationField
        End Get
        Set(ByVal value As Single)
            orientationField = value
        End Set
    End Property

    'in degree as given in EnOB!
    Public Property Pitch() As Single
        Get
            Return pitchField
        End Get
        Set(ByVal value As Single)
            pitchField = value
        End Set
    End Property

    Public Property BoundingDim1() As Single
        Get
            Return boundingDim1Field
        End Get
        Set(ByVal value As Single)
            boundingDim1Field = value
        End Set
    End Property

    Public Property BoundingDim2() As Single
        Get
            Return boundingDim2Field
        End Get
        Set(ByVal value As Single)
            boundingDim2Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItem("Item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False), _
    System.Xml.Serialization.XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property GenericParameters() As ECTGeometryGenericParameter()
        Get
            Return genericParametersField
        End Get
        Set(ByVal value As ECTGeometryGenericParameter())
            genericParametersField = value
        End Set
    End Property

    'Byte array to hold the shape's picture
    Public Property ShapePicture() As Byte()
        Get
            ' XmlSerializer stores this byte array as base64 text inside the XML.
            Return shapePictureField
        End Get
        Set(ByVal value As Byte())
            shapePictureField = value
        End Set
    End Property

    'Name of Neighbour (unit) of which area overlaps
    Public Property NeighbourUnitName() As String
        Get
            Return neighbourUnitNameField
        End Get
        Set(ByVal value As String)
            neighbourUnitNameField = value
        End Set
    End Property

    Public Property IncludedInBGF() As Boolean
        Get
            Return includedInBGFField
        End Get
        Set(ByVal value As Boolean)
            includedInBGFField = value
        End Set
    End Property

    'Anforderungswert gemäß Norm in Abhängigheit der Temperaturzone
    Public Property U_Anforderung() As Single
        Get
            Return u_AnforderungField
        End Get
        Set(ByVal value As Single)
            u_AnforderungField = value
        End Set
    End Property

    'Erfüllt dieser Bauteil die Anforderungen?
    Public Property U_erfuellt() As Boolean
        Get
            Return u_erfuelltField
        End Get
        Set(ByVal value As Boolean)
            u_erfuelltField = value
        End Set
    End Property

    'Typ der U-Anforderung 0=KfW55_WSchV1995 oder 1=KfW55_EnEV2010 oder 2=KfW40_EnEV2010
    Public Property U_Anforderung_Typ() As Integer
        Get
            Return u_Anforderung_TypField
        End Get
        Set(ByVal value As Integer)
            u_Anforderung_TypField = value
        End Set
    End Property

    'for elevators, shafts etc.
    Public Property IsPartOfHeatedHull() As Boolean
        Get
            Return isPartOfHeatedHullField
        End Get
        Set(ByVal value As Boolean)
            isPartOfHeatedHullField = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The XmlSerializer for this type is built on first use and cached in sSerializer, because
    ''' building one generates serialization code and is costly; every instance and every shared
    ''' method here reuses it.
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As System.Xml.Serialization.XmlSerializer
        Get
            If sSerializer Is Nothing Then
                sSerializer = New System.Xml.Serialization.XmlSerializer(GetType(ECTGeometryArea))
            End If
            Return sSerializer
        End Get
    End Property
    Private Shared sSerializer As System.Xml.Serialization.XmlSerializer

    ''' <summary>
    ''' Method to convert the current object to xml
    ''' </summary>
    ''' <returns>xml string</returns>
    ''' <remarks></remarks>
    Public Overridable Function Serialize() As String

        Dim stream As System.IO.StreamReader = Nothing
        Dim ms As System.IO.MemoryStream = Nothing
        Dim outString As String

        ms = Nothing
        Try
            ms = New System.IO.MemoryStream
            ' Writes the whole object graph, including the nested shapes, openings, parameters and
            ' picture, but none of the XmlIgnore properties.
            Serializer.Serialize(ms, Me)
            ' After writing, the position is at the end of the stream; without rewinding,
            ' ReadToEnd would return an empty string.
            ms.Seek(0, System.IO.SeekOrigin.Begin)
            stream = New System.IO.StreamReader(ms)
            outString = stream.ReadToEnd()
        Finally
            If (Not stream Is Nothing) Then
                ' Disposing the reader also disposes ms; ms is still disposed on its own for the
                ' case where the reader was never created, e.g. when Serializer.Serialize throws.
                stream.Dispose()
            End If

            If (Not ms Is Nothing) Then
                ms.Dispose()
            End If
        End Try

        Return outString

    End Function

    ''' <summary>
    ''' Function to reconstruct an object from xml string
    ''' </summary>
    ''' <param name="xml"></param>
    ''' <returns>Success?</returns>
    ''' <remarks></remarks>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryArea, ByRef exception As Exception) As Boolean

        ' Both ByRef results are cleared first, so on failure obj is Nothing and exception holds
        ' the cause, and on success exception stays Nothing.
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
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTGeometryArea) As Boolean

        ' Passes Nothing for the ByRef exception, so any error is reported only by the False
        ' result.
        Return Deserialize(xml, obj, Nothing)

    End Function
    Public Shared Function Deserialize(ByVal xml As String) As ECTGeometryArea

        Dim stream As System.IO.StringReader = Nothing
        Dim outObj As ECTGeometryArea

        Try
            stream = New System.IO.StringReader(xml)
            ' A Nothing xml makes StringReader throw, and XML that cannot be parsed or whose root
            ' element does not match this type makes Deserialize throw InvalidOperationException;
            ' both reach the caller, or the Boolean overloads.
            outObj = CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stream)), ECTGeometryArea)
        Finally
            If (Not stream Is Nothing) Then
                stream.Dispose()
            End If
        End Try

        Return outObj
    End Function
    ''' <summary>
    ''' Method to save the object persistently as xml file
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns>Success?</returns>
    ''' <remarks></remarks>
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

        Dim streamWriter As System.IO.StreamWriter = Nothing

        Try
            ' Serializing before the file is opened means a serialization error throws before
            ' CreateText runs, leaving an existing file untouched.
            Dim xml As String = Serialize()
            Dim file As System.IO.FileInfo = New System.IO.FileInfo(fileName)
            ' CreateText creates the file or truncates an existing one, and writes UTF-8.
            streamWriter = file.CreateText()
            ' WriteLine adds a line terminator after the XML; LoadFromFile hands it to the parser
            ' along with the rest, and trailing whitespace after the root element is valid XML.
            streamWriter.WriteLine(xml)
            streamWriter.Close()
        Finally
            ' Dispose here matters only when WriteLine throws before Close is reached.
            If Not streamWriter Is Nothing Then streamWriter.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Function to load an object from xml file
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="obj"></param>
    ''' <returns>Success?</returns>
    ''' <remarks></remarks>
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryArea, ByRef exception As Exception) As Boolean

        ' Same contract as the Deserialize wrapper; the exception may come from opening, reading
        ' or parsing the file.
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
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTGeometryArea) As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTGeometryArea

        Dim fs As System.IO.FileStream = Nothing
        Dim outObj As ECTGeometryArea
        Dim sr As System.IO.StreamReader = Nothing

        Try
            ' FileMode.Open throws if the file does not exist; read access alone lets a read-only
            ' file be loaded.
            fs = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            sr = New System.IO.StreamReader(fs)
            Dim xml As String = sr.ReadToEnd()
            ' Both streams are closed before parsing, so the file is not held open while the XML
            ' is deserialized; the Finally disposals matter only when opening or reading throws.
            sr.Close()
            fs.Close()
            outObj = Deserialize(xml)
        Finally
            If (Not fs Is Nothing) Then
                fs.Dispose()
            End If
            If (Not sr Is Nothing) Then
                sr.Dispose()
            End If
        End Try

        Return outObj
    End Function

    ''' <summary>
    ''' Method for cloning the current object
    ''' </summary>
    ''' <returns>Cloned object</returns>
    ''' <remarks></remarks>
    Public Overridable Function Clone() As ECTGeometryArea
        ' MemberwiseClone is shallow: the clone shares the BruttoArea, WindowsDoors and
        ' GenericParameters arrays, the picture bytes and the Construction object with the
        ' original. A change to a shared element shows through both objects. Growing an array with
        ' an Add method gives that object a new array, after which the two no longer share it.
        Return CType(Me.MemberwiseClone(), ECTGeometryArea)
    End Function

#End Region

#Region "Non persistent attributes"
    Dim mVarConstruction As ECTConstruction
    ''' <summary>
    ''' XmlIgnore keeps these three properties out of the XML. After Deserialize or LoadFromFile,
    ''' Construction is Nothing and both flags are False until the caller sets them, while Clone
    ''' does copy them.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Construction() As ECTConstruction
        Get
            Construction = mVarConstruction
        End Get
        Set(ByVal value As ECTConstruction)
            mVarConstruction = value
        End Set
    End Property
    ' property to control flag for printing the area construction of the unit
    Dim mVarPrintConstruction As Boolean
    <System.Xml.Serialization.XmlIgnore()> Public Property PrintConstruction() As Boolean
        Get
            PrintConstruction = mVarPrintConstruction
        End Get
        Set(ByVal value As Boolean)
            mVarPrintConstruction = value
        End Set
    End Property
    ''' <summary>
    ''' Changed only through its setter; AddWindowDoor leaves it as it is, so its value depends on
    ''' callers setting it.
    ''' </summary>
    Dim mVarWindowDoorsExist As Boolean = False    'is true if at least one window door object exists
    <System.Xml.Serialization.XmlIgnore()> Public Property WindowDoorsExist() As Boolean
        Get
            WindowDoorsExist = mVarWindowDoorsExist
        End Get
        Set(ByVal value As Boolean)
            mVarWindowDoorsExist = value
        End Set
    End Property
#End Region

#Region "Methods for adding objects"
    Public Sub AddBruttoArea(ByVal pECTGeometryShape As ECTGeometryShape)
        ' Each call reallocates the array one slot larger and copies the existing entries. For
        ' example, from Nothing, ReDim (0) gives one slot at index 0; with two entries UBound is
        ' 1, so ReDim Preserve (2) gives three slots and the new shape lands at index 2.
        If BruttoArea Is Nothing Then
            ReDim BruttoArea(0)
        Else
            ReDim Preserve BruttoArea(UBound(BruttoArea) + 1)
        End If
        ' A Nothing argument is stored as is, so the array can hold Nothing entries, which the XML
        ' output then omits.
        BruttoArea(UBound(BruttoArea)) = pECTGeometryShape
    End Sub

    Public Sub AddWindowDoor(ByVal pECTGeometryAreaWindowDoor As ECTGeometryAreaWindowDoor)

        If WindowsDoors Is Nothing Then
            ' Same grow-by-one scheme as AddBruttoArea.
            ReDim WindowsDoors(0)
        Else
            ReDim Preserve WindowsDoors(UBound(WindowsDoors) + 1)
        End If
        WindowsDoors(UBound(WindowsDoors)) = pECTGeometryAreaWindowDoor

    End Sub

    Public Sub AddGenericParameter(ByVal pECTGenericGeometryParameter As ECTGeometryGenericParameter)
        ' Passes the GenericParameters property itself; the array handling is left to
        ' AddGenericParameterGeneric.
        AddGenericParameterGeneric(GenericParameters, pECTGenericGeometryParameter)
    End Sub
#End Region

#Region "Methods for setting object related objects"
    ''' <summary>
    ''' Method to set a shape's picture (image)
    ''' </summary>
    ''' <param name="pPicture"></param>
    ''' <remarks></remarks>
    Public Sub SetShapePicture(ByRef pPicture As Byte())
        ' The array reference is stored, not copied, so later changes to the caller's array show
        ' up in ShapePicture; ByRef changes nothing here, since the parameter is only read.
        ShapePicture = pPicture
    End Sub
#End Region

End Class
