''' <summary>
''' Builds formula operands and operations from property names through an IVarNameService.
''' CreateVarName returns the service entry's Name and Index. When the service is Nothing, or the
''' lookup returns Nothing, it returns a placeholder operand instead of failing: the placeholder
''' names the problem in Name and Index ("not found" or "is null"). The name-based CreateOperation
''' resolves both operands this way. The other overload only wraps operands the caller already has.
''' </summary>
Friend Module FormulaExtensions

    Public Function CreateVarName(ByVal source As SOLRITO.Contracts.IVarNameService, ByVal propertyName As String) As ASFrame.Formula.VarnameOperand
        If source IsNot Nothing Then
            Dim varNameEntry As SOLRITO.Contracts.IVarNameWrapper = source.Items(propertyName)
            If varNameEntry IsNot Nothing Then
                Return New ASFrame.Formula.VarnameOperand With {.Name = varNameEntry.Name, .Index = varNameEntry.Index}
            Else
                Return New ASFrame.Formula.VarnameOperand With {.Name = propertyName, .Index = "not found"}
            End If
        Else
            Return New ASFrame.Formula.VarnameOperand With {.Name = "VarNameService", .Index = "is null"}
        End If
    End Function

    Public Function CreateOperation(source As SOLRITO.Contracts.IVarNameService, propertyName1 As String, operationOperator As String, propertyName2 As String) As ASFrame.Formula.Operation
        Return New ASFrame.Formula.Operation With {.Operand1 = CreateVarName(source, propertyName1), .Operator = operationOperator, .Operand2 = CreateVarName(source, propertyName2)}
    End Function

    Public Function CreateOperation(operand1 As ASFrame.Formula.IOperand, operationOperator As String, operand2 As ASFrame.Formula.IOperand) As ASFrame.Formula.Operation
        Return New ASFrame.Formula.Operation With {.Operand1 = operand1, .Operator = operationOperator, .Operand2 = operand2}
    End Function
End Module
