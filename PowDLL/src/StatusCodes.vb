' Result codes of the readers and writers. In each set success differs from failure.

''' <summary>Result of the XDA writer.</summary>
Public Enum ExitStates
    Normal
    [Error]
End Enum

''' <summary>CIF reader.</summary>
Public Enum PowFileErr
    NoErr
    UnSpecifiedError
    IDsetButNoArrayWrittenErr
End Enum

''' <summary>CIN, EDX and DBW readers and writers.</summary>
Public Enum PowderError
    Success
    SinCouldNotReadNextLineAsSingle
    ExceptionInGeneral
End Enum

''' <summary>2CL and RAS readers.</summary>
Public Enum ReturnTypes
    OK
    FileReadingError
    ConstructorError
End Enum

''' <summary>GSA reader.</summary>
Public Enum LoadResults
    LoadedSelf
    FailedSelf
End Enum

''' <summary>INEL, RD and SD readers.</summary>
Public Enum ReadErrors
    NoError
    NoDatasetEnteredErr
    ErrorInFileErr
    ThereIsNotCooefficientInFileErr
End Enum

Public Module StatusCodes
    ' XLS writer
    Public Const ExitSuccess As Byte = 0
    Public Const ExitError As Byte = 1
    ' CPI writer
    Public Const FuncSuccess As Byte = 0
    Public Const ExitFunc As Byte = 1
    ' PLV writer
    Public Const BMF_NoError As Byte = 0
    Public Const BMF_IOError As Byte = 1
    ' PLV reader
    Public Const ReadOk As Byte = 0
    Public Const ReadErr As Byte = 1
    Public Const WorkErr As Byte = 2
    ' UDF reader
    Public Const OK As Byte = 0
    Public Const ERR_READ As Byte = 1
    ' XDD writer
    Public Const noErrors As Byte = 0
    ' NeXus reader
    Public Const BadDataInHDF As Byte = 1
End Module

Namespace Common
    ''' <summary>GSAS writer.</summary>
    Public Enum FromObjectToFileTYPE
        Successful
        ErrorS
    End Enum
End Namespace

Partial Public Class PowderFileTypes
    Partial Public Class FileHeader
        ''' <summary>XY writer.</summary>
        Public Enum FunctionStatus
            FINISHED
            ERROR_FINISHED
        End Enum
    End Class

    Partial Public Class FileFormat
        ''' <summary>GSA writer.</summary>
        Public Enum ReadStates
            Success
            NotEmpty
        End Enum
    End Class
End Class
