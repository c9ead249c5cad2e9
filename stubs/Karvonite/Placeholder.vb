' Placeholder until the Karvonite stand-in is written.
Friend Module Placeholder
End Module
