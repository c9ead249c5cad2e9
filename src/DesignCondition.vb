' Holds one design condition (a name, a description, a kind and an hour range) for editing and
' saving, and links it to a TPD DesignConditionLoad on export. Only Standard conditions accept
' edits to name and hours; the other kinds keep the values given to the constructor. Once
' AlreadyExported is true, every setter and Export return without doing anything, so the flag
' freezes the object. Export either creates a new load in the energy centre or finds an existing
' one by name and kind, and stores the result in TPDObject. Serialise passes the fields through
' the wrapper under fixed names.
Imports System.ComponentModel
Imports TPD

Public Class DesignCondition
    Implements IXmlSerialise
    Private NameField As String = ""
    Private DescField As String = ""
    Private TypeField As Integer = 0
    Private StartHourField As Integer = 0
    Private EndHourField As Integer = 0
    ''' <summary>
    ''' Set by Export to the load it created or found. It stays Nothing if no cooling or heating day
    ''' with a matching name exists.
    ''' </summary>
    Private TPDObjectField As Object = Nothing
    Private isMultiField As Boolean = False
    Private AlreadyExportedField As Boolean = False
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    Public Property TPDObject() As Object
        Get
            Return TPDObjectField
        End Get
        Set(ByVal value As Object)
            TPDObjectField = value
        End Set
    End Property

    Public Sub New()
        TypeField = 0
    End Sub
    ''' <summary>
    ''' The kind is stored as an Integer. The constructor is the only way to give a non-Standard
    ''' condition its name and hours, because the setters ignore those values for other kinds.
    ''' </summary>
    Public Sub New(ByVal type As tpdxEnums.DesignConditionType, ByVal name As String, ByVal startHour As Integer, ByVal endHour As Integer)
        TypeField = type
        NameField = name
        StartHourField = startHour
        EndHourField = endHour
    End Sub
    <Browsable(False)> _
    Public Property IsMulti() As Boolean
        Get
            Return isMultiField
        End Get
        Set(ByVal value As Boolean)
            isMultiField = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property AlreadyExported() As Boolean
        Get
            Return AlreadyExportedField
        End Get
        Set(ByVal value As Boolean)
            AlreadyExportedField = value
        End Set
    End Property
    <CategoryAttribute("Design Condition")> _
    Public Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal y As String)
            ' Two guards apply here: an exported condition ignores all edits, and a non-Standard
            ' one keeps the name it was built with.
            If AlreadyExported Then Exit Property

            If TypeField = tpdxEnums.DesignConditionType.Standard Then NameField = y

        End Set
    End Property
    <CategoryAttribute("Design Condition")> _
    Public Property Description() As String
        Get
            Return DescField
        End Get
        Set(ByVal y As String)
            If AlreadyExported Then Exit Property

            DescField = y

        End Set
    End Property

    <CategoryAttribute("Design Condition")> _
    Public ReadOnly Property Type() As String
        Get
            Dim str As String = ""
            ' Maps the stored kind to a localised label from the resources. Any value not listed
            ' gives an empty string.
            Select Case TypeField
                Case tpdxEnums.DesignConditionType.Standard
                    str = rm.GetString("LBL_Standard")
                Case tpdxEnums.DesignConditionType.CoolingDay
                    str = rm.GetString("LBL_CoolingDesignDay")
                Case tpdxEnums.DesignConditionType.HeatingDay
                    str = rm.GetString("LBL_HeatingDesignDay")
                Case tpdxEnums.DesignConditionType.Imported
                    str = rm.GetString("LBL_Imported")
            End Select
            Return str
        End Get
    End Property
    Public ReadOnly Property TypeEnum() As tpdxEnums.DesignConditionType
        Get
            Return CType(TypeField, tpdxEnums.DesignConditionType)
        End Get
    End Property
    <CategoryAttribute("Design Condition")> _
    Public Property StartHour() As Integer
        Get
            Return StartHourField
        End Get
        Set(ByVal y As Integer)
            If AlreadyExported Then Exit Property

            If TypeField = tpdxEnums.DesignConditionType.Standard Then StartHourField = y

        End Set
    End Property
    <CategoryAttribute("Design Condition")> _
    Public Property EndHour() As Integer
        Get
            Return EndHourField
        End Get
        Set(ByVal y As Integer)
            If AlreadyExported Then Exit Property

            If TypeField = tpdxEnums.DesignConditionType.Standard Then EndHourField = y

        End Set
    End Property
    Public Function Clone() As DesignCondition
        ' Copies through the constructor so that non-Standard kinds keep their name and hours. The
        ' clone starts with AlreadyExported false, so setting Description takes effect. IsMulti,
        ' AlreadyExported and TPDObject are not copied.
        Dim newDC As New DesignCondition(CType(TypeField, tpdxEnums.DesignConditionType), NameField, StartHourField, EndHourField)
        newDC.Description = Description
        Return newDC
    End Function
    Public Sub Export(ByVal ec As EnergyCentre)
        ' Export does not set AlreadyExported itself. Once a caller sets it, later calls return
        ' here and leave TPDObject untouched.
        If AlreadyExported Then Exit Sub
        Dim dc As DesignConditionLoad = Nothing
        ' Imported has no case, so it falls through with no action and TPDObject keeps its current
        ' value.
        Select Case TypeEnum
            Case tpdxEnums.DesignConditionType.Standard
                dc = ec.AddDesignCondition()
                dc.Name = Name
                dc.Type = tpdDesignConditionType.tpdDC_Standard
                ' Both hours go to TPD one lower, so a StartHour of 1 and an EndHour of 24 are
                ' exported as 0 and 23.
                dc.StartHour = StartHour - 1
                dc.EndHour = EndHour - 1
                TPDObject = dc
            Case tpdxEnums.DesignConditionType.CoolingDay
                ' Cooling and heating days are never created here. The loop scans the energy
                ' centre's conditions from index 1 to the count and takes the first one whose name
                ' and TPD type both match.
                For i As Integer = 1 To ec.GetDesignConditionCount
                    Dim t As DesignConditionLoad = ec.GetDesignCondition(i)
                    If t.Name = Name And t.Type = tpdDesignConditionType.tpdDC_CoolingDay Then
                        dc = t
                        Exit For
                    End If
                Next
                TPDObject = dc
            Case tpdxEnums.DesignConditionType.HeatingDay
                For i As Integer = 1 To ec.GetDesignConditionCount
                    Dim t As DesignConditionLoad = ec.GetDesignCondition(i)
                    If t.Name = Name And t.Type = tpdDesignConditionType.tpdDC_HeatingDay Then
                        dc = t
                        Exit For
                    End If
                Next
                TPDObject = dc
        End Select
    End Sub
    ''' <summary>
    ''' These keys and their order must stay in step with data that has already been saved.
    ''' </summary>
    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise("Name", NameField)
        node.Serialise("Desc", DescField)
        node.Serialise("Type", TypeField)
        node.Serialise("StartHour", StartHourField)
        node.Serialise("EndHour", EndHourField)
        node.Serialise("isMulti", isMultiField)
        node.Serialise("AlreadyExported", AlreadyExportedField)
    End Sub
End Class
