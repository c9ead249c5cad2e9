' Placeholder until the ReportViewer stand-in is written.
Friend Module Placeholder
End Module
