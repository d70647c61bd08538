Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

#Region "Acustic"

''' <summary>
''' Acoustic record holding R_w and its note R_Info. XmlSerializer writes each public property
''' as an element named after the property. Renaming either property makes older files load with
''' that value left at its default.
''' </summary>
<Serializable()> _
<ComClass(ECTConstructionAddonsAcustic.ClassId, ECTConstructionAddonsAcustic.InterfaceId, ECTConstructionAddonsAcustic.EventsId)> _
Public Class ECTConstructionAddonsAcustic
	
	''' <summary>
	''' COM clients register and bind to these three IDs. Changing any of them breaks existing
	''' clients.
	''' </summary>
	<XmlIgnore()> Public Const ClassId As String = "8FF8443B-7DE8-4F6C-A30B-F1FC2EE946A7"
	<XmlIgnore()> Public Const InterfaceId As String = "73C5188D-429E-41BC-969F-AAA3BEF31A1E"
	<XmlIgnore()> Public Const EventsId As String = "F87E3D43-838B-474B-ACB8-339276A8AB16"

	Private r_wField As System.Single
	''' <summary>
	''' This starts as "" rather than Nothing, so a new record writes an empty R_Info element
	''' instead of leaving it out. Field initializers run before the XML is read, so a file
	''' without R_Info also gives "".
	''' </summary>
	Private r_InfoField As String = ""


	Public Property R_w() As System.Single
		Get
			Return Me.r_wField
		End Get
		Set(ByVal value As System.Single)
			Me.r_wField = value
		End Set
	End Property
	Public Property R_Info() As String
		Get
			Return Me.r_InfoField
		End Get
		Set(ByVal value As String)
			Me.r_InfoField = value
		End Set
	End Property

	''' <summary>
	''' Returns the XML serializer shared by all instances
	''' </summary>
	''' <returns>serializer</returns>
	Private Shared ReadOnly Property Serializer As XmlSerializer
		Get
			' Building an XmlSerializer is costly, so one is created on first use and then
			' shared by all instances.
			If sSerializer Is Nothing Then
				sSerializer = New XmlSerializer(GetType(ECTConstructionAddonsAcustic))
			End If

			' Initialize serializer, types and serializer are shared for all instances
			Return sSerializer
		End Get
	End Property
	Private Shared sSerializer As XmlSerializer

	''' <summary>
	''' Serializes the class to XML data
	''' </summary>
	''' <returns>serialized data</returns>
	Public Overridable Function Serialize() As String
		' The Seek is required because serializing leaves the stream at its end, where
		' ReadToEnd would return "". Disposing the reader also closes the MemoryStream, so the
		' second Dispose does nothing.
		Dim ms As MemoryStream = Nothing
		Dim sr As StreamReader = Nothing

		Try
			ms = New MemoryStream

			' Serialize this class into a MemoryStream
			Serializer.Serialize(ms, Me)

			' Set the stream position to the beginning of the stream
			ms.Seek(0, SeekOrigin.Begin)

			' Read the stream into a StreamReader
			sr = New StreamReader(ms)

			' Return the XML data in a string.
			Serialize = sr.ReadToEnd

		Finally
			' Cleanup
			If sr IsNot Nothing Then sr.Dispose()
			If ms IsNot Nothing Then ms.Dispose()
		End Try
	End Function

	''' <summary>
	''' Deserializes the class from XML data
	''' </summary>
	''' <param name="xml">XML data, which represents the class</param>
	''' <param name="obj">deserialized object</param>
	''' <param name="exception">contains information about the error</param>
	''' <returns>false if an error appears while deserializing</returns>
	Public Shared Function Deserialize(xml As String, ByRef obj As ECTConstructionAddonsAcustic, ByRef exception As Exception) As Boolean
		' Both results are reset first, so a failed call always leaves obj as Nothing and
		' exception set. No exception leaves this method, including the one raised for a
		' Nothing xml.
		exception = Nothing
		obj = Nothing

		Try
			obj = ECTConstructionAddonsAcustic.Deserialize(xml)
			Return True
		Catch exc As Exception
			exception = exc
			Return False
		End Try
	End Function

	''' <summary>
	''' Deserializes the class from XML data
	''' </summary>
	''' <param name="xml">XML data, which represents the class</param>
	''' <param name="obj">deserialized object</param>
	Public Shared Function Deserialize(xml As String, ByRef obj As ECTConstructionAddonsAcustic) As Boolean
		Dim exception As Exception = Nothing
		Return ECTConstructionAddonsAcustic.Deserialize(xml, obj, exception)
	End Function

	''' <summary>
	''' Deserializes the class from XML data
	''' </summary>
	''' <param name="xml">XML data, which represents the class</param>
	''' <returns>deserialized object</returns>
	Public Shared Function Deserialize(xml As String) As ECTConstructionAddonsAcustic
		Dim sr As StringReader = Nothing

		Try
			' Deserialize the object from a string containing the XML data
			sr = New StringReader(xml)
			' The root element must be the one this type writes; otherwise Deserialize throws
			' InvalidOperationException.
			Return CType(ECTConstructionAddonsAcustic.Serializer.Deserialize(XmlReader.Create(sr)), ECTConstructionAddonsAcustic)
		Finally
			If sr IsNot Nothing Then sr.Dispose()
		End Try
	End Function

	''' <summary>
	''' Serializes the class to file
	''' </summary>
	''' <param name="fileName">destination filename</param>
	''' <param name="exception">contains information when saving fails</param>
	''' <returns>false if saving not was successfull</returns>
	Public Overridable Function SaveToFile(fileName As String, ByRef exception As Exception) As Boolean
		' initialise
		exception = Nothing

		Try
			' save to file
			Me.SaveToFile(fileName)
			Return True

		Catch exc As Exception
			exception = exc
			Return False
		End Try
	End Function

	''' <summary>
	''' serializes the class to file
	''' </summary>
	''' <param name="fileName">destination filename</param>
	Public Overridable Sub SaveToFile(fileName As String)
		Dim sw As StreamWriter = Nothing

		Try
			Dim data As String = Me.Serialize()
			Dim fi As FileInfo = New FileInfo(fileName)
			' CreateText creates the file or overwrites an existing one as UTF-8, and throws
			' if the folder does not exist. The Finally still releases the handle if WriteLine
			' fails.
			sw = fi.CreateText()
			sw.WriteLine(data)
			sw.Close()


		Finally
			If sw IsNot Nothing Then sw.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Loads the class from file
	''' </summary>
	''' <param name="fileName">source filename</param>
	''' <param name="obj">deserialized object</param>
	''' <param name="exception">contains the exception, when loading fails</param>
	''' <returns>false if loading fails</returns>
	Public Shared Function LoadFromFile(fileName As String, ByRef obj As ECTConstructionAddonsAcustic, ByRef exception As Exception) As Boolean
		' initialise
		exception = Nothing
		obj = Nothing

		Try
			obj = LoadFromFile(fileName)
			Return True

		Catch exc As Exception
			exception = exc
			Return False
		End Try
	End Function

	''' <summary>
	''' Loads the class from file
	''' </summary>
	''' <param name="fileName">source filename</param>
	''' <param name="obj">deserialized object</param>
	''' <returns>false if loading fails</returns>
	Public Shared Function LoadFromFile(fileName As String, ByRef obj As ECTConstructionAddonsAcustic) As Boolean
		Dim exception As Exception = Nothing
		Return LoadFromFile(fileName, obj, exception)
	End Function

	''' <summary>
	''' Loads the class from file
	''' </summary>
	''' <param name="fileName">source filename</param>
	''' <returns>deserialized object</returns>
	Public Shared Function LoadFromFile(fileName As String) As ECTConstructionAddonsAcustic
		Dim fs As FileStream = Nothing
		Dim sr As StreamReader = Nothing

		' FileMode.Open throws when the file does not exist. The whole text is read and the
		' file closed before parsing, so malformed XML fails after the file is released.
		Try
			' create a new file stream for reading data
			fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)

			' read the contents of the file into a stream reader
			sr = New StreamReader(fs)

			' get xml-data
			Dim data As String = sr.ReadToEnd

			' close file- and datastream
			sr.Close()
			fs.Close()

			Return Deserialize(data)
	
		Finally
			If fs IsNot Nothing Then fs.Dispose()
			If sr IsNot Nothing Then sr.Dispose()
		End Try
	End Function

	''' <summary>
	''' Clones the class 
	''' </summary>
	''' <returns>cloned class</returns>
	Public Overridable Function Clone() As ECTConstructionAddonsAcustic
		' This is a shallow copy. The fields are a Single and an immutable string, so the
		' clone is independent of the original.
		Clone = DirectCast(MemberwiseClone(), ECTConstructionAddonsAcustic)
	End Function
End Class

#End Region
