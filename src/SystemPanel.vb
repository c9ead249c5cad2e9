' Shows a system diagram in a PictureBox and lets the user hover over and click its components,
' overlaying a bitmap for each component taken from embedded resources. SetSystemImage, or the
' Components setter when no base exists yet, stores the diagram as _imgBase. Init copies _imgBase
' into _imgSystem, draws the persistent overlays on the copy and displays it. Hover highlights go
' onto a further copy, _imgTemp, and only while nothing is selected. A click selects the first
' component under the pointer, or clears the selection, and calls Init again. Hit tests remove the
' centring offsets Xoffset and Yoffset from the mouse position before comparing it with component
' locations.
Option Explicit On

#Region " Imports Statements "
Imports System
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Size
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Control

#End Region

''' <summary>
''' Picture box that shows a system diagram whose components can be highlighted and selected with the mouse.
''' </summary>
''' <remarks></remarks>
<ComVisible(False)> _
Partial Public Class SystemPanel
    Inherits PictureBox

#Region " Private Variables "
    ''' <summary>
    ''' Diagram with no overlays. Every rebuild starts from a clone of it, so overlays never build
    ''' up across calls to Init.
    ''' </summary>
    Private _imgBase As Image
    ''' <summary>
    ''' Base diagram plus the overlays drawn by Init. PointerMove puts this image back when the
    ''' pointer leaves every component.
    ''' </summary>
    Private _imgSystem As Image
    ''' <summary>
    ''' Short-lived hover copy. DrawComponent checks whether Image is this object to tell that a
    ''' highlight is already showing.
    ''' </summary>
    Private _imgTemp As Image
    Private _components As Collection(Of Component)
    ''' <summary>
    ''' While this is set, PointerMove returns at once, so hover highlighting is switched off until
    ''' a click on empty space or the property clears it.
    ''' </summary>
    Private _selectedComponent As Component
    ''' <summary>
    ''' Half the spare space between the control and the base image. A 501 pixel wide control
    ''' holding a 400 pixel image gives (101)/2 = 50.5, and CInt rounds that to even, so the result
    ''' is 50.
    ''' </summary>
    Private Xoffset As Integer
    Private Yoffset As Integer
#End Region

#Region " Enums "
    ''' <summary>
    ''' Unassigned matches no case in Image or BaseImage, so those properties look up a resource
    ''' named after the namespace alone.
    ''' </summary>
    <ComVisible(False)> _
    Public Enum ComponentType
        Unassigned = 0
        FanCoil = 1
        Exchanger = 2
        Optimiser = 3
        Damper = 4
        HeatingCoil = 5
        CoolingCoil = 6
        Zone = 7
    End Enum

    ''' <summary>
    ''' Chooses the rotation or mirroring that GetImage applies to every bitmap of the component.
    ''' </summary>
    <ComVisible(False)> _
    Public Enum ComponentDirection
        Left2Right
        Right2Left
        Top2Bottom
        Bottom2Top
    End Enum
#End Region

#Region " Nested classes "

    ''' <summary>
    ''' One element of the diagram. It holds a position in base-image pixels, a type that picks its
    ''' bitmaps, a direction that orients them, and the Redraw and Sized flags that Init reads.
    ''' </summary>
    <ComVisible(False)> _
    Public Class Component
#Region " Private Variables "
        Private _type As ComponentType
        Private _location As Drawing.Point
        Private _sized As Boolean
        Private _name As String
        Private _direction As ComponentDirection
        Private _redraw As Boolean
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Highlight bitmap for the type. Each read goes through GetImage and decodes a new Bitmap,
        ''' so Init reads it several times and gets several separate images.
        ''' </summary>
        Public ReadOnly Property Image() As Image
            Get
                Dim strImage As String = ""
                Select Case _type
                    Case ComponentType.CoolingCoil
                        strImage = "comp_coolcoil_sel.png"
                    Case ComponentType.HeatingCoil
                        strImage = "comp_heatcoil_sel.png"
                    Case ComponentType.Damper
                        strImage = "comp_damper_sel.png"
                    Case ComponentType.Exchanger
                        strImage = "comp_exchanger_sel.png"
                    Case ComponentType.Optimiser
                        strImage = "comp_optimiser_sel.png"
                    Case ComponentType.FanCoil
                        strImage = "comp_fancoil_sel.png"
                    Case ComponentType.Zone
                        strImage = "comp_zone_sel.png"
                    Case ComponentType.Unassigned
                        'do nothing
                End Select
                Return GetImage(strImage)
            End Get
        End Property

        ''' <summary>
        ''' Marker for the Sized flag. Like the other images it is rotated or flipped to match
        ''' Direction.
        ''' </summary>
        Public ReadOnly Property SizeImage() As Image
            Get
                If (Sized = True) Then
                    Return GetImage("sized_true.png")
                Else
                    Return GetImage("sized_false.png")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Typed as Object, so the getter returns the enum boxed, and the setter converts with
        ''' CType, which throws for values that cannot convert to ComponentDirection.
        ''' </summary>
        Public Property Direction() As Object
            Get
                Return _direction
            End Get
            Set(ByVal Value As Object)
                _direction = CType(Value, ComponentDirection)
            End Set
        End Property

        ''' <summary>
        ''' The setter converts with CBool, so strings such as "True" or numbers are accepted, and
        ''' anything CBool cannot convert throws.
        ''' </summary>
        Public Property Redraw() As Object
            Get
                Return _redraw
            End Get
            Set(ByVal Value As Object)
                _redraw = CBool(Value)
            End Set
        End Property

#End Region

#Region " Private Functions "
        ''' <summary>
        ''' Adds the Component type's namespace to the front of a bare file name, reads that
        ''' manifest resource from the assembly, and returns Nothing when no resource has that name.
        ''' Otherwise it orients the bitmap: Right2Left mirrors it horizontally, Top2Bottom turns it
        ''' 90 degrees and Bottom2Top 270 degrees. Those two turns swap width and height, and Init
        ''' and OverComponent read the swapped sizes.
        ''' </summary>
        Private Function GetImage(ByVal _path As String) As Image
            Dim _img As Image = Nothing

            If Not (_path.StartsWith(Me.GetType.Namespace)) Then
                _path = Me.GetType.Namespace & "." & _path
            End If

            Dim strmImage As Stream = Me.GetType.Assembly.GetManifestResourceStream(_path)
            If Not (strmImage Is Nothing) Then
                Dim bmp As Bitmap = New Bitmap(strmImage)
                If Not bmp Is Nothing Then
                    _img = bmp
                    ' Left at its default, RotateNoneFlipNone, if _direction holds a value the
                    ' Select does not list.
                    Dim flipType As RotateFlipType
                    Select Case _direction
                        Case ComponentDirection.Left2Right
                            flipType = RotateFlipType.RotateNoneFlipNone
                        Case ComponentDirection.Right2Left
                            flipType = RotateFlipType.RotateNoneFlipX
                        Case ComponentDirection.Bottom2Top
                            flipType = RotateFlipType.Rotate270FlipNone
                        Case ComponentDirection.Top2Bottom
                            flipType = RotateFlipType.Rotate90FlipNone
                    End Select
                    _img.RotateFlip(flipType)
                End If
            End If
            Return _img
        End Function
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Defaults shared by the constructors: the direction is Left2Right, Redraw is False unless
        ''' passed in, and Sized always starts as False.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As ComponentType, ByVal location As Drawing.Point)
            _name = name
            _type = type
            _location = location
            _direction = ComponentDirection.Left2Right
            _redraw = False
        End Sub

        Public Sub New(ByVal name As String, ByVal type As ComponentType, ByVal location As Drawing.Point, ByVal redraw As Boolean)
            _name = name
            _type = type
            _location = location
            _direction = ComponentDirection.Left2Right
            _redraw = redraw
        End Sub

        Public Sub New(ByVal name As String, ByVal type As ComponentType, ByVal location As Drawing.Point, ByVal direction As ComponentDirection)
            _name = name
            _type = type
            _location = location
            _direction = direction
            _redraw = False
        End Sub

        Public Sub New(ByVal name As String, ByVal type As ComponentType, ByVal location As Drawing.Point, ByVal direction As ComponentDirection, ByVal redraw As Boolean)
            _name = name
            _type = type
            _location = location
            _direction = direction
            _redraw = redraw
        End Sub
#End Region

#Region " Public Properties "
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property Type() As ComponentType
            Get
                Return _type
            End Get
            Set(ByVal value As ComponentType)
                _type = value
            End Set
        End Property

        Public Property Location() As Drawing.Point
            Get
                Return _location
            End Get
            Set(ByVal value As Drawing.Point)
                _location = value
            End Set
        End Property

        ''' <summary>
        ''' Only decides which marker SizeImage returns. Setting it redraws nothing until Init runs.
        ''' </summary>
        Public Property Sized() As Boolean
            Get
                Return _sized
            End Get
            Set(ByVal value As Boolean)
                _sized = value
            End Set
        End Property

        ''' <summary>
        ''' Unhighlighted bitmap. Init paints it only for components whose Redraw flag is set.
        ''' </summary>
        Public ReadOnly Property BaseImage() As Image
            Get
                Dim strImage As String = ""
                Select Case _type
                    Case ComponentType.CoolingCoil
                        strImage = "comp_coolcoil.png"
                    Case ComponentType.HeatingCoil
                        strImage = "comp_heatcoil.png"
                    Case ComponentType.Damper
                        strImage = "comp_damper.png"
                    Case ComponentType.Exchanger
                        strImage = "comp_exchanger.png"
                    Case ComponentType.Optimiser
                        strImage = "comp_optimiser.png"
                    Case ComponentType.FanCoil
                        strImage = "comp_fancoil.png"
                    Case ComponentType.Zone
                        strImage = "comp_zone.png"
                    Case ComponentType.Unassigned
                        'do nothing
                End Select
                Return GetImage(strImage)
            End Get
        End Property
#End Region
    End Class
#End Region


#Region " Public Properties "
    ''' <summary>
    ''' The setter rebuilds the image at once through Init. Setting Nothing removes the highlight
    ''' and turns hover back on.
    ''' </summary>
    Public Property SelectedComponent() As Component
        Get
            Return (_selectedComponent)
        End Get
        Set(ByVal value As Component)
            _selectedComponent = value
            Init()
        End Set
    End Property

    ''' <summary>
    ''' Takes the current Image as the base only when no base exists yet, so the diagram must be in
    ''' Image before this is assigned. The setter does not call Init.
    ''' </summary>
    Public Property Components() As Collection(Of Component)
        Get
            Return _components
        End Get
        Set(ByVal value As Collection(Of Component))
            _components = value
            If (_imgBase Is Nothing) Then
                _imgBase = Image
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing is ignored. Otherwise the image becomes the new base and is shown bare until Init
    ''' draws the overlays.
    ''' </summary>
    Public Sub SetSystemImage(ByVal _image As Image)
        If (_image Is Nothing) Then Exit Sub

        _imgBase = _image
        Image = _image
    End Sub

    ''' <summary>
    ''' Keeps the hit-test offsets in line with the control size. It does nothing until a base image
    ''' exists.
    ''' </summary>
    Private Sub SystemPanel_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SizeChanged
        If (_imgBase Is Nothing) Then Exit Sub

        Xoffset = CInt((Width - _imgBase.Width) / 2)
        Yoffset = CInt((Height - _imgBase.Height) / 2)
    End Sub

    ''' <summary>
    ''' Rebuilds the displayed image from the base: clone, recompute offsets, draw each component's
    ''' overlays in collection order, then show the result. Any exception is caught and ignored, so
    ''' a failed rebuild leaves the earlier image on screen.
    ''' </summary>
    Public Sub Init()
        Try
            If (_imgBase Is Nothing) Then Exit Sub

            _imgSystem = CType(_imgBase.Clone, Image)
            Dim g As Graphics = Graphics.FromImage(_imgSystem)
            Xoffset = CInt((Width - _imgBase.Width) / 2)
            Yoffset = CInt((Height - _imgBase.Height) / 2)

            If Not (_components Is Nothing) Then
                Dim p As Point
                For Each cpn As Component In _components
                    p = cpn.Location
                    ' Drawn before the highlight so the selection image lands on top of the base
                    ' bitmap.
                    If (cpn.Redraw) Then
                        g.DrawImage(cpn.BaseImage, p.X, p.Y, cpn.BaseImage.Width, cpn.BaseImage.Height)
                    End If
                    If (cpn Is _selectedComponent) Then
                        g.DrawImage(cpn.Image, p.X, p.Y, cpn.Image.Width, cpn.Image.Height)
                    End If
                    ' The marker starts at the bottom-right corner of the highlight image and is
                    ' then moved back by type and direction. A FanCoil pointing Left2Right at
                    ' (100,40) with a 60x30 image goes to (160,70), then to (145,55).
                    p.X += cpn.Image.Width
                    p.Y += cpn.Image.Height
          

                    ' Top2Bottom fan coils, zones and coils get no shift, so their marker stays at
                    ' that corner. Exchangers, optimisers and dampers only move up 15.
                    Select Case cpn.Type
                        Case ComponentType.FanCoil
                            Select Case cpn.Direction
                                Case ComponentDirection.Left2Right
                                    p.X -= 15
                                    p.Y -= 15
                                Case ComponentDirection.Right2Left
                                    p.X -= 55
                                    p.Y -= 15
                                Case ComponentDirection.Top2Bottom
                                Case ComponentDirection.Bottom2Top
                                    p.X -= 15
                                    p.Y -= 55
                            End Select
                        Case ComponentType.Exchanger, ComponentType.Optimiser
                            p.X -= 0
                            p.Y -= 15
                        Case ComponentType.Damper
                            p.X -= 0
                            p.Y -= 15

            
                    End Select
              

                    ' Drawn for every component, whether or not it is selected.
                    g.DrawImage(cpn.SizeImage, p.X, p.Y, cpn.SizeImage.Width, cpn.SizeImage.Height)

                Next
            End If
            ' The Graphics is released before the clone is shown and the control is repainted.
            g.Dispose()
            Image = _imgSystem
            Refresh()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Highlights the first component in collection order that lies under the pointer. If none does
    ''' and a highlight is showing, _imgSystem is restored.
    ''' </summary>
    Private Sub PointerMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
        If (Components Is Nothing) Then Exit Sub
        If (Image Is Nothing) Then Exit Sub
        If Not (_selectedComponent Is Nothing) Then Exit Sub

        Dim p As Point = e.Location
        Dim B As Boolean = False

        For Each cpn As Component In _components
            If (OverComponent(cpn, p)) Then
                DrawComponent(cpn)
                B = True
                Exit For
            End If
        Next

        If (Not B) And (Not Image Is _imgSystem) Then
            Image = _imgSystem
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' _point is a structure passed ByVal, so subtracting the offsets changes only the local copy.
    ''' The comparisons are strict, so edge pixels do not count: with Xoffset 50, X 100 and width
    ''' 60, only mouse X values 151 to 209 hit.
    ''' </summary>
    Private Function OverComponent(ByVal _component As Component, ByVal _point As Point) As Boolean
        _point.X -= Xoffset
        _point.Y -= Yoffset
        If (_point.X > _component.Location.X) And (_point.X < _component.Location.X + _component.Image.Width) And (_point.Y > _component.Location.Y) And (_point.Y < _component.Location.Y + _component.Image.Height) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no collection or no match. With duplicate names, the first one
    ''' in collection order is returned.
    ''' </summary>
    Public Function GetComponentByName(ByVal _name As String) As Object
        Dim cpn As Component = Nothing
        If (_components Is Nothing) Then Exit Function

        For Each _cpn As Component In _components
            If (_cpn.Name = _name) Then
                cpn = _cpn
                Exit For
            End If
        Next

        Return cpn
    End Function

    ''' <summary>
    ''' Draws the highlight on a copy of _imgSystem. While that copy is showing, later calls return
    ''' at once, so the highlight only moves after PointerMove restores _imgSystem.
    ''' </summary>
    Private Sub DrawComponent(ByVal _component As Component)
        If (Image Is _imgTemp) Then Exit Sub

        _imgTemp = CType(_imgSystem.Clone, Image)
        Dim g As Graphics = Graphics.FromImage(_imgTemp)
        g.DrawImage(_component.Image, _component.Location.X, _component.Location.Y, _component.Image.Width, _component.Image.Height)
        Image = _imgTemp
        Refresh()
    End Sub

    ''' <summary>
    ''' Works even when something is already selected. A click away from every component sets the
    ''' selection to Nothing. Init then redraws either way.
    ''' </summary>
    Private Sub ClickComponent(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseClick
        If (Image Is Nothing) Then Exit Sub
        If (Components Is Nothing) Then Exit Sub

        Dim _cpn As Component = Nothing
        For Each cpn As Component In _components
            If (OverComponent(cpn, e.Location)) Then
                _cpn = cpn
                Exit For
            End If

        Next

        _selectedComponent = _cpn
        Init()
    End Sub
#End Region

End Class
