' Describes one thermal bridge as a flat record of strings, two Single numbers and two enumeration
' values, and converts it to and from XML with XmlSerializer, in memory or through a text file.
' Serialize and the one-argument Deserialize do the XML work, while SaveToFile and LoadFromFile
' only move that text to and from disk. Every throwing method has a Boolean overload that catches
' any exception and returns it by reference. A single shared XmlSerializer, built on first use,
' serves every instance, and Clone gives a shallow copy.
Imports System
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices


<Serializable(), _
ComClass("0259A6EE-2800-4310-BCE2-F5DC2FD4B41B", "A5FC06B8-1B14-4DF0-B614-02F77FFD1091","790A64A5-F0FD-4D6F-9FE1-D9AFCEB2F76F")> _
Public Class ECTThermalBridge

    ''' <summary>
    ''' The string fields start empty rather than Nothing, so they always appear in the XML; the
    ''' Single and enum fields start at zero.
    ''' </summary>
    Private uniqueIDField As String = ""
    Private nameField As String = ""
    ''' <summary>
    ''' Conductance and Length are plain Singles with no range check; XmlSerializer writes them in
    ''' invariant culture, so a value such as 0.25 is stored as "0.25" whatever the machine's
    ''' locale.
    ''' </summary>
    Private conductanceField As Single
    Private lengthField As Single
    Private uniqueIDNeighbourField As String = ""
    Private conditionField As String = ""
    Private typeField As ENUMThermalBridgeType
    Private generationTypeField As ENUMThermalBridgeGenerationType

    Public Property UniqueID() As String
        Get
            Return Me.uniqueIDField
        End Get
        Set(ByVal value As String)
            Me.uniqueIDField = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property Conductance() As Single
        Get
            Return Me.conductanceField
        End Get
        Set(ByVal value As Single)
            Me.conductanceField = value
        End Set
    End Property

    Public Property Length() As Single
        Get
            Return Me.lengthField
        End Get
        Set(ByVal value As Single)
            Me.lengthField = value
        End Set
    End Property

    Public Property UniqueIDNeighbour() As String
        Get
            Return Me.uniqueIDNeighbourField
        End Get
        Set(ByVal value As String)
            Me.uniqueIDNeighbourField = value
        End Set
    End Property

    Public Property Condition() As String
        Get
            Return Me.conditionField
        End Get
        Set(ByVal value As String)
            Me.conditionField = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized by the enum member's name, so XML whose text does not match a member of
    ''' ENUMThermalBridgeType makes Deserialize throw.
    ''' </summary>
    Public Property Type() As ENUMThermalBridgeType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As ENUMThermalBridgeType)
            Me.typeField = value
        End Set
    End Property

    Public Property GenerationType() As ENUMThermalBridgeGenerationType
        Get
            Return Me.generationTypeField
        End Get
        Set(ByVal value As ENUMThermalBridgeGenerationType)
            Me.generationTypeField = value
        End Set
    End Property

    Private Shared sSerializer As XmlSerializer
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' Constructing an XmlSerializer generates code for the type, so it is done once here
            ' and reused by every later Serialize and Deserialize call.
            If sSerializer Is Nothing Then
                sSerializer = New XmlSerializer(GetType(ECTThermalBridge))
            End If
            Return sSerializer
        End Get
    End Property

    Public Const ClassId As String = "0259A6EE-2800-4310-BCE2-F5DC2FD4B41B"
    Public Const InterfaceId As String = "A5FC06B8-1B14-4DF0-B614-02F77FFD1091"
    Public Const EventsId As String = "790A64A5-F0FD-4D6F-9FE1-D9AFCEB2F76F"

#Region "Serializing and Deserializing"

    Public Overridable Function Serialize() As String
        Dim memstream As MemoryStream = Nothing
        Dim reader As StreamReader = Nothing
        Try
            memstream = New MemoryStream()
            Serializer.Serialize(memstream, Me)
            ' Rewinding is needed because serialization leaves the stream at its end; StreamReader
            ' then detects the encoding that XmlSerializer wrote.
            memstream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(memstream)

            Return reader.ReadToEnd()
        Finally
            If Not reader Is Nothing Then
                reader.Dispose()
            End If

            If Not memstream Is Nothing Then
                memstream.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Clears obj before trying, so a caller that gets False also finds obj set to Nothing and the
    ''' cause in exception.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTThermalBridge, ByRef [exception] As Exception) As Boolean
        [exception] = Nothing
        obj = Nothing

        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As Exception
            [exception] = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Convenience form for callers that need only the Boolean result; the exception is dropped.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTThermalBridge) As Boolean
        Dim [exception] As Exception = Nothing

        Return Deserialize(xml, obj, [exception])
    End Function
    Public Shared Function Deserialize(ByVal xml As String) As ECTThermalBridge
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            Return DirectCast(Serializer.Deserialize(XmlReader.Create(reader)), ECTThermalBridge)
        Finally
            If Not reader Is Nothing Then
                reader.Dispose()
            End If
        End Try
    End Function

#End Region

#Region "Loading from File / Saving to File"

    ''' <summary>
    ''' Wraps SaveToFile so write failures, such as a missing folder or denied access, come back as
    ''' False plus the exception instead of propagating.
    ''' </summary>
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef [exception] As Exception) As Boolean
        [exception] = Nothing

        Try
            SaveToFile(fileName)
            Return True
        Catch ex As Exception
            [exception] = ex
            Return False
        End Try
    End Function
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            Dim xml As String = Serialize()

            Dim file As New FileInfo(fileName)
            ' CreateText truncates any existing file, and WriteLine puts a line break after the
            ' XML.
            writer = file.CreateText()
            writer.WriteLine(xml)
            writer.Close()
        Finally
            If Not writer Is Nothing Then
                writer.Dispose()
            End If
        End Try
    End Sub
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTThermalBridge, ByRef [exception] As Exception) As Boolean
        [exception] = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As Exception
            [exception] = ex
            Return False
        End Try
    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTThermalBridge) As Boolean
        Dim [exception] As Exception = Nothing
        Return LoadFromFile(fileName, obj, [exception])
    End Function
    ''' <summary>
    ''' FileMode.Open throws if the file does not exist; the whole content is read before parsing,
    ''' so the text passed on is exactly what SaveToFile wrote, trailing line break included.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTThermalBridge
        Dim file As FileStream = Nothing
        Dim reader As StreamReader = Nothing
        Try
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(file)
            Dim result As String = reader.ReadToEnd()
            reader.Close()
            file.Close()
            Return Deserialize(result)
        Finally
            If Not file Is Nothing Then
                file.Dispose()
            End If
            If Not reader Is Nothing Then
                reader.Dispose()
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The copy shares nothing mutable: strings are immutable and the other fields are value types,
    ''' so the shallow MemberwiseClone acts as a full copy.
    ''' </summary>
    Public Overridable Function Clone() As ECTThermalBridge
        Return DirectCast(Me.MemberwiseClone(), ECTThermalBridge)
    End Function


End Class
