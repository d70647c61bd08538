' Holds the list of discrete Single values allowed for a material measurement. It uses the same
' shared-serializer XML round trip as the other material classes: Serialize or SaveToFile on the
' way out, and Deserialize or LoadFromFile on the way in. AddPossibleValue builds the list one
' value at a time and appends only values not already present, so repeated calls keep the list
' free of duplicates. The array is written as a Values element containing one float element per
' entry.
Imports System.IO
Imports System.Xml.Serialization
<System.Serializable(), ComClass(ECTMaterialMeasurePossibilitiesPossibleValues.ClassId, ECTMaterialMeasurePossibilitiesPossibleValues.InterfaceId, ECTMaterialMeasurePossibilitiesPossibleValues.EventsId)> Public Class ECTMaterialMeasurePossibilitiesPossibleValues

    Public Const ClassId As String = "260DA870-394D-41C8-A9F6-AD952022D451"
    Public Const InterfaceId As String = "B8AE349B-8884-4B9D-9725-67E5109AD389"
    Public Const EventsId As String = "C9D585E9-5480-4D42-830E-64244B8A1DBF"

    ''' <summary>
    ''' The array starts as Nothing, which AddPossibleValue treats as an empty list. If the Values
    ''' property is assigned directly, duplicates are not checked.
    ''' </summary>
    Private valuesField() As Single

    Public Property Values() As Single()
        Get
            Return Me.valuesField
        End Get
        Set(ByVal value() As Single)
            Me.valuesField = value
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
            ' The first access creates the serializer, and every later call reuses it.
            If (sSerializer Is Nothing) Then sSerializer = New XmlSerializer(GetType(ECTMaterialMeasurePossibilitiesPossibleValues))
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
            ' Without this rewind, ReadToEnd would start after the written data and return an
            ' empty string.
            stream.Seek(0, SeekOrigin.Begin)
            streamReader = New StreamReader(stream)
            Return streamReader.ReadToEnd()
        Finally
            If (Not streamReader Is Nothing) Then streamReader.Dispose()
            If (Not stream Is Nothing) Then stream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deserialize a xml-string to a object
    ''' </summary>
    ''' <returns>True, if successful, otherwise false</returns>
    Public Shared Function Deserialize(ByVal xml As String, _
                                       ByRef obj As ECTMaterialMeasurePossibilitiesPossibleValues, _
                                       ByRef exception As Exception) As Boolean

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
                                       ByRef obj As ECTMaterialMeasurePossibilitiesPossibleValues) As Boolean

        ' The exception is written into a temporary variable and lost, leaving only True or False
        ' for the caller.
        Return Deserialize(xml, obj, Nothing)

    End Function

    Public Shared Function Deserialize(ByVal xml As String) As ECTMaterialMeasurePossibilitiesPossibleValues

        Dim stringReader As StringReader = Nothing

        Try
            stringReader = New StringReader(xml)
            ' The root element must be named ECTMaterialMeasurePossibilitiesPossibleValues. Text
            ' that does not match raises an InvalidOperationException.
            Return CType(Serializer.Deserialize(System.Xml.XmlReader.Create(stringReader)), ECTMaterialMeasurePossibilitiesPossibleValues)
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
            Dim xml As String = Serialize()
            ' Serialization runs before the file is opened, so a serialization failure does not
            ' truncate an existing file.
            Dim fileInfo As New FileInfo(fileName)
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
                                        ByRef obj As ECTMaterialMeasurePossibilitiesPossibleValues, _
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
                                        ByRef obj As ECTMaterialMeasurePossibilitiesPossibleValues) As Boolean

        Return LoadFromFile(fileName, obj, Nothing)

    End Function

    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTMaterialMeasurePossibilitiesPossibleValues

        Dim fileStream As FileStream = Nothing
        Dim streamReader As StreamReader = Nothing

        Try

            ' A missing file throws here. The Boolean overloads catch that and return False.
            fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            streamReader = New StreamReader(fileStream)
            Dim xml As String = streamReader.ReadToEnd()
            streamReader.Close()
            fileStream.Close()

            Return Deserialize(xml)

        Finally
            If (Not fileStream Is Nothing) Then fileStream.Dispose()
            If (Not streamReader Is Nothing) Then streamReader.Dispose()
        End Try

    End Function

#End Region


    Public Overridable Function Clone() As ECTMaterialMeasurePossibilitiesPossibleValues
        ' The clone shares the same Values array until one side calls AddPossibleValue. ReDim then
        ' assigns that side a new array, and from that point the two lists are separate.
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Appends a value only when no element equal to it already exists, keeping insertion order.
    ''' For example, with Values = {1.5, 2.0}, adding 2.0 finds a match at index 1 and changes
    ''' nothing. Adding 3.0 finds no match, so the array grows to {1.5, 2.0, 3.0}.
    ''' </summary>
    Public Sub AddPossibleValue(ByVal pPossibleValue As Single)

        Dim bAlreadyContained As Boolean = False

        If Me.Values Is Nothing Then
            bAlreadyContained = False
            ' With no array yet, ReDim creates a one-element array and stores it through the
            ' Values property setter.
            ReDim Me.Values(0)
            Me.Values(0) = pPossibleValue
        Else
            ' The check uses exact Single equality. NaN never equals itself, so each NaN passed in
            ' adds a new element. An empty array has UBound -1, so the loop does not run and the
            ' value becomes element 0.
            For i As Integer = 0 To UBound(Me.Values)
                If Me.Values(i) = pPossibleValue Then
                    bAlreadyContained = True
                    Exit For
                End If
            Next
            If bAlreadyContained = False Then
                ' ReDim Preserve builds a new array one element longer, copies the old elements
                ' into it, and assigns it back through the setter. The new value then goes into
                ' the last slot.
                ReDim Preserve Me.Values(UBound(Me.Values) + 1)
                Me.Values(UBound(Me.Values)) = pPossibleValue
            End If
        End If

    End Sub

End Class
