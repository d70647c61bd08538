' Represents one material record with identifying and date fields plus a nested ECTMaterialAddons
' graph, and converts it to and from XML text and files through a shared XmlSerializer. The file
' helpers build on Serialize and Deserialize. Each throwing method has Boolean overloads that
' catch the exception and hand it back through a ByRef argument. The constructor builds the addon
' sub-objects that AddThicknessPossibleValue and AddWidthPossibleValue reach into, while Types and
' Properties start as Nothing and grow one slot at a time through AddMaterialType and AddProperty.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

<Serializable(), _
ComClass(ECTMaterial.ClassId, ECTMaterial.InterfaceId, ECTMaterial.EventsId)> _
Public Class ECTMaterial

    Public Property Name As String = ""
    Public Property UniqueID As String = ""
    Public Property MaterialGroupUniqueID As String = ""
    Public Property DateCreated As Date
    Public Property DateChanged As Date
    Public Property ManufactorersID As String = ""
    Public Property Addons As ECTMaterialAddons
    Public Property ManufactorerName As String = "" ' muss in der Datenbank per call ID ermittelt werden

    ''' <summary>
    ''' These fixed GUIDs give the class its COM identity through ComClass, so COM clients
    ''' registered against them stop binding if they change.
    ''' </summary>
    Public Const ClassId As String = "57472775-5437-4FED-846A-42EEF9193AC5"
    Public Const InterfaceId As String = "0A46148D-D344-48EE-A5F6-7E7E08C3A421"
    Public Const EventsId As String = "9B3C7E09-3F5F-4603-AFE1-BD868030372A"

#Region "Serializable ..."
    Private Shared sSerializer As XmlSerializer
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' Created on first use and then reused by every call on any instance.
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTMaterial))
            Return sSerializer
        End Get
    End Property
    Public Overridable Function Serialize() As String
        Dim reader As StreamReader = Nothing
        Dim stream As MemoryStream = Nothing
        Try
            stream = New MemoryStream()
            Serializer.Serialize(stream, Me)
            ' The serializer leaves the position at the end of the stream, so without rewinding
            ' ReadToEnd would return an empty string.
            stream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(stream)
            Return reader.ReadToEnd()
        Finally
            If reader IsNot Nothing Then reader.Dispose()
            If stream IsNot Nothing Then stream.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Never throws: on any failure obj stays Nothing, the caught exception comes back through the
    ''' argument and the result is False.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTMaterial, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = Deserialize(xml)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTMaterial) As Boolean
        ' The exception is passed as Nothing, so a failure shows only as False with obj left
        ' Nothing.
        Return Deserialize(xml, obj, Nothing)
    End Function
    Public Shared Function Deserialize(ByVal xml As String) As ECTMaterial
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            ' XmlSerializer runs the parameterless constructor and then sets only the elements
            ' present in the XML. A missing UniqueID or DateCreated therefore keeps the freshly
            ' generated value, and missing addon parts keep the empty objects built there.
            Return CType(Serializer.Deserialize(XmlReader.Create(reader)), ECTMaterial)
        Finally
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function
#End Region ' Serializable
#Region "Load and Save ..."
    Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        Try
            Me.SaveToFile(fileName)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    Public Overridable Sub SaveToFile(ByVal fileName As String)
        Dim writer As StreamWriter = Nothing
        Try
            Dim fileContents = Serialize()
            Dim fileInfo = New FileInfo(fileName)
            ' CreateText creates the file or overwrites an existing one, and WriteLine adds a line
            ' break after the XML.
            writer = fileInfo.CreateText()
            writer.WriteLine(fileContents)
            writer.Close()
        Finally
            If writer IsNot Nothing Then writer.Dispose()
        End Try
    End Sub
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTMaterial, ByRef exception As System.Exception) As Boolean
        exception = Nothing
        obj = Nothing
        Try
            obj = LoadFromFile(fileName)
            Return True
        Catch ex As System.Exception
            exception = ex
            Return False
        End Try
    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTMaterial) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTMaterial
        Dim reader As StreamReader = Nothing
        Dim file As FileStream = Nothing
        Try
            ' FileMode.Open requires the file to exist and throws otherwise, before anything is
            ' parsed.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(file)
            Dim fileContents As String = reader.ReadToEnd()
            reader.Close()
            file.Close()
            ' The whole file is read into memory and closed before the text is parsed.
            Return Deserialize(fileContents)
        Finally
            If file IsNot Nothing Then file.Dispose()
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function
#End Region ' Load and Save
    Public Overridable Function Clone() As ECTMaterial
        ' MemberwiseClone copies only the top level, so the copy shares the same Addons object and
        ' addon changes made through either one show in both.
        Return CType(Me.MemberwiseClone, ECTMaterial)
    End Function

    Public Sub New()

        ' The nested addon objects are created here so the Add*PossibleValue methods can reach
        ' PossibleValues without null checks; Types and Properties stay Nothing until something is
        ' first added.
        Me.Addons = New ECTMaterialAddons()
        Me.Addons.Display = New ECTMaterialAddonsDisplay()
        Me.Addons.Quantity = New ECTMaterialAddonsQuantity()
        Me.Addons.Quantity.Thickness = New ECTMaterialMeasurePossibilities()
        Me.Addons.Quantity.Thickness.PossibleValues = New ECTMaterialMeasurePossibilitiesPossibleValues()

        Me.Addons.Quantity.Width = New ECTMaterialMeasurePossibilities()
        Me.Addons.Quantity.Width.PossibleValues = New ECTMaterialMeasurePossibilitiesPossibleValues()

        Me.Addons.OekoBaustoffe = New ECTMaterialAddonsOekoBaustoffe()
        Me.Addons.Physics = New ECTMaterialAddonsPhysics()

        ' Both dates start at the same local time taken from Now.
        Me.DateCreated = Now()
        Me.DateChanged = Me.DateCreated
        Me.UniqueID = Utilities.CreateUniqueID
    End Sub

    ''' <summary>
    ''' Appends pMaterialType to Addons.Types unless an equal entry is already there, so repeated
    ''' calls with the same type add it once; a Nothing array becomes a one-element array.
    ''' </summary>
    Public Sub AddMaterialType(ByVal pMaterialType As ECTMaterialAddonsMaterialType)

        Dim lExists As Boolean = False


        If Addons.Types Is Nothing Then
            lExists = False
            ReDim Addons.Types(0)
            Addons.Types(0) = pMaterialType
        Else
            lExists = False
            For i As Integer = 0 To UBound(Addons.Types)
                If Addons.Types(i) = pMaterialType Then
                    lExists = True
                    Exit For
                End If
            Next

            If lExists = False Then
                ' Grows the array by one slot and keeps existing entries: with two types (UBound
                ' 1) the array becomes three long and the new type lands at index 2.
                ReDim Preserve Addons.Types(UBound(Addons.Types) + 1)

                Addons.Types(UBound(Addons.Types)) = pMaterialType
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds or replaces the property with this pPropertyId. A matching entry is overwritten in
    ''' place, and otherwise one slot is appended, so each id appears at most once when added
    ''' through here.
    ''' </summary>
    Public Sub AddProperty(ByVal pPropertyId As String, ByVal pValue As Single, ByVal pValueBaseUnit As ENUMMaterialBaseUnit)
        Dim lExists As Boolean = False
        Dim lIndex As Integer = -1

        If Addons.Properties Is Nothing Then
            lExists = False
            ReDim Addons.Properties(0)
            lIndex = 0
        Else
            lExists = False
            For i As Integer = 0 To UBound(Addons.Properties)
                ' Every element is read through PropertyId, so the array must not contain Nothing
                ' entries.
                If Addons.Properties(i).PropertyId = pPropertyId Then
                    lExists = True
                    lIndex = i
                    Exit For
                End If
            Next

            If lExists = False Then
                ReDim Preserve Addons.Properties(UBound(Addons.Properties) + 1)
                lIndex = UBound(Addons.Properties)
            End If
        End If

        If lIndex <> -1 Then
            ' A fresh object replaces the found one rather than updating it, so any other
            ' reference to the old entry keeps its old values.
            Addons.Properties(lIndex) = New ECTMaterialAddonsProperty()
            Addons.Properties(lIndex).PropertyId = pPropertyId
            Addons.Properties(lIndex).Value = pValue
            Addons.Properties(lIndex).ValueBaseUnit = pValueBaseUnit
        End If


    End Sub

    Public Sub AddThicknessPossibleValue(ByVal pThicknessPossibleValue As Single)
        ' Relies on the Quantity.Thickness.PossibleValues chain built in the constructor.
        Addons.Quantity.Thickness.PossibleValues.AddPossibleValue(pThicknessPossibleValue)
    End Sub

    Public Sub AddWidthPossibleValue(ByVal pWidthPossibleValue As Single)
        ' Relies on the Quantity.Width.PossibleValues chain built in the constructor.
        Addons.Quantity.Width.PossibleValues.AddPossibleValue(pWidthPossibleValue)
    End Sub

End Class
