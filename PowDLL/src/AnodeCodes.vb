' Anode codes and intensity-transform selectors, compared with the Integer settings
' iAnodeTypeFrom/iAnodeTypeTo and itype. The values follow the program: anode from 0 Cu, 1 Co,
' 2 Fe, 3 Mo, 5 other (lAnodeTypeFromOther); anode to 0 Cu, 1 Co, 2 Fe; itype 0 Y, 1 sqrt(Y),
' 2 log(Y). Anodes the program does not offer get codes it never sets.

Namespace nsGlobalRoutines
    ''' <summary>XDD writer.</summary>
    Public Enum AnodeSource
        CuKA = 0
        CoKA = 1
        FeKA = 2
        Other = 5
        CrKA = 6
    End Enum
End Namespace

''' <summary>MDI writer.</summary>
Public Enum AnodeTypes
    Cu2Ka = 0
    Co = 1
    Fe = 2
    Mo = 3
    OtherType = 5
    Cr = 6
    Cu1Ka = 7
    CuKa = 8
End Enum

''' <summary>UXD writer.</summary>
Public Enum AnodeSubType
    Cu = 0
    Co = 1
    Mo = 3
    Other = 5
    Ag = 7
End Enum

Public Module TransformCodes
    ''' <summary>PLV writer.</summary>
    Public Const XRD As Integer = 1
    Public Const Gamma As Integer = 2
End Module

Partial Public Class PowderFileTypes
    ''' <summary>DAT and GSA writers.</summary>
    Public Enum AnodeType
        Cu = 0
        CuAno = 0
        Co = 1
        CoAno = 1
        Fe = 2
        FeAno = 2
        MoAno = 3
        Other = 5
        OtherAno = 5
        Cr = 6
    End Enum

    ''' <summary>PLV writer.</summary>
    Public Enum cAnodeId
        Cu = 0
        Co = 1
        Fe = 2
        Mo = 3
        OtherScat = 5
    End Enum

    ''' <summary>DBW writer.</summary>
    Public Enum TransformType
        aaXRD = 1
        d = 2
    End Enum

    Partial Public Class FileHeader
        ''' <summary>XY writer.</summary>
        Public Enum XType
            twoth_r = 1
            twoth_d = 2
        End Enum
    End Class

    Partial Public Class FileFormat
        ''' <summary>GSA writer.</summary>
        Public Enum InterpolationType
            PolyLinear = 1
            Polynomial = 2
        End Enum
    End Class
End Class
