''' <summary>
''' Holds a scripting engine for each SAP GUI instance running on this machine.
''' </summary>
Public Class CSapWrapper

    Private mlstEngines As New List(Of Object)

    ''' <summary>
    ''' Drops the engines found before and asks the running SAP GUI (the "SAPGUI" object it
    ''' registers) for its scripting engine. Where no SAP GUI runs, no engine is held.
    ''' </summary>
    Public Sub ReInit()
        Dim objSapGui As Object
        Dim objEngine As Object

        mlstEngines.Clear()
        Try
            objSapGui = GetObject("SAPGUI")
            objEngine = objSapGui.GetScriptingEngine
            If objEngine IsNot Nothing Then mlstEngines.Add(objEngine)
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

End Class
