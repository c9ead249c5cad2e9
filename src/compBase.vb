' Serves as the base class for plant components. It holds the shared identity fields (Name, GUID,
' GroupType), the parent HVACBase and the object produced by Export, and declares the overridable
' hooks that subclasses fill in. Apart from Serialise, which writes the identity fields, each hook
' is empty or returns Nothing, so a subclass that skips an override gets no initialisation,
' cloning, export or results.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<TypeConverter(GetType(ComponentConverter)), ComVisible(False), Editor(GetType(EmptyEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class compBase
    Implements IXmlSerialise

#Region " Constructors "
    ''' <summary>
    ''' Does not call Init; subclasses such as compAirSourceHeatPump call it from their own
    ''' constructors.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns an empty string instead of the default type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function
#End Region

#Region " Component Properties "
    <Browsable(False)> _
    Public Property GUID() As String
        Get
            Return GUIDField
        End Get
        Set(ByVal Value As String)
            GUIDField = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal Value As String)
            NameField = Value
        End Set
    End Property
    Private NameField As String = ""
    Private GUIDField As String = ""

    <Browsable(False)> _
    Public Property GroupType() As tpdxEnums.GroupType
        Get
            ' Kept as an Integer and cast to the enum; Serialise writes the integer form.
            Return CType(GroupTypeField, tpdxEnums.GroupType)
        End Get
        Set(ByVal Value As tpdxEnums.GroupType)
            GroupTypeField = CInt(Value)
        End Set
    End Property
    Private GroupTypeField As Integer = 0

    <Browsable(False)> _
    Public Overridable ReadOnly Property ComponentType() As tpdxEnums.ComponentType
        Get
            Return tpdxEnums.ComponentType.Unassigned
        End Get
    End Property

    <Browsable(False)> _
    Public Property ParentObject() As HVACBase
        Get
            Return ParentObjectField
        End Get
        Set(ByVal Value As HVACBase)
            ParentObjectField = Value
        End Set
    End Property
    Private ParentObjectField As HVACBase = Nothing

    ''' <summary>
    ''' Untyped reference to the object built by Export; it stays Nothing until a subclass's Export
    ''' sets it.
    ''' </summary>
    <Browsable(False)> _
    Public Property TPDObject() As Object
        Get
            Return TPDObjectPointer
        End Get
        Set(ByVal value As Object)
            TPDObjectPointer = value
        End Set
    End Property
    Private TPDObjectPointer As Object = Nothing
#End Region

#Region " Functions "
    Protected Overridable Sub Init()

    End Sub

    Public Overridable Sub InitSpecial(ByVal type As tpdxEnums.InitType)

    End Sub

    Public Overridable Function Clone(ByVal sys As HVACBase, ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Return Nothing
    End Function

    Public Overridable Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Return Nothing
    End Function
    Public Overridable Function GetResults() As Object
        Return Nothing
    End Function
    ''' <summary>
    ''' Overrides call this first, so these three tags come before the subclass's own tags.
    ''' </summary>
    Public Overridable Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("GUID", GUIDField)
        node.Serialise("GroupType", GroupTypeField)
    End Sub

#End Region
End Class
