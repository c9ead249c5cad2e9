' Placeholder until the TSD stand-in is written.
Friend Module Placeholder
End Module
