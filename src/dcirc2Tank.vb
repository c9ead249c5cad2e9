' Models a domestic hot water circuit made of two tanks in series, a pump and a DHW group, and
' exports it to a TPD plant room. The CircuitLength setter derives design pressure drops and the
' pump's peak pressure from the length, so both tanks, the pump and DHWGroup must be assigned
' before it runs. Export lays the parts out as a chain of pipes between two new junctions. Clone
' and Serialise rebuild the same parts and restore the group's Circuit back-link, which Clear
' removes. A circuit with a Parent defers Components and Clear to that parent.
Imports TPD

Public Class dcirc2Tank
   Inherits BaseCircuit
   Private PrimaryTankField As compTank = Nothing
   Private SecondaryTankField As compTank = Nothing
   Private PumpField As compPump = Nothing
   Private DHWGroupField As DHWGroup = Nothing

   Private rm As System.Resources.ResourceManager = My.Resources.Resources.ResourceManager
   ''' <summary>
   ''' Creates both tanks with localized names and a pump; DHWGroup stays Nothing until it is set
   ''' through the property, Clone or Serialise.
   ''' </summary>
   Public Sub New()
      MyBase.New()

      NAme = rm.GetString("LBL_NewDHWCircuit")
      PrimaryTankField = New compTank
      SecondaryTankField = New compTank

      PrimaryTankField.Name = rm.GetString("LBL_PrimaryTank")
      SecondaryTankField.Name = rm.GetString("LBL_SecondaryTank")
      PumpField = New compPump

   End Sub

   Public Overrides ReadOnly Property Type() As TPDx.tpdxEnums.CircuitType
      Get
         Return CircuitType.D_2Tank
      End Get
   End Property

   ''' <summary>
   ''' A nested circuit shares its parent's component list instead of keeping its own.
   ''' </summary>
   Public Overrides ReadOnly Property Components() As ObjectModel.Collection(Of compBase)
      Get
         If Parent IsNot Nothing Then
            Return Parent.Components
         End If
         Return MyBase.Components
      End Get
   End Property

   ''' <summary>
   ''' With no parent, unlinks the group from this circuit and removes it from the project's DHW
   ''' groups, so the project no longer lists a group tied to a cleared circuit; a nested circuit
   ''' leaves this to its parent.
   ''' </summary>
   Public Overrides Sub Clear()
      If Parent IsNot Nothing Then
         Parent.Clear()
      Else
         If DHWGroup IsNot Nothing Then
            DHWGroup.Circuit = Nothing
            If (TheProject.Plantroom.DHWGroups.Contains(DHWGroup)) Then
               TheProject.Plantroom.DHWGroups.Remove(DHWGroup)
            End If
         End If
         DHWGroup = Nothing
      End If
   End Sub

   <ComponentModel.Browsable(False)> Public Overrides ReadOnly Property GroupTypes() As Integer
      Get
         Dim res As Integer = 0
         res += 4
         Return res
      End Get
   End Property
   <ComponentModel.Browsable(False)> Public Overrides Property CircuitLength As Double
      Get
         Return MyBase.CircuitLength
      End Get
      Set(value As Double)
         MyBase.CircuitLength = value

         ' Each tank gets a fixed drop of 25 and the group gets 17 plus a quarter of the length;
         ' the pump's peak pressure is their sum divided by 0.712. For a length of 40 the group
         ' gets 27 and the pump (25 + 25 + 27) / 0.712, about 108.1.
         PrimaryTank.DesignPressureDropTank = 25
         SecondaryTank.DesignPressureDropTank = 25
         DHWGroup.DesignPressureDrop = 17 + CircuitLength / 4
         Pump.PeakPressure = (PrimaryTank.DesignPressureDropTank + SecondaryTank.DesignPressureDropTank + DHWGroup.DesignPressureDrop) / 0.712
      End Set
   End Property
   ''' <summary>
   ''' String form of CircuitLength for the property grid, formatted and parsed by Converter as a
   ''' pipe length; setting it goes through the CircuitLength setter and repeats the pressure
   ''' calculation.
   ''' </summary>
   <OurDisplayName("LBL_CircuitLength"), OurCategory("LBL_Circuit")> Property CircuitLengthConv() As String
      Get
         Dim res As String = ""
         res = Converter.GetStringByValue(CircuitLength, TasConv.TasQuantity.ePipeLength, 0, -1)
         Return res
      End Get
      Set(ByVal value As String)
         Dim dvalue As Double
         dvalue = Converter.GetValueByString(value, TasConv.TasQuantity.ePipeLength, -1, 0)
         CircuitLength = dvalue
      End Set
   End Property

   <OurCategory("LBL_Components"), OurDisplayName("LBL_PrimaryTank")> Public Property PrimaryTank As compTank
      Get
         Return PrimaryTankField
      End Get
      Set(ByVal value As compTank)
         PrimaryTankField = value
      End Set
   End Property
   <OurCategory("LBL_Components"), OurDisplayName("LBL_SecondaryTank")> Public Property SecondaryTank As compTank
      Get
         Return SecondaryTankField
      End Get
      Set(ByVal value As compTank)
         SecondaryTankField = value
      End Set
   End Property
   <OurCategory("LBL_Components")> Public Property Pump As compPump
      Get
         Return PumpField
      End Get
      Set(ByVal value As compPump)
         PumpField = value
      End Set
   End Property

   <OurDisplayName("LBL_DHWGroup"), OurCategory("LBL_Components")> Public Property DHWGroup As DHWGroup
      Get
         Return DHWGroupField
      End Get
      Set(ByVal value As DHWGroup)
         DHWGroupField = value
      End Set
   End Property

   ''' <summary>
   ''' Exports the tanks and pump but reuses the group's existing TPD object, so DHWGroup.TPDObject
   ''' must already exist.
   ''' </summary>
   Public Overrides Sub Export(plnt As TPD.PlantRoom, offset As System.Drawing.Point)
      Dim j1 As TPD.PlantJunction = plnt.AddJunction
      Dim j2 As TPD.PlantJunction = plnt.AddJunction
      Dim tank1 As TPD.Tank
      Dim tank2 As TPD.Tank
      Dim grp As TPD.DHWGroup
      Dim pmp As TPD.Pump
      tank1 = PrimaryTank.Export(plnt, True)
      tank2 = SecondaryTank.Export(plnt, True)
      grp = DHWGroup.TPDObject
      pmp = Pump.Export(plnt, True)

      ' With offset (0, 0) the primary tank sits at (200, 0), the secondary tank below it at (200,
      ' 200), the pump at (300, 0) and the group at (400, 0).
      tank1.SetPosition(offset.X + 200, offset.Y)
      tank2.SetPosition(offset.X + 200, offset.Y + 200)
      pmp.SetPosition(offset.X + 300, offset.Y)
      grp.SetPosition(offset.X + 400, offset.Y)

      j1.SetPosition(offset.X + 220, offset.Y + 220)
      j2.SetPosition(offset.X + 360, offset.Y + 70)
      j1.SetDirection(CType(3, TPD.tpdDirection))
      j2.SetDirection(CType(1, TPD.tpdDirection))

      ' The pipes form a single chain on port 1 of each part: j1, secondary tank, primary tank,
      ' pump, group, j2.
      plnt.AddPipe(j1, 1, tank2, 1)
      plnt.AddPipe(tank2, 1, tank1, 1)
      plnt.AddPipe(tank1, 1, pmp, 1)
      plnt.AddPipe(pmp, 1, grp, 1)
      plnt.AddPipe(grp, 1, j2, 1)
   End Sub

   Public Overrides Function Clone(srcs As Dictionary(Of FuelSource, FuelSource), renews As Generic.Dictionary(Of Renewable, Renewable), grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
      Dim rregs As BRUKL_DHWCirc
      Dim res As New dcirc2Tank
      res.BRUKL_hvacMonitoring = Me.BRUKL_HVACMonitoring
      res.Name = Name
      ' The copy's group is looked up in grps, which must have this circuit's group as a key. It
      ' is assigned before CircuitLength because that setter writes to the group.
      res.DHWGroup = grps(DHWGroup)
      res.PrimaryTank = PrimaryTank.Clone(Nothing, srcs, Nothing, Nothing)
      res.SecondaryTank = SecondaryTank.Clone(Nothing, srcs, Nothing, Nothing)
      res.Pump = Pump.Clone(Nothing, srcs, Nothing, Nothing)
      res.CircuitLength = CircuitLength
      ' The copy's group gets a new regulations object that carries over only the source group's
      ' DHW type.
      rregs = DHWGroup.RegsObject
      Dim regs As New BRUKL_DHWCirc
      regs.DHWType = New BRUKLDHWType(rregs.DHWType.Type)
      res.DHWGroup.RegsObject = regs
      Return res
   End Function

   Public Sub SetDHWGroup(ByVal y As DHWGroup)
      DHWGroupField = y
   End Sub
   Public Overrides Sub Serialise(node As XmlWrapper)
      MyBase.Serialise(node)
      node.Serialise(Of compTank)("PrimaryTank", PrimaryTankField)
      node.Serialise(Of compTank)("SecondaryTank", SecondaryTankField)
      node.Serialise(Of compPump)("Pump", PumpField)
      ' The group is written against TheProject.Plantroom.DHWGroups rather than inline, with
      ' SetDHWGroup as the callback that assigns the field.
      node.SerialiseIndex(Of DHWGroup)("DHWGroup", TheProject.Plantroom.DHWGroups, DHWGroupField, AddressOf SetDHWGroup)
      ' After reading, the loaded group is linked back to this circuit, which reverses what Clear
      ' does.
      If node.Type = XmlWrapper.WRType.Read Then
         DHWGroupField.Circuit = Me
      End If
   End Sub
End Class
