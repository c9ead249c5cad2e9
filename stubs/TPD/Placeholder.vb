' Placeholder until the TPD stand-in is written.
Friend Module Placeholder
End Module
