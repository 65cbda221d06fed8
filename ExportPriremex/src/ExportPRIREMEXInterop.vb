''' <summary>
''' Exposes three shared ExportPRIREMEX operations to COM clients: iExportPRIREMEXInterop declares
''' them, and the nested ExportPRIREMEXInterop2 implements that interface by passing each call's
''' arguments straight on and returning the callee's result unchanged. The outer class only groups
''' these two types.
''' </summary>
Public Class ExportPRIREMEXInterop

    ''' <summary>
    ''' COM clients bind to this interface's members in declaration order, so reordering or
    ''' inserting members breaks clients already built against it.
    ''' </summary>
    Public Interface iExportPRIREMEXInterop
        Function AnalyseCompta(ByRef file As String) As ArrayList
        Function ExportFileOrListePriremex(ByVal IPL As String, ByVal Path As String, ByVal FilePriremex As String, ByVal ListeAExporter As String) As ExportPRIREMEX.iExportArray
        Function TraitementDospermanent(ByVal IPL As String) As ExportPRIREMEX.iExportArray
    End Interface

    ''' <summary>
    ''' With no class interface generated, COM clients reach this object only through
    ''' iExportPRIREMEXInterop.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    Public Class ExportPRIREMEXInterop2
        Implements iExportPRIREMEXInterop
        ''' <summary>
        ''' COM clients need a public parameterless constructor to create this object.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Each member only forwards to a shared method of ExportPRIREMEX, so instances hold no state.
        ''' </summary>
        Public Function AnalyseCompta(ByRef file As String) As ArrayList Implements iExportPRIREMEXInterop.AnalyseCompta
            Return ExportPRIREMEX.Analyse_COMPTA(file)
        End Function
        Public Function ExportFileOrListePriremex(ByVal IPL As String, ByVal Path As String, ByVal FilePriremex As String, ByVal ListeAExporter As String) As ExportPRIREMEX.iExportArray Implements iExportPRIREMEXInterop.ExportFileOrListePriremex
            Return ExportPRIREMEX.ExportFileOrListePriremex(IPL, Path, FilePriremex, ListeAExporter)
        End Function
        Public Function TraitementDospermanent(ByVal IPL As String) As ExportPRIREMEX.iExportArray Implements iExportPRIREMEXInterop.TraitementDospermanent
            ' The interface name TraitementDospermanent maps to ExportPRIREMEX.TraitementDP, which
            ' receives only the IPL string.
            Return ExportPRIREMEX.TraitementDP(IPL)
        End Function

    End Class

End Class
