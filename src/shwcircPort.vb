' Models a solar hot water circuit in which a pump circulates fluid between an SHW panel and a
' port on another component, and exports that loop to a TPD plant room. The CircuitLength setter
' derives the panel and port pressure drops and the pump's peak pressure, so SHWPanel, Port and
' Pump must be assigned first. Clone and Serialise rebuild the parts and set the panel's Circuit
' back-link, which Clear removes. A nested circuit defers Components and Clear to its Parent.
Imports TPD
Public Class shwcircPort
   Inherits BaseCircuit
   Private SHWField As SHWPanel = Nothing
   Private PumpField As compPump = Nothing
   Private PortField As compPort = Nothing
   Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager
   ''' <summary>
   ''' Only the pump is created here, with efficiency 1.0; SHWPanel and Port stay Nothing until they
   ''' are assigned.
   ''' </summary>
   Public Sub New()
      MyBase.New()

      Name = rm.GetString("LBL_NewSHWCircuit")
      PumpField = New compPump
      PumpField.Efficiency = 1.0

   End Sub

   Public Overrides ReadOnly Property Components() As ObjectModel.Collection(Of compBase)
      Get
         If Parent IsNot Nothing Then
            Return Parent.Components
         End If
         Return MyBase.Components
      End Get
   End Property

   Public Overrides ReadOnly Property Type() As TPDx.tpdxEnums.CircuitType
      Get
         Return CircuitType.SHW_Port
      End Get
   End Property

   Public Overrides Sub Clear()
      If Parent IsNot Nothing Then
         Parent.Clear()
      Else
         ' Unlinks the panel and removes it from the project's renewables; SHWPanel must be
         ' non-null here.
         SHWPanel.Circuit = Nothing
         If (TheProject.Plantroom.Renewables.Contains(SHWPanel)) Then
            TheProject.Plantroom.Renewables.Remove(SHWPanel)
         End If
         SHWPanel = Nothing
      End If
   End Sub

   <ComponentModel.Browsable(False)> Public Overrides ReadOnly Property GroupTypes() As Integer
      Get
         Dim res As Integer = 0
         res += 4
         Return res
      End Get
   End Property

   <OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")> Public Overrides Property CircuitLength As Double
      Get
         Return MyBase.CircuitLength
      End Get
      Set(value As Double)
         MyBase.CircuitLength = value
         ' For a length of 40 the panel drop is 17 + 10 = 27 and the port's drop is 25, giving the
         ' pump a peak pressure of (27 + 25) / 0.712, about 73.0.
         SHWPanel.DesignPressureDrop = 17 + CircuitLength / 4
         Port.PressureDrop = 25
         Pump.PeakPressure = (SHWPanel.DesignPressureDrop + Port.PressureDrop) / 0.712
      End Set
   End Property
   <OurCategory("LBL_Components")> Public Property Port As compPort
      Get
         Return PortField
      End Get
      Set(ByVal value As compPort)
         PortField = value
      End Set
   End Property
   <OurCategory("LBL_Components"), OurDisplayName("LBL_Pump")> Public Property Pump As compPump
      Get
         Return PumpField
      End Get
      Set(ByVal value As compPump)
         PumpField = value
      End Set
   End Property

   <OurDisplayName("LBL_SHWPanel"), OurCategory("LBL_Components")> Public Property SHWPanel As SHWPanel
      Get
         Return SHWField
      End Get
      Set(ByVal value As SHWPanel)
         SHWField = value
      End Set
   End Property

   ''' <summary>
   ''' Exports nothing when the panel has no TPD object yet.
   ''' </summary>
   Public Overrides Sub Export(plnt As TPD.PlantRoom, offset As System.Drawing.Point)
      If SHWPanel.TPDObject Is Nothing Then
         Return
      End If
      Dim pmp As TPD.Pump = Pump.Export(plnt, True)
      ' The port is a connection point on its parent's existing TPD object, so only the pump is
      ' exported here.
      Dim portComp As TPD.PlantComponent = Port.Parent.TPDObject
      Dim panel As TPD.SolarPanel = SHWPanel.TPDObject

      pmp.SetPosition(offset.X + 100, offset.Y + 200)

      panel.SetPosition(offset.X + 100, offset.Y + 260)
      panel.SetDirection(CType(1, TPD.tpdDirection))
      ' Closes a loop: from the panel to the pump, from the pump into the parent's port, and from
      ' that same port back to the panel.
      plnt.AddPipe(panel, 1, pmp, 1)
      plnt.AddPipe(pmp, 1, portComp, Port.PortNumber)
      plnt.AddPipe(portComp, Port.PortNumber, panel, 1)
   End Sub

   Public Overrides Function Clone(srcs As Dictionary(Of FuelSource, FuelSource), renews As Generic.Dictionary(Of Renewable, Renewable), grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
      Dim res As New shwcircPort
      res.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
      res.Name = Name
      ' The panel comes from renews, which must contain this circuit's panel, and is linked back
      ' to the copy. SHWPanel, Pump and Port are all set before CircuitLength because its setter
      ' uses them.
      res.SHWPanel = renews(SHWPanel)
      res.SHWPanel.Circuit = res
      res.Pump = Pump.Clone(Nothing, srcs, Nothing, Nothing)
      res.Port = Port.Clone()
      res.CircuitLength = CircuitLength
      Return res
   End Function

   Public Sub SetSHW(ByVal y As SHWPanel)
      SHWField = y
   End Sub

   Public Overrides Sub Serialise(node As XmlWrapper)
      MyBase.Serialise(node)
      ' The panel is saved against the project's renewables rather than inline, with SetSHW as the
      ' callback that assigns the field; after reading, the panel is linked back to this circuit.
      node.SerialiseIndex(Of Renewable)("SHW", TheProject.Plantroom.Renewables, SHWField, AddressOf SetSHW)
      node.Serialise(Of compPump)("Pump", PumpField)
      node.Serialise(Of compPort)("Port", PortField)
      If node.Type = XmlWrapper.WRType.Read Then
         SHWField.Circuit = Me
      End If
   End Sub
End Class
