' Serialization helpers of the Karvonite stand-in: stores objects of classes not marked Serializable by their fields, leaves out what is not model data.
Imports System.Reflection
Imports System.Runtime.Serialization

Namespace MP.Karvonite

    ''' <summary>
    ''' Hands every type that is not Serializable of itself to ModelSurrogate, and every left-out kind
    ''' (see ModelSurrogate.IsLeftOut) to LeftOutSurrogate; Serializable types keep their own way.
    ''' </summary>
    Friend Class ModelSurrogateSelector
        Implements ISurrogateSelector

        ' Wrapped for cyclical references, so objects in a cycle are handed out before their fields are set.
        Private Shared ReadOnly modelSurrogateField As ISerializationSurrogate = FormatterServices.GetSurrogateForCyclicalReference(New ModelSurrogate)
        Private Shared ReadOnly leftOutSurrogateField As New LeftOutSurrogate
        Private nextSelectorField As ISurrogateSelector

        Public Sub ChainSelector(ByVal selector As ISurrogateSelector) Implements ISurrogateSelector.ChainSelector
            nextSelectorField = selector
        End Sub

        Public Function GetNextSelector() As ISurrogateSelector Implements ISurrogateSelector.GetNextSelector
            Return nextSelectorField
        End Function

        Public Function GetSurrogate(ByVal type As Type, ByVal context As StreamingContext, ByRef selector As ISurrogateSelector) As ISerializationSurrogate Implements ISurrogateSelector.GetSurrogate
            selector = Me
            If ModelSurrogate.IsLeftOut(type) Then Return leftOutSurrogateField
            If Not (type.IsSerializable OrElse type.IsArray OrElse type.IsPrimitive OrElse type.IsPointer OrElse type.IsInterface) Then
                Return modelSurrogateField
            End If
            selector = Nothing
            If nextSelectorField Is Nothing Then Return Nothing
            Return nextSelectorField.GetSurrogate(type, context, selector)
        End Function

    End Class

    ''' <summary>
    ''' Writes the instance fields of every level of the class, except fields of a left-out kind or
    ''' holding a left-out object. Reading runs the parameterless constructor first where there is
    ''' one (so what it sets up, such as resource managers, holds), then sets the stored fields.
    ''' </summary>
    Friend Class ModelSurrogate
        Implements ISerializationSurrogate

        Private Shared ReadOnly fieldsByType As New Dictionary(Of Type, List(Of FieldInfo))

        Public Sub GetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializationSurrogate.GetObjectData
            For Each f As FieldInfo In StoredFields(obj.GetType())
                Dim value As Object = f.GetValue(obj)
                If value Is Nothing OrElse Not IsLeftOut(value.GetType()) Then
                    info.AddValue(FieldKey(f), value)
                End If
            Next
        End Sub

        Public Function SetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext, ByVal selector As ISurrogateSelector) As Object Implements ISerializationSurrogate.SetObjectData
            Dim type As Type = obj.GetType()
            Dim ctor As ConstructorInfo = type.GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing)
            If ctor IsNot Nothing AndAlso Not type.IsValueType Then
                ctor.Invoke(obj, Nothing)
            End If

            Dim stored As New HashSet(Of String)
            For Each entry As SerializationEntry In info
                stored.Add(entry.Name)
            Next
            For Each f As FieldInfo In StoredFields(type)
                Dim key As String = FieldKey(f)
                If stored.Contains(key) Then
                    f.SetValue(obj, info.GetValue(key, f.FieldType))
                End If
            Next
            Return obj
        End Function

        ''' <summary>
        ''' Delegates (event handlers), resource managers, components (forms, controls, workers),
        ''' COM objects, and objects of the WinForms assembly and of the host document (TPD), whose
        ''' enumerations are kept; also arrays and generic types built on them.
        ''' </summary>
        Friend Shared Function IsLeftOut(ByVal type As Type) As Boolean
            If type.IsArray OrElse type.IsByRef Then Return IsLeftOut(type.GetElementType())
            If GetType([Delegate]).IsAssignableFrom(type) Then Return True
            If GetType(Resources.ResourceManager).IsAssignableFrom(type) Then Return True
            If GetType(ComponentModel.Component).IsAssignableFrom(type) Then Return True
            If type.IsCOMObject Then Return True
            Dim ns As String = If(type.Namespace, "")
            Dim asm As String = type.Assembly.GetName().Name
            If Not type.IsValueType AndAlso (ns = "TPD" OrElse ns.StartsWith("TPD.") OrElse asm = "TPD" OrElse asm = "System.Windows.Forms") Then Return True
            If type.IsGenericType AndAlso Not type.IsGenericTypeDefinition Then
                Return type.GetGenericArguments().Any(Function(a) IsLeftOut(a))
            End If
            Return False
        End Function

        Private Shared Function FieldKey(ByVal f As FieldInfo) As String
            Return f.DeclaringType.Name & ":" & f.Name
        End Function

        Private Shared Function StoredFields(ByVal type As Type) As List(Of FieldInfo)
            SyncLock fieldsByType
                Dim fields As List(Of FieldInfo) = Nothing
                If fieldsByType.TryGetValue(type, fields) Then Return fields
                fields = New List(Of FieldInfo)
                Dim level As Type = type
                While level IsNot Nothing AndAlso level IsNot GetType(Object)
                    For Each f As FieldInfo In level.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                        If Not f.IsNotSerialized AndAlso Not IsLeftOut(f.FieldType) Then fields.Add(f)
                    Next
                    level = level.BaseType
                End While
                fieldsByType(type) = fields
                Return fields
            End SyncLock
        End Function

    End Class

    ''' <summary>
    ''' A left-out object met inside an untyped collection (fields of a left-out kind, or holding
    ''' one, are not written at all) is written as a marker that reads back as DBNull.Value; the
    ''' serializer takes Nothing from a reference as not yet resolved.
    ''' </summary>
    Friend Class LeftOutSurrogate
        Implements ISerializationSurrogate

        Public Sub GetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializationSurrogate.GetObjectData
            info.SetType(GetType(LeftOutMarker))
        End Sub

        Public Function SetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext, ByVal selector As ISurrogateSelector) As Object Implements ISerializationSurrogate.SetObjectData
            Return Nothing
        End Function

    End Class

    <Serializable()> _
    Friend Class LeftOutMarker
        Implements IObjectReference

        Public Function GetRealObject(ByVal context As StreamingContext) As Object Implements IObjectReference.GetRealObject
            Return DBNull.Value
        End Function

    End Class

    ''' <summary>
    ''' Finds the stored types in the assemblies already loaded (by simple name, any version), so a
    ''' plug-in loaded from its own folder reads its own library.
    ''' </summary>
    Friend Class LoadedAssemblyBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Return Type.GetType(typeName & ", " & assemblyName, AddressOf FindAssembly, Nothing, True)
        End Function

        Private Shared Function FindAssembly(ByVal name As AssemblyName) As Assembly
            For Each a As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If String.Equals(a.GetName().Name, name.Name, StringComparison.OrdinalIgnoreCase) Then Return a
            Next
            Return Assembly.Load(name)
        End Function

    End Class

End Namespace
