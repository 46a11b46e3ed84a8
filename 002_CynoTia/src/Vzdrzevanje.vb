''' <summary>
''' Maintenance dialog of one row (SifrantPrintanje): a Splosna under its own class name.
''' </summary>
Public Class Vzdrzevanje
    Inherits Splosna
End Class
