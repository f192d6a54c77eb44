''' <summary>
''' The SAP component helper that FOXTargetTech.CTarget_SAP creates; the files call no member of it yet.
''' </summary>
Public Class CSAPComponent

End Class
