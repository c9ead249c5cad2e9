' The start: does the Systems host's part and no more. It opens the document given on the command
' line (or makes a new one), creates the wizard, hands it the document and launches it.
Imports System.IO

Namespace Example
    Public Module Program
        <STAThread()> _
        Public Sub Main(ByVal args() As String)
            ' A studio client name first: play that studio instead (Studio.vb).
            If args.Length > 0 AndAlso {"NPOStudio", "UKBRStudio"}.Contains(args(0)) Then Studio.Run(args) : Return
            Dim path As String
            Dim doc As New TPD.TPDDoc
            If args.Length > 0 Then
                path = System.IO.Path.GetFullPath(args(0))
                If Not doc.Open(path) Then
                    Console.Error.WriteLine("Cannot open " & path)
                    Environment.Exit(1)
                End If
            Else
                path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Untitled.tpd")
                doc.Create(path)
            End If

            Dim host As New TPDx.frmHost
            host.SetPointer(doc, path)
            AddFuelLibrary(host)
            host.Launch()
            ' The host keeps what the wizard wrote into its active document.
            doc.Save()
        End Sub

        ''' <summary>
        ''' The host's fuel library, which the fuel sources page offers. Its sources are saved data:
        ''' each keeps its GUID in every run, as a project finds its library sources by GUID.
        ''' </summary>
        Public Sub AddFuelLibrary(ByVal host As TPDx.frmHost)
            host.ClearCustomSources()
            host.AddCustomSource(New TPD.FuelSource With {.Name = "Natural Gas", .GUID = "{5C0F6A52-3D1E-4B7A-9A61-0E2C7B4D8F01}"})
            host.AddCustomSource(New TPD.FuelSource With {.Name = "Grid Supplied Electricity", .GUID = "{5C0F6A52-3D1E-4B7A-9A61-0E2C7B4D8F02}"})
            host.AddCustomSource(New TPD.FuelSource With {.Name = "Grid Displaced Electricity", .GUID = "{5C0F6A52-3D1E-4B7A-9A61-0E2C7B4D8F03}"})
        End Sub
    End Module
End Namespace
