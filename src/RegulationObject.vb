''' <summary>
''' Serialisable base class whose Clone returns Nothing and whose Serialise writes nothing unless
''' overridden.
''' </summary>
Public Class RegulationObject
    Implements IXmlSerialise

    Public Overridable Function Clone() As RegulationObject
        Return Nothing
    End Function

    Public Overridable Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
    End Sub
End Class
