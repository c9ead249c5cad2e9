Imports System.Xml
Imports System.Collections.ObjectModel

''' <summary>
''' One node of the project XML, handed to IXmlSerialise.Serialise. Each model class makes the same
''' calls to read and to write; Type tells it which one is happening. XmlWrapperReader fills the
''' ByRef values from the node, XmlWrapperWriter writes them into it.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class XmlWrapper

    Public Enum WRType
        Read
        Write
    End Enum

    Public MustOverride ReadOnly Property Type() As WRType

    ' Scalars are attributes named name.
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As String)
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Integer)
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Double)
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Single)
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Boolean)
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Date)

    ''' <summary>
    ''' An Integer-based enum, kept as its number.
    ''' </summary>
    Public MustOverride Sub SerialiseEnum(Of T)(ByVal name As String, ByRef val As T)

    ' Simple lists sit in an element named name+"s", one child per value holding it as text.
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Collection(Of String))
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Collection(Of Integer))
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As Collection(Of Double))
    Public MustOverride Sub Serialise(ByVal name As String, ByRef val As List(Of Single))

    ''' <summary>
    ''' An owned object, as a child element named name.
    ''' </summary>
    Public MustOverride Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As T)
    ' Owned objects of one class, in an element named name+"s".
    Public MustOverride Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As Collection(Of T))
    Public MustOverride Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As List(Of T))

    ' Owned objects whose class is only known at run time: each element carries __TYPE__.
    Public MustOverride Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As T)
    Public MustOverride Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As Collection(Of T))
    Public MustOverride Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As List(Of T))

    ''' <summary>
    ''' A reference into list, kept as the item's position (-1 for none). g sets the member when
    ''' the reader has to wait for list to be filled.
    ''' </summary>
    Public MustOverride Sub SerialiseIndex(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByVal list As Collection(Of T), ByRef val As T, ByVal g As Action(Of T))
    ''' <summary>
    ''' References into list, one child of name+"s" per item with its position in an Index
    ''' attribute.
    ''' </summary>
    Public MustOverride Sub SerialiseIndex(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByVal list As Collection(Of T), ByRef val As Collection(Of T))

End Class

''' <summary>
''' Writer side of XmlWrapper: writes into _node exactly what XmlWrapperReader reads back. Numbers
''' are written with XmlConvert (invariant culture), dates as DateTime.ToBinary, enums as numbers.
''' Nothing values are left out, so the reader keeps its defaults for them.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class XmlWrapperWriter
    Inherits XmlWrapper
    Public _node As XmlElement
    Public _doc As XmlDocument

    ''' <summary>
    ''' n belongs to d; the caller appends it where it wants it.
    ''' </summary>
    Public Sub New(ByVal d As XmlDocument, ByVal n As XmlElement)
        _doc = d
        _node = n
    End Sub

    Public Overrides ReadOnly Property Type() As XmlWrapper.WRType
        Get
            Return XmlWrapper.WRType.Write
        End Get
    End Property

    Private Function AddElement(ByVal parent As XmlElement, ByVal name As String) As XmlElement
        Dim e As XmlElement = _doc.CreateElement(name)
        parent.AppendChild(e)
        Return e
    End Function

    Private Sub AddValue(ByVal list As XmlElement, ByVal name As String, ByVal text As String)
        AddElement(list, name).AppendChild(_doc.CreateTextNode(text))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As String)
        If val Is Nothing Then
            Return
        End If
        _node.SetAttribute(name, val)
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Integer)
        _node.SetAttribute(name, XmlConvert.ToString(val))
    End Sub

    Public Overrides Sub SerialiseEnum(Of T)(ByVal name As String, ByRef val As T)
        _node.SetAttribute(name, XmlConvert.ToString(Convert.ToInt32(val)))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Double)
        _node.SetAttribute(name, XmlConvert.ToString(val))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Single)
        _node.SetAttribute(name, XmlConvert.ToString(val))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Boolean)
        _node.SetAttribute(name, XmlConvert.ToString(val))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Date)
        _node.SetAttribute(name, XmlConvert.ToString(val.ToBinary()))
    End Sub

    ''' <summary>
    ''' A simple list: one child of name+"s" per value, holding text(value).
    ''' </summary>
    Private Sub WriteValues(Of V)(ByVal name As String, ByVal values As IEnumerable(Of V), ByVal text As Func(Of V, String))
        If values Is Nothing Then
            Return
        End If
        Dim list As XmlElement = AddElement(_node, String.Concat(name, "s"))
        For Each value As V In values
            AddValue(list, name, text(value))
        Next
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Collection(Of String))
        WriteValues(name, val, Function(s) If(s, ""))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Collection(Of Integer))
        WriteValues(name, val, Function(i) XmlConvert.ToString(i))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Collection(Of Double))
        WriteValues(name, val, Function(d) XmlConvert.ToString(d))
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As List(Of Single))
        WriteValues(name, val, Function(f) XmlConvert.ToString(f))
    End Sub

    Public Overrides Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As T)
        If val Is Nothing Then
            Return
        End If
        val.Serialise(New XmlWrapperWriter(_doc, AddElement(_node, name)))
    End Sub

    ''' <summary>
    ''' Every item gets a child, so positions that references point at stay the same on reading;
    ''' a Nothing item is an empty child.
    ''' </summary>
    Private Sub WriteItems(Of T As {IXmlSerialise, Class})(ByVal name As String, ByVal items As IEnumerable(Of T))
        If items Is Nothing Then
            Return
        End If
        Dim list As XmlElement = AddElement(_node, String.Concat(name, "s"))
        For Each o As T In items
            Dim child As XmlElement = AddElement(list, name)
            If Not o Is Nothing Then
                o.Serialise(New XmlWrapperWriter(_doc, child))
            End If
        Next
    End Sub

    Public Overrides Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As Collection(Of T))
        WriteItems(name, val)
    End Sub

    Public Overrides Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As List(Of T))
        WriteItems(name, val)
    End Sub

    ''' <summary>
    ''' __TYPE__ holds the object's full class name, which Type.GetType finds in this assembly.
    ''' </summary>
    Private Sub WriteTyped(ByVal parent As XmlElement, ByVal name As String, ByVal o As IXmlSerialise)
        Dim e As XmlElement = AddElement(parent, name)
        e.SetAttribute("__TYPE__", o.GetType().FullName)
        o.Serialise(New XmlWrapperWriter(_doc, e))
    End Sub

    Public Overrides Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As T)
        If val Is Nothing Then
            Return
        End If
        WriteTyped(_node, name, val)
    End Sub

    ''' <summary>
    ''' A Nothing item has no class to name, so it is left out.
    ''' </summary>
    Private Sub WriteTypedItems(Of T As {IXmlSerialise, Class})(ByVal name As String, ByVal items As IEnumerable(Of T))
        If items Is Nothing Then
            Return
        End If
        Dim list As XmlElement = AddElement(_node, String.Concat(name, "s"))
        For Each o As T In items
            If Not o Is Nothing Then
                WriteTyped(list, name, o)
            End If
        Next
    End Sub

    Public Overrides Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As Collection(Of T))
        WriteTypedItems(name, val)
    End Sub

    Public Overrides Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As List(Of T))
        WriteTypedItems(name, val)
    End Sub

    ''' <summary>
    ''' A value that is Nothing or not in list is written as -1.
    ''' </summary>
    Public Overrides Sub SerialiseIndex(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByVal list As Collection(Of T), ByRef val As T, ByVal g As Action(Of T))
        Dim i As Integer = -1
        If Not val Is Nothing AndAlso Not list Is Nothing Then
            i = list.IndexOf(val)
        End If
        _node.SetAttribute(name, XmlConvert.ToString(i))
    End Sub

    ''' <summary>
    ''' Items not in list cannot be referenced and are left out.
    ''' </summary>
    Public Overrides Sub SerialiseIndex(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByVal list As Collection(Of T), ByRef val As Collection(Of T))
        If val Is Nothing Then
            Return
        End If
        Dim refs As XmlElement = AddElement(_node, String.Concat(name, "s"))
        For Each o As T In val
            Dim i As Integer = -1
            If Not list Is Nothing Then
                i = list.IndexOf(o)
            End If
            If i <> -1 Then
                AddElement(refs, name).SetAttribute("Index", XmlConvert.ToString(i))
            End If
        Next
    End Sub
End Class

''' <summary>
''' A reference the reader could not resolve yet because its list was still empty. Finalise runs
''' DoIt once the whole document is read; True means the entry is done.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class XmlWrapperDelayLoadBase
    Public MustOverride Function DoIt() As Boolean
End Class

''' <summary>
''' A single reference: hands list(index) to the setter g. An index the list does not reach leaves
''' the member unset.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class XmlWrapperDelayLoad(Of T)
    Inherits XmlWrapperDelayLoadBase
    Public index As Integer
    Public list As Collection(Of T)
    Public g As Action(Of T)

    Public Overrides Function DoIt() As Boolean
        If Not g Is Nothing AndAlso index >= 0 AndAlso index < list.Count Then
            g(list(index))
        End If
        Return True
    End Function
End Class

''' <summary>
''' One item of a reference list: adds list(index) to val. Entries run in the order they were
''' queued, so val keeps the order it was written in.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class XmlWrapperDelayLoadList(Of T)
    Inherits XmlWrapperDelayLoadBase
    Public index As Integer
    Public list As Collection(Of T)
    Public val As Collection(Of T)

    Public Overrides Function DoIt() As Boolean
        If index >= 0 AndAlso index < list.Count Then
            val.Add(list(index))
        End If
        Return True
    End Function
End Class
