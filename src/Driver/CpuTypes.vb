' Names the CPU types the driver tells apart, numbered from zero in declaration order.
Namespace Driver
Public Enum CpuTypes
    S7_300_400
    S7_1200
    S7_200
    Logo
End Enum
End Namespace
