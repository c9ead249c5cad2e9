' Placeholder until the EDSL.Controls stand-in is written.
Friend Module Placeholder
End Module
