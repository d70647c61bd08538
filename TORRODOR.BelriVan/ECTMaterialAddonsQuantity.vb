' Holds the quantity and dimension data for a material add-on and converts it to and from XML with
' XmlSerializer. Serialize writes the object to an XML string, and SaveToFile writes that string
' to disk. LoadFromFile reads a whole file and passes the text to Deserialize. Each operation has
' a throwing form and a Boolean form that catches the exception and hands it back ByRef. Every
' call shares one serializer, which is created the first time one is needed. Thickness and Width
' are nested ECTMaterialMeasurePossibilities objects, so they are written as child elements in the
' same document.
Imports System.IO
Imports System.Xml.Serialization
''' <summary>
''' ComClass exposes the class to COM under the three GUIDs declared below. Serializable applies
''' only to runtime serialization. XmlSerializer needs only the public type, its implicit
''' parameterless constructor and its public read/write properties.
''' </summary>
<System.Serializable(), ComClass(ECTMaterialAddonsQuantity.ClassId, ECTMaterialAddonsQuantity.InterfaceId, ECTMaterialAddonsQuantity.EventsId)> Public Class ECTMaterialAddonsQuantity

    ''' <summary>
    ''' These GUIDs identify the COM class, its interface and its events interface. COM clients that
    ''' registered against them depend on them staying the same.
    ''' </summary>
    Public Const ClassId As String = "7EB282D0-DFA1-471E-9C94-AF52CD4E7752"
    Public Const InterfaceId As String = "0B589901-6F7D-4224-B446-BB22DDA9C9EE"
    Public Const EventsId As String = "A6885373-267D-46D6-949D-6CC3A7F2DC39"

    ''' <summary>
    ''' Each Single field starts at 0. Because none of them has a Specified companion, XmlSerializer
    ''' always writes all of them, so a value of 0 cannot be told apart from a value that was never
    ''' set.
    ''' </summary>
    Private lengthField As Single

    Private unitsPerPalletField As Single

    Private unitWeightField As Single

    Private horizontalJointHeightField As Single

    Private verticalJointWidthField As Single

    ''' <summary>
    ''' Unit and TenderUnit start at the zero value of ENUMMaterialBaseUnit until they are assigned.
    ''' </summary>
    Private unitField As ENUMMaterialBaseUnit

    Private tenderUnitField As ENUMMaterialBaseUnit

    Private binderDiameterField As Single

    Private binderLengthD1Field As Single

    ''' <summary>
    ''' Thickness and Width are references that start as Nothing. XmlSerializer leaves out an
    ''' element whose reference is Nothing, so a round trip through XML keeps them as Nothing.
    ''' </summary>
    Private thicknessField As ECTMaterialMeasurePossibilities

    Private widthField As ECTMaterialMeasurePossibilities

    Public Property Length() As Single
        Get
            Return Me.lengthField
        End Get
        Set(ByVal value As Single)
            Me.lengthField = value
        End Set
    End Property

    Public Property UnitsPerPallet() As Single
        Get
            Return Me.unitsPerPalletField
        End Get
        Set(ByVal value As Single)
            Me.unitsPerPalletField = value
        End Set
    End Property

    Public Property UnitWeight() As Single
        Get
            Return Me.unitWeightField
        End Get
        Set(ByVal value As Single)
            Me.unitWeightField = value
        End Set
    End Property

    Public Property HorizontalJointHeight() As Single
        Get
            Return Me.horizontalJointHeightField
        End Get
        Set(ByVal value As Single)
            Me.horizontalJointHeightField = value
        End Set
    End Property

    Public Property VerticalJointWidth() As Single
        Get
            Return Me.verticalJointWidthField
        End Get
        Set(ByVal value As Single)
            Me.verticalJointWidthField = value
        End Set
    End Property

    Public Property Unit() As ENUMMaterialBaseUnit
        Get
            Return Me.unitField
        End Get
        Set(ByVal value As ENUMMaterialBaseUnit)
            Me.unitField = value
        End Set
    End Property

    Public Property TenderUnit() As ENUMMaterialBaseUnit
        Get
            Return Me.tenderUnitField
        End Get
        Set(ByVal value As ENUMMaterialBaseUnit)
            Me.tenderUnitField = value
        End Set
    End Property

    Public Property BinderDiameter() As Single
        Get
            Return Me.binderDiameterField
        End Get
        Set(ByVal value As Single)
            Me.binderDiameterField = value
        End Set
    End Property

    Public Property BinderLengthD1() As Single
        Get
            Return Me.binderLengthD1Field
        End Get
        Set(ByVal value As Single)
            Me.binderLengthD1Field = value
        End Set
    End Property

    Public Property Thickness() As ECTMaterialMeasurePossibilities
        Get
            Return Me.thicknessField
        End Get
        Set(ByVal value As ECTMaterialMeasurePossibilities)
            Me.thicknessField = value
        End Set
    End Property

    Public Property Width() As ECTMaterialMeasurePossibilities
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As ECTMaterialMeasurePossibilities)
            Me.widthField = value
        End Set
    End Property



#Region " Serialize/Deserialize "

    ''' <summary>
    ''' Internal Serializer to serialize this class
    ''' </summary>
    Private Shared sSerializer As XmlSerializer

    ''' <summary>
    ''' Returns the current serializer and created it if does not exist
    ''' </summary>
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' The serializer is built on the first access and stored in the shared field, so all
            ' instances and all shared methods reuse that one serializer.
            If (sSerializer Is Nothing) Then sSerializer = New XmlSerializer(GetType(ECTMaterialAddonsQuantity))
            Return sSerializer
        End Get
    End Property

    ''' <summary>
    ''' Serialize current object
    ''' </summary>
    Public Overridable Function Serialize() As String

        Dim stream As MemoryStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try
            stream = New MemoryStream
            Serializer.Serialize(stream, Me)
            ' After Serialize, the stream position is at the end of the written data. Without
            ' rewinding to 0, ReadToEnd would return an empty string.
            stream.Seek(0, SeekOrigin.Begin)
            streamReader = New StreamReader(stream)
            Return streamReader.ReadToEnd()
        Finally
            ' Disposing the StreamReader also closes the MemoryStream beneath it, so the second
            ' Dispose has no further effect. It is there for the case where the reader was never
            ' created.
            If (Not streamReader Is Nothing) Then streamReader.Dispose()
            If (Not stream Is Nothing) Then stream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deserialize a xml-string to a object
    ''' </summary>
    ''' <returns>True, if successful, otherwise false</returns>
    Public Shared Function Deserialize(ByVal xml As String, _
                                       ByRef obj As ECTMaterialAddonsQuantity, _
                                       ByRef exception As Exception) As Boolean

        ' Both outputs are reset first. On failure the caller gets obj = Nothing together with the
        ' caught exception, and on success the exception is Nothing.
        exception = Nothing
        obj = Nothing

        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            exception = ex
        End Try

        Return False

    End Function

    Public Shared Function Deserialize(ByVal xml As String, _
                                       ByRef obj As ECTMaterialAddonsQuantity) As Boolean

        ' Passing the literal Nothing to a ByRef parameter makes VB use a temporary variable. Any
        ' exception is therefore discarded, and the caller sees only False.
        Return Deserialize(xml, obj, Nothing)

    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTMaterialAddonsQuantity

        Dim stringReader As StringReader = Nothing

        Try
            stringReader = New StringReader(xml)
            ' By default the XML root element must be named ECTMaterialAddonsQuantity. Text that
            ' is malformed or does not match the type makes Deserialize throw an
            ' InvalidOperationException. A Nothing xml argument makes StringReader throw before
            ' any parsing starts.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stringReader)), ECTMaterialAddonsQuantity)
        Finally
            If (Not stringReader Is Nothing) Then stringReader.Dispose()
        End Try

    End Function

#End Region

#Region " Save and Load to/from file "

    ''' <summary>
    ''' Save the current configuration to the data file
    ''' </summary>
    ''' <returns>True if successful, otherwise false</returns>
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As Exception) As Boolean

        exception = Nothing

        Try
            Call Me.SaveToFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
        End Try

        Return False

    End Function
    ''' <summary>
    ''' Save the current object to the data file
    ''' </summary>
    Public Overridable Sub SaveToFile(ByVal fileName As String)

        Dim streamWriter As StreamWriter = Nothing

        Try
            ' The XML is produced before the file is opened. If serialization throws, streamWriter
            ' is still Nothing and an existing file is left as it was.
            Dim xml As String = Serialize()
            Dim fileInfo As New FileInfo(fileName)
            ' CreateText creates the file, or overwrites it if it exists, and writes UTF-8.
            ' WriteLine adds a line break after the XML. Deserialize accepts that trailing break
            ' when the file is loaded again.
            streamWriter = fileInfo.CreateText()
            streamWriter.WriteLine(xml)
            streamWriter.Close()
        Finally
            If (Not streamWriter Is Nothing) Then streamWriter.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads an item
    ''' </summary>
    ''' <returns>True if successful, otherwise false</returns>
    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                        ByRef obj As ECTMaterialAddonsQuantity, _
                                        ByRef exception As Exception) As Boolean

        exception = Nothing
        obj = Nothing

        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            exception = ex
        End Try

        Return False

    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String, _
                                        ByRef obj As ECTMaterialAddonsQuantity) As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTMaterialAddonsQuantity

        Dim fileStream As FileStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try

            ' FileMode.Open requires the file to exist. A missing file throws
            ' FileNotFoundException, which the three-argument overload turns into False.
            fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            streamReader = New StreamReader(fileStream)
            Dim xml As String = streamReader.ReadToEnd()
            streamReader.Close()
            fileStream.Close()

            ' Both streams are closed before parsing begins, so the file is released even when
            ' Deserialize throws.
            Return Deserialize(xml)

        Finally
            If (Not fileStream Is Nothing) Then fileStream.Dispose()
            If (Not streamReader Is Nothing) Then streamReader.Dispose()
        End Try

    End Function

#End Region


    Public Overridable Function Clone() As ECTMaterialAddonsQuantity
        ' MemberwiseClone makes a shallow copy. The clone shares the same Thickness and Width
        ' objects, so changing clone.Thickness.Min also changes the original's value.
        Return Me.MemberwiseClone()
    End Function

End Class
