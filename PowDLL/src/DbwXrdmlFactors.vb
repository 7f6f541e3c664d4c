Partial Public Class PowderFileTypes
    ''' <summary>DBW writer: the Cu to Mo conversion factor of its anode branches, the Mo/Cu K-alpha1 wavelength ratio.</summary>
    Private Const convCu2Mo As Double = MoKa1 / CuKa1
    ''' <summary>XRDML writer: cos²(2θM) of the monochromator in the Lorentz-polarisation factor (graphite 002 with Cu K-alpha, 2θM ≈ 26.6°).</summary>
    Private Const cosRad2ThetaM As Double = 0.8
End Class
