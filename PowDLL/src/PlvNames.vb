Partial Public Class PowderFileTypes
    ''' <summary>Library version text that the PLV writer puts on the header's first line.</summary>
    Private Shared ReadOnly VersionID As String = GetType(PowderFileTypes).Assembly.GetName().Version.ToString()

    Partial Private Structure filePLV
        ' Markers and keys of the PLV header: the writer writes them, the reader looks for them.
        ''' <summary>First word of the header's first line; a first line holding it selects the keyed header.</summary>
        Const PlvMarker As String = "PLV"
        ''' <summary>Start of the Alpha1 line.</summary>
        Const Alpha1Key As String = "alpha1 ="
        ''' <summary>Start of the Alpha2 line.</summary>
        Const Alpha2Key As String = "alpha2 ="
        ''' <summary>Start of the ratio line.</summary>
        Const RatioKey As String = "ratio ="
        ''' <summary>Token that comes before a header value ("alpha1 = 1.540560 rad").</summary>
        Const ValueMarker As String = "="
        ''' <summary>Last header line; the angle/intensity pairs follow it.</summary>
        Const LastHeaderLine As String = "fixed format for xystep"
    End Structure
End Class
