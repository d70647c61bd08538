' Holds the extra data of a material: quantity, physics, OekoBaustoffe and display parts, plus the
' Properties and Types arrays. It has the same XML text and file round trip as ECTMaterial, with
' its own shared XmlSerializer, so an addon block can be stored on its own. The throwing
' Serialize, Deserialize, SaveToFile and LoadFromFile methods do the work, and the Boolean
' overloads wrap them to report failure through a ByRef exception. MaterialTypeExists lets callers
' test Types without handling a Nothing array.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Xml.Serialization


<Serializable(), _
ComClass(ECTMaterialAddons.ClassId, ECTMaterialAddons.InterfaceId, ECTMaterialAddons.EventsId)> _
Public Class ECTMaterialAddons

    Public Property Quantity As ECTMaterialAddonsQuantity
    Public Property Physics As ECTMaterialAddonsPhysics
    Public Property OekoBaustoffe As ECTMaterialAddonsOekoBaustoffe
    Public Property Display As ECTMaterialAddonsDisplay
    ''' <summary>
    ''' Written as a Properties element with one unqualified Item child per entry. IsNullable False
    ''' leaves Nothing entries out rather than writing them as nil elements.
    ''' </summary>
    <XmlArray(Form:=XmlSchemaForm.Unqualified)> _
    <XmlArrayItem("Item", IsNullable:=False, Form:=XmlSchemaForm.Unqualified)> _
    Public Property Properties As ECTMaterialAddonsProperty()

    ''' <summary>
    ''' Uses the same Item layout as Properties, and entries added through
    ''' ECTMaterial.AddMaterialType are never duplicated.
    ''' </summary>
    <XmlArray(Form:=XmlSchemaForm.Unqualified)> _
    <XmlArrayItem("Item", IsNullable:=False, Form:=XmlSchemaForm.Unqualified)> _
    Public Property Types As ECTMaterialAddonsMaterialType()

    ''' <summary>
    ''' These fixed GUIDs are the COM identity used by ComClass, so they must stay stable for
    ''' registered clients.
    ''' </summary>
    Public Const ClassId As String = "1BC44794-0750-45CE-A56B-26951B26A826"
    Public Const InterfaceId As String = "9D1FA47F-3B45-4409-96C0-42F11E2B710A"
    Public Const EventsId As String = "B3D1939C-7B27-48E1-BB3F-65CB02CBA5E7"

    ''' <summary>
    ''' Leaves every member Nothing; ECTMaterial's constructor fills in the sub-objects, and
    ''' XmlSerializer needs this public parameterless constructor to create instances.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Serializable ..."

    Private Shared sSerializer As XmlSerializer
    Private Shared ReadOnly Property Serializer() As XmlSerializer
        Get
            ' Created on first use and then shared by every instance.
            If sSerializer Is Nothing Then sSerializer = New XmlSerializer(GetType(ECTMaterialAddons))
            Return sSerializer
        End Get
    End Property
    Public Overridable Function Serialize() As String
        Dim reader As StreamReader = Nothing
        Dim stream As MemoryStream = Nothing
        Try
            stream = New MemoryStream()
            Serializer.Serialize(stream, Me)
            ' Rewinds past the serializer's output, or ReadToEnd would return an empty string.
            stream.Seek(0, SeekOrigin.Begin)
            reader = New StreamReader(stream)
            Return reader.ReadToEnd()
        Finally
            If reader IsNot Nothing Then reader.Dispose()
            If stream IsNot Nothing Then stream.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Never throws: failure leaves obj Nothing, returns False and passes the caught exception
    ''' back.
    ''' </summary>
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTMaterialAddons, ByRef exception As System.Exception) As Boolean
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
    Public Shared Function Deserialize(ByVal xml As String, ByRef obj As ECTMaterialAddons) As Boolean
        ' The exception is discarded, so callers see only False.
        Return Deserialize(xml, obj, Nothing)
    End Function
    Public Shared Function Deserialize(ByVal xml As String) As ECTMaterialAddons
        Dim reader As StringReader = Nothing
        Try
            reader = New StringReader(xml)
            ' Only elements present in the XML are set, and absent parts stay Nothing because this
            ' class's constructor creates nothing.
            Return CType(Serializer.Deserialize(XmlReader.Create(reader)), ECTMaterialAddons)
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
            ' Creates or overwrites the target file.
            writer = fileInfo.CreateText()
            writer.WriteLine(fileContents)
            writer.Close()
        Finally
            If writer IsNot Nothing Then writer.Dispose()
        End Try
    End Sub
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTMaterialAddons, ByRef exception As System.Exception) As Boolean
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
    Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As ECTMaterialAddons) As Boolean
        Return LoadFromFile(fileName, obj, Nothing)
    End Function
    Public Shared Function LoadFromFile(ByVal fileName As String) As ECTMaterialAddons
        Dim reader As StreamReader = Nothing
        Dim file As FileStream = Nothing
        Try
            ' Throws if the file does not exist, before any XML is read.
            file = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            reader = New StreamReader(file)
            Dim fileContents As String = reader.ReadToEnd()
            reader.Close()
            file.Close()
            Return Deserialize(fileContents)
        Finally
            If file IsNot Nothing Then file.Dispose()
            If reader IsNot Nothing Then reader.Dispose()
        End Try
    End Function
#End Region ' Load and Save
    Public Overridable Function Clone() As ECTMaterialAddons
        ' Shallow copy: Quantity, Physics, Display, OekoBaustoffe and both arrays are shared with
        ' the original.
        Return CType(Me.MemberwiseClone, ECTMaterialAddons)
    End Function

    ''' <summary>
    ''' Returns False when Types is Nothing or empty. Otherwise it scans with = and stops at the
    ''' first match, which is the same test AddMaterialType applies before appending.
    ''' </summary>
    Public Function MaterialTypeExists(ByVal pType As ECTMaterialAddonsMaterialType) As Boolean
        ' Evaluates as (Types Is Nothing) = False, that is, Types IsNot Nothing.
        If Types Is Nothing = False Then
            For i As Integer = 0 To Types.Length - 1
                If Types(i) = pType Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

End Class
