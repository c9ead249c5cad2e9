' Reads an object graph back from XML by walking an XmlDocument: each IXmlSerialise object
' receives a reader over its own element and pulls values by name through the Serialise overloads.
' Scalars come from attributes, nested objects and collections from child elements, and
' collections use the element name plus "s". Each nested object gets a child reader sharing the
' same document and delay-load list. Index references into lists not yet filled are queued on that
' list, and Finalise must be called after the whole graph is read to resolve them.
Imports System.Xml
Imports System.Collections.ObjectModel

<System.Runtime.InteropServices.ComVisible(False)> _
Public Interface IXmlSerialise
    ''' <summary>
    ''' Called by the reader with a wrapper positioned on the object's own element, so the
    ''' implementation reads its fields by name relative to that element.
    ''' </summary>
    Sub Serialise(ByVal node As XmlWrapper)
End Interface

<System.Runtime.InteropServices.ComVisible(False)> _
Public Interface IAddNew
    ReadOnly Property AddNew() As Boolean
End Interface


<System.Runtime.InteropServices.ComVisible(False)> _
Public Class XmlWrapperReader
    Inherits XmlWrapper
    ''' <summary>
    ''' Element whose attributes and children this reader reads; each nested object gets a new
    ''' reader on its own element.
    ''' </summary>
    Public _node As XmlNode
    Public _doc As XmlDocument
    ''' <summary>
    ''' Shared by every reader created from this one, so queued index references from any depth end
    ''' up in one list for Finalise.
    ''' </summary>
    Public _delayLoad As List(Of XmlWrapperDelayLoadBase)

    Public Sub New(ByVal d As XmlDocument, ByVal n As XmlNode, ByVal dl As List(Of XmlWrapperDelayLoadBase))
        _node = n
        _doc = d
        _delayLoad = dl
    End Sub

    ''' <summary>
    ''' Reports the read direction; the reader always returns Read.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As XmlWrapper.WRType
        Get
            Return XmlWrapper.WRType.Read
        End Get
    End Property

    ''' <summary>
    ''' A missing attribute returns without touching val, so the caller's existing value stays as
    ''' the default; the same holds for each scalar overload below.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal name As String, ByRef val As String)
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            Return
        End If
        val = node.Value
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Integer)
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            Return
        End If
        ' XmlConvert parses culture-invariantly and throws FormatException on malformed text
        ' rather than returning a default.
        val = XmlConvert.ToInt32(node.Value)
    End Sub

    Public Overrides Sub SerialiseEnum(Of T)(ByVal name As String, ByRef val As T)
        ' The conversion below goes through Int32, so only enums backed by Integer are accepted.
        TasAssert(GetType(T).IsEnum AndAlso System.Enum.GetUnderlyingType(GetType(T)) Is GetType(Integer))
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            Return
        End If
        ' Enum.ToObject does not check that the number is a defined member, so an undefined value
        ' such as 99 still produces a T.
        val = CType([Enum].ToObject(GetType(T), XmlConvert.ToInt32(node.Value)), T)
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Double)
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            Return
        End If
        val = XmlConvert.ToDouble(node.Value)
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Single)
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            Return
        End If
        val = XmlConvert.ToSingle(node.Value)
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Boolean)
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            ' DO NOT CHANGE
            Return
        End If
        val = XmlConvert.ToBoolean(node.Value)
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Date)
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            Return
        End If
        ' Dates are first read as the Int64 form from DateTime.ToBinary, which keeps the Kind; if
        ' that parse fails for any reason, the text is parsed as a date string with CDate instead.
        Try
            Dim l As Long = XmlConvert.ToInt64(node.Value)
            val = DateTime.FromBinary(l)
        Catch e As Exception
            Dim d As Date = CDate(node.Value)
            val = d
        End Try
    End Sub

    ' Serialise a simple list
    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Collection(Of String))
        ' The list lives in a child element named name plus "s", with one child element per item
        ' whose first child node holds the text; val must already be a non-null collection because
        ' items are only appended.
        Dim n As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If n Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If
        Dim child As XmlNode
        child = n.FirstChild
        While Not child Is Nothing
            val.Add(child.FirstChild.Value)
            child = child.NextSibling
        End While
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Collection(Of Integer))
        Dim n As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If n Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If
        Dim child As XmlNode
        child = n.FirstChild
        While Not child Is Nothing
            val.Add(XmlConvert.ToInt32(child.FirstChild.Value))
            child = child.NextSibling
        End While
    End Sub

    Public Overrides Sub Serialise(ByVal name As String, ByRef val As Collection(Of Double))
        Dim n As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If n Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If
        Dim child As XmlNode
        child = n.FirstChild
        While Not child Is Nothing
            val.Add(XmlConvert.ToDouble(child.FirstChild.Value))
            child = child.NextSibling
        End While
    End Sub

    ''' <summary>
    ''' Accepts two layouts: a "&lt;name&gt;s" element with one child per value, or a single
    ''' "&lt;name&gt;" element whose text holds space-separated values.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal name As String, ByRef val As List(Of Single))

        Dim n As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If n Is Nothing Then
            n = _node.SelectSingleNode(name)
            If n Is Nothing Then
                TasAssert(val Is Nothing)
                Return
            End If

            Dim i As Integer
            Dim old_i As Integer
            Dim s As String
            Dim t As String

            ' Splits on single spaces. For "1.5 2 3": IndexOf gives 3, so "1.5" is added and old_i
            ' becomes 4; the next space is at 5, giving "2" and old_i 6; no space remains, so the
            ' tail "3" is added after the loop.
            s = n.FirstChild.Value
            old_i = 0
            i = s.IndexOf(" ")
            While i <> -1
                t = s.Substring(old_i, (i - old_i))
                val.Add(XmlConvert.ToSingle(t))
                old_i = i + 1
                i = s.IndexOf(" ", old_i)
            End While
            val.Add(XmlConvert.ToSingle(s.Substring(old_i)))
            ' The space-separated form is asserted to yield exactly 365*24 (8760) values.
            TasAssert(val.Count = (365 * 24))
            Return

        End If

        Dim child As XmlNode
        child = n.FirstChild
        While Not child Is Nothing
            val.Add(XmlConvert.ToSingle(child.FirstChild.Value))
            child = child.NextSibling
        End While
    End Sub

    Public Overrides Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As T)
        ' Unlike collections, a single object is read from an element named exactly name.
        Dim n As XmlNode = _node.SelectSingleNode(name)
        If n Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If
        ' An existing instance is filled in place; a new T is created only when val is Nothing.
        If val Is Nothing Then
            val = New T
        End If
        val.Serialise(New XmlWrapperReader(_doc, n, _delayLoad))
    End Sub

    ' Serialise List or Collection
    Public Overrides Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As Collection(Of T))
        ' Any existing contents are cleared first, so on a missing element the caller gets an
        ' empty collection or Nothing, never stale items.
        If Not (val Is Nothing) Then
            val.Clear()
        End If

        Dim node As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If node Is Nothing Then
            Return
        End If

        Dim child As XmlNode = node.FirstChild

        If (val Is Nothing) Then
            val = New Collection(Of T)
        End If

        While Not child Is Nothing
            ' The item is added to the collection before its own fields are read, so it is already
            ' present while its nested Serialise calls run.
            Dim o As New T
            val.Add(o)
            o.Serialise(New XmlWrapperReader(_doc, child, _delayLoad))
            child = child.NextSibling
        End While

    End Sub

    ' Serialise List or Collection
    Public Overrides Sub Serialise(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As List(Of T))
        If Not (val Is Nothing) Then
            val.Clear()
        End If

        Dim node As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If node Is Nothing Then
            ' Unlike the Collection overload, a missing element is asserted to pair with a Nothing
            ' list.
            TasAssert(val Is Nothing)
            Return
        End If

        Dim child As XmlNode = node.FirstChild

        If (val Is Nothing) Then
            val = New List(Of T)
        End If

        While Not child Is Nothing
            Dim o As New T
            val.Add(o)
            o.Serialise(New XmlWrapperReader(_doc, child, _delayLoad))
            child = child.NextSibling
        End While

    End Sub

    ''' <summary>
    ''' Polymorphic read: the element carries a "__TYPE__" attribute with the concrete type's full
    ''' name, which is resolved and constructed here so a derived class can be restored into a
    ''' base-typed field.
    ''' </summary>
    Public Overrides Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As T)
        Dim node As XmlNode = _node.SelectSingleNode(name)
        If node Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If
        Dim a As XmlNode = node.Attributes.GetNamedItem("__TYPE__")
        ' When the caller supplies an instance, its type name must match the stored one and that
        ' instance is reused rather than replaced.
        TasAssert(val Is Nothing OrElse val.GetType().FullName = a.Value)
        TasAssert(Not a Is Nothing)
        If val Is Nothing Then
            ' Type.GetType with a name that is not assembly-qualified only searches the calling
            ' assembly and mscorlib.
            Dim foundType As System.Type = System.Type.GetType(a.Value)
            TasAssert(Not foundType Is Nothing)
            ' Rejects stored types that are not T or derived from T, so the cast below cannot
            ' receive an unrelated class.
            If Not foundType Is Nothing AndAlso Not GetType(T).IsAssignableFrom(foundType) Then
                Throw New InvalidCastException(String.Concat("Type ", a.Value, " is not a ", GetType(T).FullName))
            End If
            ' Requires a public parameterless constructor on the concrete type, found by
            ' reflection because T's New constraint only covers T itself.
            Dim c As Reflection.ConstructorInfo = foundType.GetConstructor(New System.Type() {})
            TasAssert(Not c Is Nothing)
            val = CType(c.Invoke(New Object() {}), T)
        End If
        val.Serialise(New XmlWrapperReader(_doc, node, _delayLoad))
    End Sub

    Public Overrides Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As Collection(Of T))
        If Not (val Is Nothing) Then
            val.Clear()
        End If

        Dim node As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If node Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If

        ' Children are cast to XmlElement, so every child of the list element must be an element;
        ' any other node kind makes the CType throw.
        Dim child As XmlElement = CType(node.FirstChild, XmlElement)

        If (val Is Nothing) Then
            val = New Collection(Of T)
        End If
        While Not child Is Nothing
            ' Each item carries its own "__TYPE__", so one list can mix several classes derived
            ' from T.
            Dim c As String = child.GetAttribute("__TYPE__")
            TasAssert(Not c Is Nothing AndAlso c <> "")
            Dim foundType As System.Type = System.Type.GetType(c)
            TasAssert(Not foundType Is Nothing)
            If Not foundType Is Nothing AndAlso Not GetType(T).IsAssignableFrom(foundType) Then
                Throw New InvalidCastException(String.Concat("Type ", c, " is not a ", GetType(T).FullName))
            End If
            Dim co As Reflection.ConstructorInfo = foundType.GetConstructor(New System.Type() {})
            TasAssert(Not co Is Nothing)
            Dim o As T = CType(co.Invoke(New Object() {}), T)
            val.Add(o)
            o.Serialise(New XmlWrapperReader(_doc, child, _delayLoad))
            child = CType(child.NextSibling, XmlElement)
        End While

    End Sub

    ''' <summary>
    ''' Same per-item type resolution as the Collection overload, producing a List.
    ''' </summary>
    Public Overrides Sub SerialiseGeneric(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByRef val As List(Of T))
        If Not (val Is Nothing) Then
            val.Clear()
        End If

        Dim node As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If node Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If

        Dim child As XmlElement = CType(node.FirstChild, XmlElement)

        If (val Is Nothing) Then
            val = New List(Of T)
        End If

        While Not child Is Nothing
            Dim c As String = child.GetAttribute("__TYPE__")
            TasAssert(Not c Is Nothing AndAlso c <> "")
            Dim foundType As System.Type = System.Type.GetType(c)
            TasAssert(Not foundType Is Nothing)
            If Not foundType Is Nothing AndAlso Not GetType(T).IsAssignableFrom(foundType) Then
                Throw New InvalidCastException(String.Concat("Type ", c, " is not a ", GetType(T).FullName))
            End If
            Dim co As Reflection.ConstructorInfo = foundType.GetConstructor(New System.Type() {})
            TasAssert(Not co Is Nothing)
            Dim o As T = CType(co.Invoke(New Object() {}), T)

            val.Add(o)
            o.Serialise(New XmlWrapperReader(_doc, child, _delayLoad))
            child = CType(child.NextSibling, XmlElement)
        End While

    End Sub

    ''' <summary>
    ''' Restores a reference to an object held in another list: the attribute stores its position in
    ''' list, with -1 meaning no reference.
    ''' </summary>
    Public Overrides Sub SerialiseIndex(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByVal list As Collection(Of T), ByRef val As T, ByVal g As Action(Of T))
        Dim node As XmlNode = _node.Attributes.GetNamedItem(name)
        If node Is Nothing Then
            TasAssert(val Is Nothing)
            Return
        End If

        If XmlConvert.ToInt32(node.Value) = -1 Then
            TasAssert(val Is Nothing)
            ' With -1, val stays Nothing unless a "<name>__Back" element exists, in which case the
            ' object is read in full from it.
            Dim newNode As XmlNode = _node.SelectSingleNode(String.Concat(name, "__Back"))
            TasAssert(newNode Is Nothing)
            If (Not newNode Is Nothing) Then
                Serialise(Of T)(String.Concat(name, "__Back"), val)
            End If

        Else
            ' An empty list is taken to mean its items are not loaded yet, so the index and setter
            ' g are queued and applied by Finalise once the list is filled.
            If (list.Count = 0) Then
                ' Add to list of to do..
                Dim d As New XmlWrapperDelayLoad(Of T)
                d.index = XmlConvert.ToInt32(node.Value)
                d.list = list
                d.g = g
                _delayLoad.Add(d)
            Else
                ' Direct lookup: with attribute "2" and a list of five items, val becomes list(2).
                Dim i As Integer = XmlConvert.ToInt32(node.Value)
                TasAssert(i >= 0 And i < list.Count)
                val = list(i)
            End If
        End If
    End Sub

    ''' <summary>
    ''' val must be an existing empty collection; each child element of "&lt;name&gt;s" has an
    ''' "Index" attribute pointing into list.
    ''' </summary>
    Public Overrides Sub SerialiseIndex(Of T As {IXmlSerialise, New, Class})(ByVal name As String, ByVal list As Collection(Of T), ByRef val As Collection(Of T))
        TasAssert(val.Count = 0)
        Dim node As XmlNode = _node.SelectSingleNode(String.Concat(name, "s"))
        If node Is Nothing Then
            TasAssert(val.Count = 0)
            Return
        End If

        ' As in the single-reference case, an empty source list defers every index to Finalise,
        ' one queued entry per child, each appending to val later.
        If list.Count = 0 Then
            Dim child As XmlNode = node.FirstChild
            While Not child Is Nothing
                Dim i As Integer = XmlConvert.ToInt32(child.Attributes.GetNamedItem("Index").Value)
                Dim c As New XmlWrapperDelayLoadList(Of T)
                c.index = i
                c.list = list
                c.val = val
                _delayLoad.Add(c)
                child = child.NextSibling
            End While
        Else
            ' For children with Index "0" then "3", val receives list(0) then list(3), keeping
            ' document order.
            Dim child As XmlNode = node.FirstChild
            While Not child Is Nothing
                Dim i As Integer = XmlConvert.ToInt32(child.Attributes.GetNamedItem("Index").Value)
                TasAssert(i >= 0 And i < list.Count)
                val.Add(list(i))
                child = child.NextSibling
            End While
        End If
    End Sub

    ''' <summary>
    ''' Call once after the root object is fully read; it runs the queued entries, where DoIt
    ''' returning False keeps an entry for another pass and the loop ends only when a pass leaves
    ''' nothing pending.
    ''' </summary>
    Public Sub Finalise()

        Dim newList As List(Of XmlWrapperDelayLoadBase)
        newList = New List(Of XmlWrapperDelayLoadBase)

        While _delayLoad.Count > 0
            Dim o As XmlWrapperDelayLoadBase
            For Each o In _delayLoad
                If Not o.DoIt() Then
                    newList.Add(o)
                End If
            Next
            _delayLoad = newList
        End While

    End Sub
End Class
