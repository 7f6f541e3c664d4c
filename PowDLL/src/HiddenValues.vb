' STAND-IN, NOT THE REAL DATA. The library reads part of its own numbers and strings by position
' from tables that are not in this repository (Singletons.*, PowDLLstrings, mgr.getstring). By the
' owner's rule these tables are not rebuilt: every read below answers its type's empty value
' (0, 0.0, an empty string) and every hidden function answers 0. A job whose path needs one of
' these values stops there.
Namespace Global.Singletons

    Public NotInheritable Class NumericBlobReader
        Public Shared Function ReadInt32(ByVal offset As Integer) As Integer
            Return 0
        End Function
        Public Shared Function ReadSingle(ByVal offset As Integer) As Single
            Return 0
        End Function
        Public Shared Function ReadDouble(ByVal offset As Integer) As Double
            Return 0
        End Function
    End Class

    Public NotInheritable Class StringBlobReader
        Public Shared Function ReadString(ByVal offset As Integer) As String
            Return String.Empty
        End Function
    End Class

    Public NotInheritable Class InstanceHolder37
        Public Shared Function c8b08282afbda98f8e88c2e8f139fa0f1(ByVal text As String, ByVal key As String, ByVal delimiter As Char) As Decimal
            Return 0
        End Function
    End Class

    Public NotInheritable Class InstanceHolder38
        Public Shared Function Invoke(ByVal x As Double) As Double
            Return 0
        End Function
    End Class

    Public NotInheritable Class SingletonHolder059
        Public Shared Function Invoke(ByVal x As Double) As Double
            Return 0
        End Function
    End Class

    ''' <summary>Stand-in for the resource strings of the UXD header, looked up by number.</summary>
    Public NotInheritable Class ResourceStrings
        Public Function getstring(ByVal id As Integer) As String
            Return String.Empty
        End Function
    End Class

End Namespace

Partial Public Class PowderFileTypes
    Private Shared ReadOnly mgr As New Singletons.ResourceStrings

    ''' <summary>Stand-in for the library's indexed string table: every entry is empty.</summary>
    Private Shared Function PowDLLstrings(ByVal index As Integer) As String
        Return String.Empty
    End Function
End Class
