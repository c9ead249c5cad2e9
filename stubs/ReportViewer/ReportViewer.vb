' Stand-in for the report viewer control (Microsoft.Reporting.WinForms): keeps the report name, data sources and parameters it is given and draws only its border and the report's name.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.Reporting.WinForms

    Public Class ReportViewer
        Inherits UserControl

        Private ReadOnly LocalReportField As New LocalReport

        Public Sub New()
            Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
            Me.BackColor = SystemColors.Window
        End Sub

        Public ReadOnly Property LocalReport As LocalReport
            Get
                Return LocalReportField
            End Get
        End Property

        ''' <summary>
        ''' These flags are only stored here and change nothing on screen; in the real viewer they
        ''' show or hide parts of the toolbar.
        ''' </summary>
        Public Property ShowBackButton As Boolean = True
        Public Property ShowContextMenu As Boolean = True
        Public Property ShowCredentialPrompts As Boolean = True
        Public Property ShowDocumentMapButton As Boolean = True
        Public Property ShowExportButton As Boolean = True
        Public Property ShowFindControls As Boolean = True
        Public Property ShowPageNavigationControls As Boolean = True
        Public Property ShowParameterPrompts As Boolean = True
        Public Property ShowPrintButton As Boolean = True
        Public Property ShowProgress As Boolean = True
        Public Property ShowPromptAreaButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ShowStopButton As Boolean = True
        Public Property ShowToolBar As Boolean = True
        Public Property ShowZoomControl As Boolean = True

        ''' <summary>
        ''' Draws the control again with the report's present name.
        ''' </summary>
        Public Sub RefreshReport()
            ' Only repaints the border and name; the real RefreshReport processes and renders the
            ' report with its data sources and parameters.
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim bounds As New Rectangle(0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, bounds)
            TextRenderer.DrawText(e.Graphics, LocalReportField.DisplayName, Me.Font, bounds, SystemColors.GrayText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
        End Sub

    End Class

    Public Class LocalReport
        Private ParametersField As New List(Of ReportParameter)

        Public Property ReportEmbeddedResource As String = ""

        Public ReadOnly Property DataSources As New ReportDataSourceCollection

        Public Sub SetParameters(ByVal parameters As IEnumerable(Of ReportParameter))
            ParametersField = New List(Of ReportParameter)(parameters)
        End Sub

        ''' <summary>
        ''' The embedded resource's name without namespace and extension, e.g. "rptGraphCOP".
        ''' </summary>
        Friend ReadOnly Property DisplayName As String
            Get
                Dim name As String = If(ReportEmbeddedResource, "")
                If name.EndsWith(".rdlc", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - 5)
                Return name.Substring(name.LastIndexOf("."c) + 1)
            End Get
        End Property
    End Class

    Public Class ReportDataSourceCollection
        Inherits Collection(Of ReportDataSource)
    End Class

    Public Class ReportDataSource
        Public Sub New()
            Me.Name = ""
        End Sub

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class ReportParameter
        Private ReadOnly NameField As String
        Private ReadOnly ValueField As String

        ''' <summary>
        ''' Unlike the real ReportParameter, which exposes Name and Values, this one keeps its
        ''' arguments where nothing can read them back.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As String)
            NameField = name
            ValueField = value
        End Sub
    End Class

End Namespace
