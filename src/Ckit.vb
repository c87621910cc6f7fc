Imports SolidWorks.Interop.sldworks

Public Module Ckit

    ''' <summary>
    ''' The running SOLIDWORKS session, attached to through its ProgId.
    ''' </summary>
    Public ReadOnly Property swApplication As SldWorks
        Get
            Return CreateObject("SldWorks.Application")
        End Get
    End Property

End Module
