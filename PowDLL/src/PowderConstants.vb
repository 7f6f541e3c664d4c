Namespace PowderDFile
    ''' <summary>
    ''' X-ray constants shared by the writers: K-alpha1/K-alpha2 wavelengths in Å (the values of the
    ''' program's wavelength presets), the K-alpha2/K-alpha1 intensity ratio and the angle factors.
    ''' </summary>
    Public Module PowderConstants
        Public Const CuKa1 As Double = 1.54056
        Public Const CuKa2 As Double = 1.54439
        Public Const CoKa1 As Double = 1.78897
        Public Const CoKa2 As Double = 1.79285
        Public Const FeKa1 As Double = 1.93604
        Public Const FeKa2 As Double = 1.93998
        Public Const CrKa1 As Double = 2.2897
        Public Const CrKa2 As Double = 2.29361
        Public Const MoKa1 As Double = 0.7093
        Public Const MoKa2 As Double = 0.71359
        Public Const KaRatio As Single = 0.5
        ''' <summary>Degrees to radians.</summary>
        Public Const DTR As Double = Math.PI / 180
        ''' <summary>Radians to degrees.</summary>
        Public Const RTD As Double = 180 / Math.PI
    End Module
End Namespace
