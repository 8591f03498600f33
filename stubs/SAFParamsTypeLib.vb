' Stand-in for the SAF framework's params type library (Mellaria.SAF.SAFParamsTypeLib), which
' cannot be had here.
Namespace Mellaria.SAF.SAFParamsTypeLib

    ''' <summary>
    ''' A tree of values under key paths, such as "ID", "1".
    ''' </summary>
    Public Interface ISAFParams
        Property ParamsValue(ByVal ParamArray keys() As String) As Object
    End Interface

    Public Module ISAFParamsSet
        ''' <summary>
        ''' The property's setter in the form that FPReportCustomRow calls it.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension>
        Public Sub set_ParamsValue(ByVal params As ISAFParams, ByVal keys() As String, ByVal value As Object)
            params.ParamsValue(keys) = value
        End Sub
    End Module

End Namespace
