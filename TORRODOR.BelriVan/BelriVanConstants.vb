' Declares a COM-registered class whose fixed identifier and name strings are exposed as read-only
' instance properties, which the ComClass attribute places on the generated COM interface. COM
' clients create an instance and read the text from it. .NET code gets the same strings the same
' way. The three GUID constants give the class, its interface and its events their fixed COM
' identity.
Imports System.Runtime.InteropServices

<ComClass(BelriVanConstants.ClassId, BelriVanConstants.InterfaceId, BelriVanConstants.EventsId)> _
Public Class BelriVanConstants

    Public Const ClassId As String = "A26FEEDB-6DC8-48D5-95B5-8A8226B3773A"
    Public Const InterfaceId As String = "5724867F-0A19-4DD7-9FA2-3925F2D76548"
    Public Const EventsId As String = "B4CAE980-24EF-4FC3-BE36-121274E77758"

    ''' <summary>
    ''' The returned text differs from the property name, and that returned text is what callers
    ''' compare against.
    ''' </summary>
    Public ReadOnly Property ECTGEOMETRYZONE_AUSSEN_UNIQUEID() As String
        Get
            Return "ECTGEOMETRYUNIT_AUSSEN_UNIQUEID"
        End Get
    End Property

    Public ReadOnly Property ECTMATERIAL_ManufactorersID_OWN_CATALOGUE() As String
        Get
            Return "ECTMATERIAL_ManufactorersID_OWN_CATALOGUE"
        End Get
    End Property

    Public ReadOnly Property ECTMATERIAL_MaterialGroupUniqueID_OWN_MATERIAL() As String
        Get
            Return "ECTMATERIAL_MaterialGroupUniqueID_OWN_MATERIAL"
        End Get
    End Property

    Public ReadOnly Property ECT_DUMMY_UNIQUE_ID() As String
        Get
            Return "DUMMY_UNIQUE_ID"
        End Get
    End Property

    Public ReadOnly Property ECT_DUMMY_NAME() As String
        Get
            Return "DUMMY_NAME"
        End Get
    End Property

End Class
