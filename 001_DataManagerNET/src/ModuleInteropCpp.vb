Imports System.Runtime.InteropServices
''' <summary>
''' Entry points must match the DLL exports exactly and the functions must use cdecl, or the stack
''' is corrupted. Each DLL loads on first call, so a missing one fails there with
''' DllNotFoundException, not at startup.
''' </summary>
Module ModuleInteropCpp

    ' ------------------------------ AnomalyDetector.dll --------------------------------
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_Init", CallingConvention:=CallingConvention.Cdecl)>
    Public Function AnomalyDetector_Init(ByVal nCT_RAW As Integer, ByVal nZ_RAW As Integer, ByVal sampl_DT_RAW As Single, ByVal sampl_CT_RAW As Single, ByVal sampl_Z_RAW As Single, ByVal eps As Single) As Integer
    End Function
    ''' <summary>
    ''' ByRef on a Single makes the marshaler pass a pointer (float*) rather than a value. Passing
    ''' the first element of a Single array therefore gives the DLL that element's address. The
    ''' array must be large enough for everything the native side reads from it.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_SetData", CallingConvention:=CallingConvention.Cdecl)>
    Public Function AnomalyDetector_SetData(ByRef TSCAN_RAW As Single) As Integer
    End Function
    ''' <summary>
    ''' All five ByRef arguments go to the DLL as pointers for it to fill in. Callers read the
    ''' results from their own variables after the call, and the Integer return is the only other
    ''' result.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_GetInit", CallingConvention:=CallingConvention.Cdecl)>
    Public Function AnomalyDetector_GetInit(ByRef TSCnCT_DET As Integer, ByRef nZ_DET As Integer, ByRef sampl_CT_DET As Single, ByRef sampl_Z_DET As Single, ByRef delay As Single) As Integer
    End Function
    ''' <summary>
    ''' The buffer here is ByRef Integer, so each output element is a 32-bit integer, unlike the
    ''' Single input given to AnomalyDetector_SetData.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_GetData", CallingConvention:=CallingConvention.Cdecl)>
    Public Function AnomalyDetector_GetData(ByRef TSCAN_DET As Integer) As Integer
    End Function
    ''' <summary>
    ''' Eps is passed by value as a 32-bit float.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_SetEps", CallingConvention:=CallingConvention.Cdecl)>
    Public Function AnomalyDetector_SetEps(ByVal Eps As Single) As Integer
    End Function


    ' ------------------------------ GPRScout_Processing.dll --------------------------------
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_Init", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_Init(ByVal nCT_RAW As Integer, ByVal nZ_RAW As Integer, ByVal sampl_DT_RAW As Single, ByVal sampl_CT_RAW As Single, ByVal sampl_Z_RAW As Single, ByVal eps As Single, ByVal freq_min As Single, ByVal freq_max As Single, ByVal h_ref As Single, ByVal lobo_dt As Single, ByVal lobo_ct As Single) As Integer
    End Function
    ''' <summary>
    ''' This has the same signature as AnomalyDetector_GetInit but binds to the processing DLL, so
    ''' its outputs come from that library's state.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_GetInit", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_GetInit(ByRef TSCnCT_DET As Integer, ByRef nZ_DET As Integer, ByRef sampl_CT_DET As Single, ByRef sampl_Z_DET As Single, ByRef delay As Single) As Integer
    End Function

    ''' <summary>
    ''' Like AnomalyDetector_SetData, this passes a float pointer to the first Single of the
    ''' caller's buffer.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_SetTScan", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_SetTScan(ByRef Buffer As Single) As Integer
    End Function
    ''' <summary>
    ''' Output also arrives through a Single pointer, so callers need a Single buffer here, not the
    ''' Integer buffer used by AnomalyDetector_GetData.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_GetTScan", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_GetTScan(ByRef Buffer As Single) As Integer
    End Function

    ''' <summary>
    ''' This takes no arguments, and its Integer return is the only result seen on the managed side.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_SkyCalibration", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_SkyCalibration() As Integer
    End Function
    ''' <summary>
    ''' No arguments are passed, and the caller gets back only the Integer return.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_EndACQ", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_EndACQ() As Integer
    End Function

    ''' <summary>
    ''' Eps is passed by value, matching the eps argument given to GPR_Init.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_SetEps", CallingConvention:=CallingConvention.Cdecl)>
    Public Function GPR_SetEps(ByVal Eps As Single) As Integer
    End Function
    ''' <summary>
    ''' Kept on the managed side; nothing in this module sets it.
    ''' </summary>
    Public SkyCalibrationDone As Boolean = False


End Module
