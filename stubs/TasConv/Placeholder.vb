' Placeholder until the TasConv stand-in is written.
Friend Module Placeholder
End Module
