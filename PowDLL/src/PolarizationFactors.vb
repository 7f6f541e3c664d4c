''' <summary>Lorentz-polarisation factor of the XY writer.</summary>
Friend NotInheritable Class LorentzPolarization
    ''' <summary>The two coefficients a, b of the polarisation term a + b·cos²2θ (unpolarised beam, no monochromator: 1 + cos²2θ).</summary>
    Public Const ConstantCoefficient As Double = 1.0
    Public Const CosSquaredCoefficient As Double = 1.0
End Class
