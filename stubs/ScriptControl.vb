' Replacement for MSScriptControl.ScriptControl, the Windows Script Control, which is not to be had here.
' It runs the JavaScript for real on the Jint engine, with only the members that the program calls.
Imports Jint

Namespace MSScriptControl

    <System.Runtime.InteropServices.ProgId("MSScriptControl.ScriptControl")>
    Public Class ScriptControl
        Public AllowUI As Boolean
        Public Language As String
        Public Timeout As Integer
        Private ReadOnly Js As New Engine

        Public Sub AddCode(ByVal Code As String)
            Js.Execute(Code)
        End Sub

        Public Function Run(ByVal ProcedureName As String, ByVal ParamArray Parameters() As Object) As Object
            Return Js.Invoke(ProcedureName, Parameters).ToObject
        End Function

        Public Function Eval(ByVal Expression As String) As Object
            Return Js.Evaluate(Expression).ToObject
        End Function
    End Class
End Namespace
