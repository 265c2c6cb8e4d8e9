''' <summary>
''' Groups twenty-nine Double values as public fields with no methods or validation, so any code
''' holding an instance reads and writes them directly, in any order. Every field starts at 0.0 on
''' construction, and ComVisible(False) keeps the class hidden from COM clients.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class CGBClass

    Public a As Double = 0.0
    Public a_prime As Double = 0.0
    Public L1 As Double = 0.0
    Public L2 As Double = 0.0
    Public N As Double = 0.0
    Public AAA As Double = 0.0
    Public BBB As Double = 0.0
    Public CCC As Double = 0.0
    Public DDD As Double = 0.0
    Public b As Double = 0.0
    Public k As Double = 0.0
    Public Kr As Double = 0.0
    Public e1m As Double = 0.0
    Public e2m As Double = 0.0
    Public e1b As Double = 0.0
    Public e2b As Double = 0.0
    Public mu As Double = 0.0
    Public w As Double = 0.0
    Public alpha_1 As Double = 0.0
    Public alpha_2 As Double = 0.0
    Public beta_1 As Double = 0.0
    Public beta_2 As Double = 0.0
    Public g0 As Double = 0.0
    Public g1 As Double = 0.0
    Public g2 As Double = 0.0
    Public d1 As Double = 0.0
    Public d2 As Double = 0.0
    Public ddg As Double = 0.0
    Public Tzero As Double = 0.0

End Class
