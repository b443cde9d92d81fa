''' <summary>
''' Data holder for one rule expression: its type fields, logic, expression text, action and action
''' variables.
''' </summary>
Public Class clsExpression
    Public Expression_Type As String
    Public Inference_Type As String
    Public logic As Collection
	Public medquest_logical_expression As String
    Public action_variables As List(Of String)
    Public action As String
End Class
