''' <summary>
''' Stores one search rule as six strings, including operator, pattern and category; the full
''' constructor copies its six arguments straight into the fields without checks, so a Nothing
''' passed in stays Nothing, unlike the defaults.
''' </summary>
Public Class SearchRule

    Public Name As String
    Public Value As String
    Public [Operator] As String
    Public Pattern As String
    Public Category As String
    Public Label As String


    ''' <summary>
    ''' All fields start empty, not Nothing.
    ''' </summary>
    Public Sub New()
        Name = ""
        Value = ""
        [Operator] = ""
        Pattern = ""
        Label = ""
        Category = ""
    End Sub


    Public Sub New(ByVal ruleName As String, ByVal ruleValue As String, ByVal ruleOperator As String, ByVal rulePattern As String, ByVal ruleCategory As String, ByVal ruleLabel As String)
        Name = ruleName
        Value = ruleValue
        [Operator] = ruleOperator
        Pattern = rulePattern
        Category = ruleCategory
        Label = ruleLabel
    End Sub
End Class
