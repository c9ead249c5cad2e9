' Placeholder until the TBD stand-in is written.
Friend Module Placeholder
End Module
