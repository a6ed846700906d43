Option Strict Off
Option Explicit On
''' <summary>
''' Constants shared by the drawing helpers.
''' </summary>
Module EDRDrawHelper
    'Ends of an arrow, read at indices 1 and 2
    Public Const CONNECTION_EDGE_START As Short = 1
    Public Const CONNECTION_EDGE_END As Short = 2
    'Nozzle types
    Public Const NOZZLE_TYPE_INLET As Short = 1
    Public Const NOZZLE_TYPE_OUTLET As Short = 2
End Module
